' Reads a sectioned text export and builds a CAD drawing from it. The first section's key=value
' lines become title-block attributes, and the nested .PLNT sections become a left-to-right chain
' of blocks with risers, level lines and page-break markers. The drawing is then saved and can be
' plotted to PDF. Premoelabora drives the run: it sends header lines to PRJD1, which fills list
' with value|tag pairs, and later lines to PLNT1, which fills List1 with markers and value|tag
' pairs. ELABORA_Dati1 opens the template, has Elabora_lista4 turn List1 into rows of
' ListacolBlocchiBT, draws them through Inserisci_blocchi1 and its helpers, then places the title
' block; most steps share module-level state such as COLx, Montante, Blocco and the stop flag
' Interrompi, which callers check after each step.
Option Compare Text
Option Strict Off
Option Explicit On
Imports seldeVia
Imports VB = Microsoft.VisualBasic

Imports System.IO
Imports soltaRa

Namespace CALVELIX
''' <summary>
''' The form's list controls hold the parsed data between parsing and drawing, and its progress bar
''' and cancel button stay responsive during the run because each placed block pumps messages.
''' </summary>
Friend Class Frm_blocchi_BT
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One flag per nesting level. Indices 0 to 6 exist and only 1 to 6 are drawn; empty table rows
    ''' have Val("") = 0 and so only ever mark index 0.
    ''' </summary>
    Private LivelloUsato(6) As Boolean
    ''' <summary>
    ''' These are the row and column bounds of ListacolBlocchiBT. They must stay declared above it,
    ''' because the array is sized from them when the form is built and is not resized if they
    ''' change later.
    ''' </summary>
    Private Righelista1 As Integer = 1000
    Private Colonnelista1 As Integer = 20
    ''' <summary>
    ''' Holds one row per drawn block, from row 1. Column 1 is the block name such as BLOC2, column
    ''' 2 the nesting depth, column 3 the sequence number, and columns 4 to 20 hold "value=tag"
    ''' pairs; row 0 and column 0 stay empty.
    ''' </summary>
    Private ListacolBlocchiBT(Righelista1, Colonnelista1) As String

    ''' <summary>
    ''' Number of filled rows. Premoelabora resets it and only Elabora_lista4 raises it.
    ''' </summary>
    Private numerorigaBlocchiBT As Integer = 0

    ''' <summary>
    ''' Premoelabora calls this for every line of the first section, including the marker line. Each
    ''' match appends "value|tag" to list, which INSERISCI_BLOCCOtav_sb_bt later splits at the first
    ''' "|" and writes into the title-block attribute carrying that tag.
    ''' </summary>
    Public Sub PRJD1(ByRef LineaInput As String)

        ' Keys are matched anywhere in the line and case-insensitively, and every test runs. So
        ' one line can add several entries; for example "RIF_PROGETTO=x" adds two PROGETTO
        ' entries. The value is everything after the first "=" and must not contain "|", which
        ' later separates value from tag.
        If InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "IMPIANTO")
        End If

        If InStr(LineaInput, "RIF_PROGETTO=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "PROGETTO")
        End If

        ' A CLIENTE= line passes both this test and the second CLIENTE= test below, so it adds two
        ' CLIENTE1 entries. A CLIENTE2= line does not match here, since its "2" sits before the
        ' "=".
        If InStr(LineaInput, "CLIENTE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "CLIENTE1")
        End If

        If InStr(LineaInput, "DATA_CREAZIONE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DATA")
        End If

        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "TENSIONE")
        End If

        If InStr(LineaInput, "TERRA=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "NEUTRO")
        End If

        If InStr(LineaInput, "FREQUENZA=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "FREQUENZA")
        End If

        If InStr(LineaInput, "COMMITTENTE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE")
        End If

        If InStr(LineaInput, "COMMITTENTE2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE2")
        End If

        If InStr(LineaInput, "COMMITTENTE3=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMITTENTE3")
        End If

        If InStr(LineaInput, "COMMESSA=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA1")
        End If

        If InStr(LineaInput, "COMMESSA2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA2")
        End If

        If InStr(LineaInput, "COMMESSA3=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "COMMESSA3")
        End If

        If InStr(LineaInput, "CLIENTE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "CLIENTE1")
        End If

        If InStr(LineaInput, "CLIENTE2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "CLIENTE2")
        End If

        If InStr(LineaInput, "NOME_PROGETTO2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "IMPIANTO2")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE1")
        End If

        If InStr(LineaInput, "IMPIANTO_MONTE2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IMP_MONTE2")
        End If

        If InStr(LineaInput, "IN_SBARRE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "SB_IN")
        End If
        If InStr(LineaInput, "ICC_SBARRE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "SB_ICC")
        End If

        If InStr(LineaInput, "CARPENTERIA=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_CARPENTERIA")
        End If

        If InStr(LineaInput, "CLASSE_ISOLAMENTO=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_ISOL")
        End If
        ' This is a substring match, so any key that ends in IP= also adds a Q_IP entry.
        If InStr(LineaInput, "IP=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "Q_IP")
        End If
        ' The second condition keeps a NOME_PROGETTO= line from also being tagged PROGETTO;
        ' RIF_PROGETTO= is not excluded.
        If InStr(LineaInput, "PROGETTO=", CompareMethod.Text) <> 0 And InStr(LineaInput, "NOME_PROGETTO=", CompareMethod.Text) = 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "PROGETTO")
        End If
        If InStr(LineaInput, "ARCHIVIO=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "ARCHIVIO")
        End If
        If InStr(LineaInput, "DISEGNATORE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DISEGNATORE")
        End If
        If InStr(LineaInput, "REVISIONE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "REVISIONE")
        End If
        If InStr(LineaInput, "TAVOLA=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "TAVOLA")
        End If
        If InStr(LineaInput, "INTESTAZIONE=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE1")
        End If
        If InStr(LineaInput, "INTESTAZIONE2=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE2")
        End If
        If InStr(LineaInput, "INTESTAZIONE3=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE3")
        End If
        If InStr(LineaInput, "INTESTAZIONE4=", CompareMethod.Text) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "INTESTAZIONE4")
        End If

    End Sub
    ''' <summary>
    ''' Handles every line from the second section marker on. Plain values go to List1 as
    ''' "value|DESCRIZIONEn". Numeric keys pass through CDbl, so a non-numeric value raises an error
    ''' that leaves Premoelabora's read loop, and the stored text is CDbl's rendering of the number.
    ''' Cable counts and sections wait in N_CAV_* and S_CAV_* until a block marker line flushes
    ''' them.
    ''' </summary>
    Public Sub PLNT1(ByRef LineaInput As String)


        If InStr(LineaInput, "MARCATURA=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DESCRIZIONE0")
        End If
        If InStr(LineaInput, "NOME_QUADRO=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DESCRIZIONE1")
        End If
        If InStr(LineaInput, "ICC_MAX_F=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE4")
        End If
        If InStr(LineaInput, "TENSIONE=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE3")
        End If

        ' INT_I_NOM and SEZ_I_NOM share the DESCRIZIONE2 tag. With both present, the block gets
        ' two entries for one attribute, and the one listed later is written last.
        If InStr(LineaInput, "INT_I_NOM=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE2")
        End If
        If InStr(LineaInput, "SEZ_I_NOM=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE2")
        End If
        If InStr(LineaInput, "TOT_DV=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE5")
        End If

        If InStr(LineaInput, "CAV_SEZ_F=", CompareMethod.Text) <> 0 Then
            S_CAV_F = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "CAV_NUM_F=", CompareMethod.Text) <> 0 Then
            N_CAV_F = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))
        End If

        '----------------------------------------------------
        If InStr(LineaInput, "CAV_NUM_N=", CompareMethod.Text) <> 0 Then
            N_CAV_N = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))
        End If


        If InStr(LineaInput, "CAV_NUM_P=", CompareMethod.Text) <> 0 Then
            N_CAV_P = CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1))
        End If

        If InStr(LineaInput, "CAV_SEZ_F=", CompareMethod.Text) <> 0 Then
            S_CAV_F = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If
        If InStr(LineaInput, "CAV_SEZ_N=", CompareMethod.Text) <> 0 Then
            S_CAV_N = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If


        If InStr(LineaInput, "CAV_SEZ_P=", CompareMethod.Text) <> 0 Then
            S_CAV_P = Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)
        End If

        If InStr(LineaInput, "CAV_LUN=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(CDbl(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1)) & "|" & "DESCRIZIONE7")
        End If
        If InStr(LineaInput, "NORMA=", CompareMethod.Text) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", CompareMethod.Text) + 1) & "|" & "DESCRIZIONE12")
        End If
        ' VB gives And priority over Or, so this reads as (start marker and a phase count) or (end
        ' marker and a phase count). The cable entry is added before the marker entries below, so
        ' Elabora_lista4 attaches it to the block read so far, not to the one the marker opens.
        If InStr(LineaInput, ".PLNT", CompareMethod.Text) <> 0 And N_CAV_F <> "" Or InStr(LineaInput, ".END PLNT", CompareMethod.Text) <> 0 And N_CAV_F <> "" Then
            Dim VarCavi As String = "" : Dim Fase, Neutro, Protez As String
            Fase = "" : Neutro = "" : Protez = "" : VarCavi = ""
            ' For example, counts 3 and 1 with sections 95 and 50 and no protective values give
            ' "3x95", "1x50" and "", and after Trim "3x95 1x50". A part is blanked only when both
            ' its count and its section are empty. An empty middle part leaves a double space,
            ' since Trim strips only the ends.
            Fase = N_CAV_F & "x" & S_CAV_F
            If Fase = "x" Then
                Fase = ""
            End If
            Neutro = N_CAV_N & "x" & S_CAV_N
            If Neutro = "x" Then
                Neutro = ""
            End If

            Protez = N_CAV_P & "x" & S_CAV_P
            If Protez = "x" Then
                Protez = ""
            End If
            VarCavi = Fase & " " & Neutro & " " & Protez
            List1.Items.Add(Trim(VarCavi) & "|" & "DESCRIZIONE6")
            ' Clearing all six starts the next block with no cable data. Because N_CAV_F is now
            ' empty, the next marker line does not flush a second time.
            N_CAV_F = ""
            S_CAV_F = ""
            N_CAV_N = ""
            S_CAV_N = ""
            N_CAV_P = ""
            S_CAV_P = ""
        End If
        ' End and start markers go in bare, with no "|". Elabora_lista4 therefore reads them only
        ' to track depth, never as attributes.
        If InStr(LineaInput, ".END PLNT", CompareMethod.Text) <> 0 Then
            List1.Items.Add(".END PLNT")

        End If
        If InStr(LineaInput, ".PLNT", CompareMethod.Text) <> 0 Then
            List1.Items.Add(".PLNT")
            New_blocco = New_blocco + 1
        End If
    End Sub
    ''' <summary>
    ''' Writes valore into the first attribute of Blocco whose tag equals Etichetta. Under Option
    ''' Compare Text the match ignores case, an empty tag is never written, and a block without the
    ''' tag is left unchanged. After Update, the attribute is moved by a zero displacement.
    ''' </summary>
    Public Sub ImpostaAttributi2(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object)
        Dim myAttributes As Attributes
        Dim Indice As Short
        Dim myPoint As New Point
        myPoint.x = 0 : myPoint.y = 0 : myPoint.z = 0

        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                For Indice = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(Indice).TagString = Etichetta And Etichetta <> "" Then
                        Blocco.GetAttributes(Indice).TextString = valore
                        Blocco.GetAttributes(Indice).Update
                        Blocco.GetAttributes(Indice).Move(myPoint, myPoint)
                        Exit For
                    End If
                Next
            End If
            myAttributes = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Uses the same search as ImpostaAttributi2, but reads only element Quanti_att of the two
    ''' parallel arrays. Callers loop over the index and call once per element, so each call sets at
    ''' most one attribute.
    ''' </summary>
    Public Sub ImpostaAttributi1(ByRef valore() As String, ByRef Etichetta() As String, ByRef Blocco As Object, ByRef Quanti_att As Short)

        Dim myAttributes As Attributes
        Dim Indice As Short
        Dim myPoint As New Point
        myPoint.x = 0 : myPoint.y = 0 : myPoint.z = 0

        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                For Indice = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(Indice).TagString = Etichetta(Quanti_att) And Etichetta(Quanti_att) <> "" Then
                        Blocco.GetAttributes(Indice).TextString = valore(Quanti_att)
                        Blocco.GetAttributes(Indice).Update
                        Blocco.GetAttributes(Indice).Move(myPoint, myPoint)
                        Exit For
                    End If
                Next
            End If
            myAttributes = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs the drawing phase in a fixed order. The template must exist and be open before any
    ''' insert. Elabora_lista4 must build the table before Inserisci_blocchi1 reads it.
    ''' Inserisci_blocchi1 must run before the title block, because it adds the DI entry that
    ''' INSERISCI_BLOCCOtav_sb_bt consumes from list.
    ''' </summary>
    Public Sub ELABORA_Dati1(ByRef objPdf As clPdf)
        Dim objUtil As New soltaRa.clUtility
        Dim Indice As Short

        x = 0 : y = 0 : x0 = 0 : y0 = 0
        RIG = 0
        '------------------dichiarazione per autocad
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "Blocchi_BT.dwg")


        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Bloccoesistente_bt_sb(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        ObjIntellicad.Documents.CloseAll()
        ' The template becomes the active document, so every block name inserted by name later,
        ' such as BLOC2, RIS_LUNG or RIMANDO, must be defined in it.
        ObjIntellicad.Documents.Open(BlkName)

        '-----------------------
        COLx = 0

        ' RIG was just set to 0, so y0 is 0 and the title block sits at the base of the first
        ' sheet.
        y0 = 330 * Val(RIG)
        Inizio = 0

        Call Elabora_lista4()

        ' Warns once for each row whose depth is 7 and stops at the first row with no block name.
        ' The run continues after a warning.
        For Indice = 1 To Righelista1
            If ListacolBlocchiBT(Indice, 2) = "7" Then
                MsgBox(objUtil.GetResourceString("WarningLevel7"))
            ElseIf ListacolBlocchiBT(Indice, 1) = "" Then
                Exit For
            End If
        Next



        Call Inserisci_blocchi1()
        ' This check also catches a stop flagged by Elabora_lista4, since nothing between the two
        ' clears Interrompi.
        If Interrompi = 1 Then
            Exit Sub
        End If

        COLx = 0

        ' With COLx back at 0, the title block starts on the first sheet and ArrayRectangular
        ' copies it to the next two.
        x0 = 450 * Val(COLx)
        Call INSERISCI_BLOCCOtav_sb_bt()
        If Interrompi = 1 Then Exit Sub
        Dim objLayer As Layer
        objLayer = ObjIntellicad.ActiveDocument.Layers.Item("INTERRUTTORI")
        ObjIntellicad.ActiveDocument.PurgeAll()
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)


        Dim isLastSheet As Boolean
        If Fine_elaborazione = 1 Then
            isLastSheet = True
        Else
            isLastSheet = False
        End If
        Dim objSheetsMan As clSheetsManager = New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi, SheetManagerType.Elb, g_currentDwgIsSubProject, isLastSheet, 0)
        ' Empty-sheet removal and numbering run only when the major version is 5. Numbering
        ' continues from the previous drawing's last number, and on success g_dwgLastSheetNumber
        ' carries the new last number on to the next file.
        If objUtil.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            objSheetsMan.eraseEmptySheets()
            If Not objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If

        Call Salvafile1()

        ' The PDF plot reuses objSheetsMan built above, so it runs after sheets were erased and
        ' renumbered.
        If FrmInizio.CheckBoxPDF.Checked Then
            Call Stampa_pdfreale_blocchi_bt_V2(objPdf, objSheetsMan)
        End If

    End Sub

    ''' <summary>
    ''' Closes the active drawing without saving, then quits the CAD application;
    ''' Disabilita_IntelliCAD3 does the same.
    ''' </summary>
    Sub Disabilita_IntelliCAD2()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub

    Sub Disabilita_IntelliCAD3()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub
    ''' <summary>
    ''' Looks for exactly one attributed block reference on layer TESTATA, using a DXF group-code
    ''' filter. One match is returned. Zero or several matches show different messages, set
    ''' Interrompi and erroririscontrati, log the file and return Nothing.
    ''' </summary>
    Function CreaSelezione1()
        Dim objUtil As New soltaRa.clUtility
        Dim selSet As seldeVia.SelectionSet
        Dim typeCode(2) As Short, data(2) As Object
        Dim nameSelectionSet As String


        nameSelectionSet = "test"
        selSet = ObjIntellicad.ActiveDocument.SelectionSets.Add(nameSelectionSet)

        ' Inizializzazione
        typeCode(0) = 0 ' DXF code for the entity type
        data(0) = "INSERT"

        typeCode(1) = 8 ' DXF code for the Layer name
        data(1) = "TESTATA"

        typeCode(2) = 66 ' DXF code for the ATTRIB following flag
        data(2) = 1

        Dim groupCode As Object = New Short(2) {}
        Dim dataValue As Object = New Object(2) {}
        Array.Copy(typeCode, groupCode, 3)
        Array.Copy(data, dataValue, 3)

        selSet.Select(CType(0, SelectionSetType), Nothing, Nothing, groupCode, dataValue)

        If selSet.Count = 1 Then
            CreaSelezione1 = selSet.Item(1)
        ElseIf selSet.Count = 0 Then
            MsgBox(objUtil.GetResourceString("MissingBlock"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1

            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

        Else
            MsgBox(objUtil.GetResourceString("WarningLayerTes"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1

            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

        End If
    End Function
    Public Sub Salvafile1()


        ' Any save error, or an empty NomefileSALVA, lands in fine, which logs it and marks CAD
        ' inactive; Premoelabora reads that flag.
        On Error GoTo fine
        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.Regen()
            ObjIntellicad.ActiveDocument.PurgeAll()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
        End If
fine:
        INTELLICAD_ATTIVO = False
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
    End Sub
    ''' <summary>
    ''' Draws the table rows left to right, ten columns per sheet, each sheet starting 450 units
    ''' further along x. A row's block goes at 75 + x0 + 30 * Colonna across and 258 - 25 * depth
    ''' up. For example, column 4 of the first sheet at depth 1 is placed at 195, 233.
    ''' </summary>
    Public Sub Inserisci_blocchi1()
        Nuovo_foglio = 0 : Progressivo2 = 0
        Nuovo_foglio_forzato = 0
        Prog_layer = 1
        x0 = 450 * Val(COLx)
        x = 105 + x0
        LivelloUsato(1) = False : LivelloUsato(2) = False : LivelloUsato(3) = False

        Risalitacorta = 0 : Contettopresente = 0
        Colonna = 0

        ProgressBar2.Visible = True
        Dim agg As Short
        ' With n rows agg is 625 / n rounded to Short; for example 7 rows give 89.3, then 89, and
        ' a width of 623. With no rows agg stays 0 and the loop below does nothing.
        If numerorigaBlocchiBT > 0 Then agg = System.Math.Abs((625 / numerorigaBlocchiBT))
        ProgressBar2.Width = System.Math.Abs(numerorigaBlocchiBT * agg)
        ProgressBar2.Maximum = numerorigaBlocchiBT
        ProgressBar2.Value = 0
        For Indice3 = 1 To numerorigaBlocchiBT
            MontanteR = 0
            x0 = 450 * Val(COLx)
            x = 75 + x0
            If Indice3 > 0 Then Montante = ListacolBlocchiBT(Indice3, 2)
            Blocco = ListacolBlocchiBT(Indice3, 1)
            ' The number after "BLOC" equals the depth in column 2; BLOC3 gives 3.
            Pos_blocco = Val(Mid(ListacolBlocchiBT(Indice3, 1), 5))
            Colonna = Colonna + 1
            y = 258 - (25 * Pos_blocco)
            ' The eleventh column starts a new sheet. Continuation markers (type 2) go on the old
            ' sheet using the previous row's depth, then COLx moves on. Restart markers (type 3)
            ' open the new sheet, and the current row becomes column 1 there.
            If Colonna > 10 Then
                FogliUsati = FogliUsati + 1
                Colonna = 10
                Tipoinserimento = 2
                Montante2 = ListacolBlocchiBT(Indice3 - 1, 2)
                Call Gestione_montanti_livelli1(Indice3, Tipoinserimento)
                COLx = COLx + 1
                Colonna = 1
                Nuovo_foglio = 1
                Tipoinserimento = 3
                Call Gestione_montanti_livelli1(Indice3, Tipoinserimento)
            End If
            y = 258 - (25 * Pos_blocco)
            Call Aggiungi_blocco1()
            If Interrompi = 1 Then
                Exit Sub
            End If
            ' From the second row on, a riser joins each block to the one before it.
            If Indice3 > 1 Then
                Montante2 = ListacolBlocchiBT(Indice3 - 1, 2)
                y = 258 - (25 * Pos_blocco)
                Call Gestione_montanti1()
            End If
            ' Rows deeper than level 2 draw lines for the lower levels that are still used further
            ' down the table.
            If Montante > 2 Then
                Tipoinserimento = 1
                Call Gestione_montanti_livelli1(Indice3, Tipoinserimento)
            End If

        Next Indice3
        ' Prog_layer is still 1, since nothing in this pass changes it, so list gains "1|DI" for
        ' the title block.
        list.Items.Add(Prog_layer & "|" & "DI")
    End Sub

    ''' <summary>
    ''' Marks each depth found from NumeroRiga to the end of the table, and stops early once levels
    ''' 1, 2 and 3 are all marked.
    ''' </summary>
    Public Sub CalcolaLivelliUsati1(ByRef NumeroRiga)
        Dim Indice As Short
        Indice = NumeroRiga : LivelloUsato(1) = False : LivelloUsato(2) = False : LivelloUsato(3) = False
        For i As Short = NumeroRiga To Righelista1
            LivelloUsato((Val(ListacolBlocchiBT(i, 2)))) = True
            If LivelloUsato(1) And LivelloUsato(2) And LivelloUsato(3) Then

                Exit Sub
            End If
        Next i
    End Sub
    ''' <summary>
    ''' The downward loop leaves PrimoL at the lowest free level among 1 to 3, which is returned
    ''' only if it does not exceed MontanteOrig. Example: level 1 used and levels 2 and 3 free give
    ''' 2; MontanteOrig 3 returns 2, while MontanteOrig 1 returns 1.
    ''' </summary>
    Public Function PrimoLibero1(ByRef MontanteOrig As Short) As Short
        Dim Indice As Short
        Dim PrimoL As Short

        PrimoL = -1
        For Indice = 3 To 1 Step -1

            If LivelloUsato(Indice) = False Then PrimoL = Indice

        Next Indice
        If PrimoL <> -1 And PrimoL <= MontanteOrig Then
            PrimoLibero1 = PrimoL
        Else
            PrimoLibero1 = MontanteOrig
        End If
    End Function
    ''' <summary>
    ''' Places the title block at x0, y0 and fills it from list, then does the same for the logo
    ''' block offset 5 left and 26 down. Both are copied across three sheets.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_sb_bt()

        x = x0
        y = y0


        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "ATT_tav_sb_bt.dwg")


        Bloccoesistente_bt_sb(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        ' Entry Indice of list fills slot Indice of valore and Etichetta, and that single pair is
        ' then written. The FILE entry from Premoelabora comes first, the header pairs next, and
        ' "1|DI" last.
        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", CompareMethod.Text) <> 0 Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", CompareMethod.Text) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", CompareMethod.Text) + 1)
            End If
            ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
        Next Indice

        ' One row of three copies, 450 units apart along x, matching the sheet width used for x0.
        blockRefObj.ArrayRectangular(1, 3, 1, 0, 450, 2)

        x = x0 - 5
        y = y0 - 26

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "__LOGO_PERS__.dwg")


        'Se il blocco 0 non esiste compare la finestra err non gestito
        Bloccoesistente_bt_sb(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then

            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.ArrayRectangular(1, 3, 1, 0, 450, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If
        Call clUtility.setLanguage(Documento, g_dwgLanguage)
    End Sub
    ''' <summary>
    ''' Shows the cross-pointer layers according to g_dwgCrossPointer while the sheets plot, then
    ''' turns them off. The file is added to recent files only when RadioPdf2 or RadioPdf3 is
    ''' checked.
    ''' </summary>
    Public Sub Stampa_pdfreale_blocchi_bt_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager)

        ' using the callback to set the window to plot


        Dim AddToRecentFiles As Boolean = False
        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
            AddToRecentFiles = True
        End If

        Call SetCrossPointerLayers(g_dwgCrossPointer)

        objSheetsMan.plotSheets_Callback(objPdf, AddToRecentFiles, AddressOf PCAD_SetWindowToPlot)

        SetCrossPointerLayers(False)
    End Sub
    ''' <summary>
    ''' Dir returns an empty string when the file is absent. Interrompi is cleared on every call,
    ''' which discards any earlier stop flag, so callers must check it right after.
    ''' </summary>
    Public Sub Bloccoesistente_bt_sb(ByRef BlkName As String)
        Dim Stringa As String
        Dim objUtil As New soltaRa.clUtility
        Stringa = Dir(BlkName)
        Interrompi = 0
        If Stringa = "" Then
            MsgBox(objUtil.GetResourceString("MissingBlockExit", BlkName))
            Interrompi = 1
            erroririscontrati = 1

            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
        End If

    End Sub
    ''' <summary>
    ''' Inserts the "Linea" block at the current column, at the y the caller set for the level.
    ''' </summary>
    Public Sub Inserisci__linea1()
        x0 = 450 * Val(COLx)
        x = 75 + x0 + (30 * Colonna)
        BlkName = "Linea"
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
    End Sub
    ''' <summary>
    ''' Inserts the block named in column 1 of row Indice3 at the current column, then writes each
    ''' "value=tag" cell from column 4 into its attributes.
    ''' </summary>
    Public Sub Aggiungi_blocco1()
        x0 = 450 * Val(COLx)
        x = 75 + x0 + (30 * Colonna)
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco

        Documento = ObjIntellicad.ActiveDocument
        ' From here, any failure, such as a block name the template does not define, sets
        ' Interrompi and returns. Inserisci_blocchi1 checks that flag after each call.
        On Error GoTo fine
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        ' Elabora_lista4 fills the attribute columns without gaps, so the first empty one ends the
        ' list.
        For Indice = 4 To Colonnelista1
            If ListacolBlocchiBT(Indice3, Indice) <> "" Then
                If InStr(ListacolBlocchiBT(Indice3, Indice), "=", CompareMethod.Text) <> 0 Then
                    ' The split is made at the last "=", so a value may contain one.
                    valore(Indice) = Mid(ListacolBlocchiBT(Indice3, Indice), 1, InStrRev(ListacolBlocchiBT(Indice3, Indice), "=", , CompareMethod.Text) - 1)
                    Etichetta(Indice) = Mid(ListacolBlocchiBT(Indice3, Indice), InStrRev(ListacolBlocchiBT(Indice3, Indice), "=", , CompareMethod.Text) + 1)
                End If
                ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
            Else
                Exit For
            End If
        Next

        ' Calling the click handler directly advances the bar and pumps messages once for each
        ' block placed.
        ProgressBar2_Click(ProgressBar2, New System.EventArgs())
        Exit Sub
fine:
        Interrompi = 1

    End Sub
    ''' <summary>
    ''' Draws RIS_CORT when the previous row's depth (Montante2, set by the caller) is less than the
    ''' current one, and RIS_LUNG otherwise.
    ''' </summary>
    Public Sub Gestione_montanti1()
        x0 = 450 * Val(COLx)
        x = 75 + x0 + (30 * Colonna)

        If Montante2 < Montante Then
            Blocco = "RIS_CORT"
        Else
            Blocco = "RIS_LUNG"
        End If
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco

        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

    End Sub
    ''' <summary>
    ''' Finds which levels the rows from NumeroRiga onward still use, then draws one mark per used
    ''' level. Type 1 draws lines, type 2 draws continuation terminators on the old sheet, and type
    ''' 3 draws restart markers on the new one.
    ''' </summary>
    Public Sub Gestione_montanti_livelli1(ByRef NumeroRiga As Short, ByRef Tipoinserimento As Short)
        Dim Inizio As Object, I As Short
        Dim psec As Short
        ' Row 1000 has no rows below it to scan.
        If NumeroRiga = Righelista1 Then Exit Sub
        'inizializzazione livelli usati
        For I = 1 To 6
            LivelloUsato(I) = False
        Next

        Inizio = 0
        'Calcola livelli usati
        For I = NumeroRiga To Righelista1

            If Val(ListacolBlocchiBT(I, 2)) <= Montante Then
                If Inizio = 0 Then
                    LivelloUsato(Val(ListacolBlocchiBT(I, 2))) = True
                    psec = Val(ListacolBlocchiBT(I, 2))
                Else
                    If psec >= Val(ListacolBlocchiBT(I, 2)) Then
                        LivelloUsato(Val(ListacolBlocchiBT(I, 2))) = True
                    End If
                End If
                Inizio = 1
            End If
        Next

        'Traccia
        For I = 1 To 6
            If LivelloUsato(I) Then
                ValoreAtt = Chr(65 + I - 2)
                y = 258 - (25 * (I - 1))
                If Tipoinserimento = 1 Then 'rimando a pagina successiva
                    If I < Montante Then
                        Call Inserisci__linea1()
                    End If
                End If
                If Tipoinserimento = 2 Then 'riparte pagina successiva
                    ' If the current row is deeper, levels above the previous depth end at x0 +
                    ' 387.5 and the others at x0 + 375. Example: previous depth 2 and current
                    ' depth 4 put levels 3 and 4 at 387.5, and levels 1 and 2 at 375.
                    If Montante > Montante2 Then
                        If I > Montante2 Then
                            x0 = 450 * Val(COLx)
                            x = x0 + 387.5
                            Call Inserimento_terminazione1()
                        Else
                            x0 = 450 * Val(COLx)
                            x = x0 + 375
                            Call Inserimento_terminazione1()
                        End If
                    Else
                        x0 = 450 * Val(COLx)
                        x = x0 + 375
                        Call Inserimento_terminazione1()
                    End If

                End If
                If Tipoinserimento = 3 Then 'riparte pagina successiva
                    Call Gestione_montanti_iniziopag1()

                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Places RIMANDO at the caller's position on layer INTERRUTTORI, with its VALORE attribute set
    ''' to the level letter.
    ''' </summary>
    Public Sub Inserimento_terminazione1()
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = "RIMANDO"
        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
        EtichettaAtt = "VALORE"
        ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)


    End Sub
    ''' <summary>
    ''' Places RIPERT at x0 + 105 on the new sheet with the same VALORE letter; its layer is not set
    ''' here.
    ''' </summary>
    Public Sub Gestione_montanti_iniziopag1()


        x0 = 450 * Val(COLx)
        x = 105 + x0

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = "RIPERT"
        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        EtichettaAtt = "VALORE"
        ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)
    End Sub

    ''' <summary>
    ''' The bar hides itself once Value reaches Maximum. DoEvents lets a click on the cancel button
    ''' run in the middle of the drawing loop.
    ''' </summary>
    Private Sub ProgressBar2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBar2.Click
        ProgressBar2.Value = ProgressBar2.Value + 1
        System.Windows.Forms.Application.DoEvents()
        If ProgressBar2.Value = ProgressBar2.Maximum Then
            ProgressBar2.Visible = False
        End If

        ' ANNULL is set by PremoAnnulla. End then stops the whole process after the drawing is
        ' closed unsaved.
        If ANNULL Then
            Call Disabilita_IntelliCAD2()
            End

        End If
    End Sub


    Public Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click


    End Sub
    ''' <summary>
    ''' Processes one input file: it resets all per-file state, parses the file into list and List1,
    ''' deletes it, draws and saves. On the last file it also shuts the CAD application down and
    ''' finishes the run.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As clPdf)


        Dim objUtil As New soltaRa.clUtility
        Dim objFile As New soltaRa.clUtility
        Dim g1, g2 As Integer
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        x = 0 : y = 0 : x0 = 0 : X1 = 0 : y0 = 0 : y1 = 0
        ' Every cell is cleared, row and column 0 included, so nothing from a previous file
        ' survives.
        For g1 = 0 To Righelista1
            For g2 = 0 To Colonnelista1
                ListacolBlocchiBT(g1, g2) = ""
            Next
        Next
        numerorigaBlocchiBT = 0
        N_CAV_F = ""
        N_CAV_P = ""
        N_CAV_N = ""
        S_CAV_F = ""
        S_CAV_P = ""
        S_CAV_N = ""

        If InStr(Label1.Text, ObjIntellicad.Version, CompareMethod.Text) = 0 Then

            Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version

        End If
        Call Codici_intellicad()

        If nomef = "" Then
            Call Disabilita_IntelliCAD3()
            Exit Sub
        End If


        If NomefileSALVA <> "" Then

            ' The saved file name without its folder, tagged FILE, becomes the first title-block
            ' entry; "C:\out\A1.dwg" gives "A1.dwg|FILE".
            list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\", -1, CompareMethod.Text) + 1) & "|" & "FILE")
        Else
            MsgBox(objFile.GetResourceString("MissingFileName"))
            Exit Sub
        End If


        Dim Testo As String
        Testo = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)
        Txt1.Text = Testo

        FileClose(1)

        Dim Indice4 As Short
        Indice4 = 0
        New_blocco = 0

        Dim Esiste_prjd As Short
        Esiste_prjd = 0
        ' The whole file is read first only to look for the end-of-header marker. An export
        ' without it counts as incomplete, and the run stops before any parsing.
        If InStr(Txt1.Text, ".END PRJD", CompareMethod.Text) <> 0 Then
            Esiste_prjd = 1

        End If
        If Esiste_prjd = 0 Then
            MsgBox(objFile.GetResourceString("IncompleteExport"))
            Call Disabilita_IntelliCAD2()
            Txt1.Text = ""
            Exit Sub

        End If
        xxfile = New StreamReader(nomef, System.Text.Encoding.UTF8)
        Try
            Do
                LineaInput = xxfile.ReadLine()
                If LineaInput Is Nothing Then
                    Exit Do
                End If
                ' A line with a "." and no "=" is a section marker. Lines before the first marker
                ' are ignored, the first section goes to PRJD1 and every later section goes to
                ' PLNT1, marker lines included. A value containing a "." is not counted, because
                ' its line also has "=".
                If InStr(LineaInput, ".", CompareMethod.Text) <> 0 And InStr(LineaInput, "=", CompareMethod.Text) = 0 Then
                    Indice4 = Indice4 + 1
                End If
                If (Indice4 = 1) Then

                    Call PRJD1(LineaInput)

                End If
                If (Indice4 > 1) Then

                    Call PLNT1(LineaInput)

                End If
            Loop
        Finally
            ' The reader is closed even when PLNT1 raises an error on a bad number.
            xxfile.Close()
        End Try

        Dim forFileExists As Boolean = My.Computer.FileSystem.FileExists(nomef)
        If forFileExists Then
            Try
                ' The input file is deleted once read, and a failed delete is ignored.
                Kill(nomef)
            Catch
            End Try
        End If

        Me.Text = objFile.GetResourceString("FileGenerationIn", nomef1)

        ' A non-zero Non_elaborare skips drawing. If drawing stopped, the partial document is
        ' still saved; when INTELLICAD_ATTIVO is false after that save, the form is only hidden.
        If Non_elaborare = 0 Then Call ELABORA_Dati1(objPdf)
        If Interrompi = 1 Then
            Call Salvafile1()
            Interrompi = 0
            If INTELLICAD_ATTIVO = False Then GoTo fine
        End If

        ' On the last file, each path in execute_par goes to Proces when CheckEleCAE is checked,
        ' and the CAD application is quit. Otherwise only the drawing is closed.
        If Fine_elaborazione = 1 Then

            ObjIntellicad.ActiveDocument.Close(False)
            If FrmInizio.CheckEleCAE.Checked Then
                For Each file As String In execute_par
                    Proces(file)
                Next
            End If


            Call Disabilita_IntelliCAD2()

            INTELLICAD_ATTIVO = False

            ' The companion .vbi name is built by dropping the last four characters of nomef, so
            ' nomef must end in a dot and a three-letter extension.
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If

            Dim myFile As String
            myFile = Dir(Percorsofile & "\*.ELB")
        Else
            ObjIntellicad.ActiveDocument.Close(False)

            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If
        End If
        If Fine_elaborazione = 1 Then
            Call PremoAnnulla()

        End If

        Me.Hide()
        ' Elaborazione_FALLITA is cleared only on this path, not on the early exits or at fine.
        Elaborazione_FALLITA = 0
        Exit Sub
fine:
        Me.Hide()

    End Sub

    Private Sub Frm_blocchi_BT_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim objUtil As New soltaRa.clUtility
        ' The form is shown while it loads, so the caption and labels set below are already
        ' visible when the run starts.
        Me.Show()

        Me.Text = objUtil.GetResourceString("MakeBlkBT")
        Label1.Text = objUtil.GetResourceString("SearchFile") & " " & objUtil.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
        Annulla1.Text = objUtil.GetResourceString("CancelButton")
    End Sub

    Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        PremoAnnulla()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Sets ANNULL so the progress handler ends the process at its next step, and shuts the CAD
    ''' application down if it is marked active. When Non_elaborare is 0 it reports logged errors
    ''' and exits the application; otherwise it only resets Non_elaborare.
    ''' </summary>
    Sub PremoAnnulla()


        Dim Var_date
        Dim strToExecute As String
        Dim objUtil As New soltaRa.clUtility

        ANNULL = True

        If INTELLICAD_ATTIVO = True Then
            Call Disabilita_IntelliCAD3()

        End If
        If FrmInizio.Chk_opne.CheckState = CheckState.Checked Then
            strToExecute = "explorer.exe """ & Percorso_text1 & """"
            Var_date = Shell(strToExecute, AppWinStyle.MinimizedFocus)

        End If
        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then
                MsgBox(objUtil.GetResourceString("ErrorLog", Percorso_text1))

            End If
            Me.Close()
            System.Windows.Forms.Application.Exit()

        Else
            Non_elaborare = 0

        End If


    End Sub
    ''' <summary>
    ''' Turns List1 into rows of ListacolBlocchiBT. Each start marker opens a record holding its
    ''' sequence number and current depth, and the following "|" entries become its attributes. Any
    ''' error shows ErrorBlkBT, sets Interrompi and erroririscontrati and logs the file, leaving
    ''' rows already written in place.
    ''' </summary>
    Public Sub Elabora_lista4()
        Dim objUtil As New soltaRa.clUtility
        On Error GoTo fine
        Dim N_attributo As Integer
        Dim MontantePiano As String
        Dim Array1() As Apparecchio1
        Progressivo = 0 : Montante = 0 : Righe = 2
        N_attributo = 0

        N_attributo = 0

        Dim N_App2 As Integer = -1

        For Indice = 0 To List1.Items.Count - 1

            ' Montante tracks nesting: start markers raise it and end markers lower it. The
            ' sequence start, start, end, start, end, end gives depths 1, 2 and 2.
            If InStr(List1.Items(Indice), ".PLNT", CompareMethod.Text) <> 0 Then

                Progressivo = Progressivo + 1
                Montante = Montante + 1
                N_App2 = N_App2 + 1

                ReDim Preserve Array1(N_App2)

                Array1(N_App2).Progressivo = Progressivo
                Array1(N_App2).Montante = Montante

                N_attributo = 0

            End If

            ' The text before "|" (the value) goes to NomeAttributo and the tag goes to
            ' ValoreAttributo; they are rejoined below as "value=tag".
            If InStr(List1.Items(Indice), "|", CompareMethod.Text) <> 0 Then


                N_attributo = N_attributo + 1

                ReDim Preserve Array1(N_App2).NomeAttributo(N_attributo)
                ReDim Preserve Array1(N_App2).ValoreAttributo(N_attributo)
                Array1(N_App2).NomeAttributo(N_attributo) = Mid(List1.Items(Indice), 1, InStr(List1.Items(Indice), "|", CompareMethod.Text) - 1)


                Array1(N_App2).ValoreAttributo(N_attributo) = Mid(List1.Items(Indice), InStr(List1.Items(Indice), "|", CompareMethod.Text) + 1)

            End If
            If InStr(List1.Items(Indice), ".END PLNT", CompareMethod.Text) <> 0 Then
                Montante = Montante - 1

            End If

        Next Indice

        '---------------------------------------------
        Dim N_app3, cont As Integer

        MontantePiano = ""

        Dim I, xzx As Integer
        ' The loop starts at 1, so record 0, from the first start marker, yields no row. A List1
        ' with no start marker leaves Array1 empty, and UBound then fails into fine.
        N_app3 = UBound(Array1, 1)
        For I = 1 To N_app3
            Blocco = ""

            If Val(Array1(I).Montante) <> 0 Then
                ' The block name is "BLOC" plus the depth; depth 2 gives BLOC2, which
                ' Inserisci_blocchi1 reads back as the row's height.
                Blocco = "BLOC" & (Array1(I).Montante)

            End If
            If Blocco <> "" Then
                numerorigaBlocchiBT = numerorigaBlocchiBT + 1
                ListacolBlocchiBT(numerorigaBlocchiBT, 1) = Blocco
                ListacolBlocchiBT(numerorigaBlocchiBT, 2) = (Array1(I).Montante)
                ListacolBlocchiBT(numerorigaBlocchiBT, 3) = (Array1(I).Progressivo)
                xzx = UBound(Array1(I).NomeAttributo, 1)
                For cont = 1 To xzx
                    ' Up to 17 attributes fit, in columns 4 to 20. An 18th raises an index error
                    ' and ends in fine.
                    ListacolBlocchiBT(numerorigaBlocchiBT, 3 + cont) = Array1(I).NomeAttributo(cont) & "=" & Array1(I).ValoreAttributo(cont)
                Next cont
            End If

        Next I
        Exit Sub
fine:
        MsgBox(objUtil.GetResourceString("ErrorBlkBT"))
        Interrompi = 1
        erroririscontrati = 1

        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

    End Sub

End Class
End Namespace

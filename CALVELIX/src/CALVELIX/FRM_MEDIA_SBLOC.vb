' Turns an exported text file into a drawing of nested blocks laid out on sheets, fills a title
' block, then saves the drawing, numbers its sheets and can plot them to PDF. Premoelabora reads
' the file: lines of its first section go to PRJD1, which collects 'value|TAG' title entries in
' list, and later lines go to PLNT1, which collects block markers and attributes in List1.
' Elabora_lista_sch_bloc_mt turns List1 into rows of ListacolBlocchiMT, one per '.ECAB' block,
' holding its nesting level, sequence number and 'value=TAG' attributes. Inserisci_blocchi1 places
' those rows seven columns to a sheet and links the levels, and INSERISCI_BLOCCOtav_sb_mt then
' stamps the title block once per sheet. The steps share module-level state such as x, y, x0,
' COLx, Colonna, Montante and blockRefObj, and callers test Interrompi after each step to stop
' early. Option Compare Text makes every InStr test and string '=' comparison below ignore case.
Option Compare Text

Imports System.Text
Imports SeldeVia
Imports soltaRa

Namespace CALVELIX
Friend Class FRM_MEDIA_SBLOC
    ''' <summary>
    ''' Flags for levels 1 to 7. Index 0 takes blank rows, because Val of an empty string is 0.
    ''' </summary>
    Dim LivelloUsato(7) As Boolean
    ''' <summary>
    ''' Highest row index of ListacolBlocchiMT; blocks fill rows from 1 upward and row 0 is never
    ''' filled, so scans that start at 1 stop at the first empty name.
    ''' </summary>
    Dim Righelista2 As Integer = 1000
    ''' <summary>
    ''' Highest column index: column 1 holds the block name, 2 its level, 3 its sequence number and
    ''' 4 through 50 its attributes, so one block keeps at most 47 attributes and more raise an
    ''' index error.
    ''' </summary>
    Dim Colonnelista2 As Integer = 50
    ''' <summary>
    ''' VB bounds are inclusive, so the grid is 1001 by 51 cells; Premoelabora blanks every cell at
    ''' the start of each run.
    ''' </summary>
    Dim ListacolBlocchiMT(Righelista2, Colonnelista2) As String
    ''' <summary>
    ''' Count of filled rows; Inserisci_blocchi1 uses it as its loop length and as the progress bar
    ''' range.
    ''' </summary>
    Dim numerorigaBlocchiMT As Integer = 0
    ''' <summary>
    ''' Collects title-block entries of the first file section into list as 'value|TAG';
    ''' INSERISCI_BLOCCOtav_sb_mt later splits each entry at its first '|' and writes the value into
    ''' the title-block attribute with that tag.
    ''' </summary>
    Sub PRJD1(ByRef LineaInput As String)

        ' Each test is a substring match that ignores case under Option Compare Text, and every
        ' test runs. One line can therefore add several entries: RIF_PROGETTO= also matches
        ' PROGETTO=, and the CLIENTE= test appears twice. The value is everything after the first
        ' '='. Entries with the same tag are written to the title block in list order, so the last
        ' one wins.
        If InStr(LineaInput, "NOME_PROGETTO=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|IMPIANTO")
        If InStr(LineaInput, "RIF_PROGETTO=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|PROGETTO")
        If InStr(LineaInput, "CLIENTE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|CLIENTE1")
        If InStr(LineaInput, "DATA_CREAZIONE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|DATA")
        If InStr(LineaInput, "TENSIONE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|KV_IMP")
        If InStr(LineaInput, "NEUTRO=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NEUTRO")
        If InStr(LineaInput, "ICC=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|ICC_IMP")
        If InStr(LineaInput, "FREQUENZA=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|FREQ")
        If InStr(LineaInput, "COMMITTENTE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMITTENTE")
        If InStr(LineaInput, "COMMITTENTE2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMITTENTE2")
        If InStr(LineaInput, "COMMITTENTE3=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMITTENTE3")
        If InStr(LineaInput, "COMMESSA=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMESSA1")
        If InStr(LineaInput, "COMMESSA2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMESSA2")
        If InStr(LineaInput, "COMMESSA3=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|COMMESSA3")
        If InStr(LineaInput, "CLIENTE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|CLIENTE1")
        If InStr(LineaInput, "CLIENTE2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|CLIENTE2")
        If InStr(LineaInput, "NOME_PROGETTO2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|IMPIANTO2")
        If InStr(LineaInput, "IMPIANTO_MONTE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|Q_IMP_MONTE1")
        If InStr(LineaInput, "IMPIANTO_MONTE2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|Q_IMP_MONTE2")

        If InStr(LineaInput, "IN_SBARRE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|SB_IN")
        If InStr(LineaInput, "ICC_SBARRE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|SB_ICC")
        If InStr(LineaInput, "CARPENTERIA=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|Q_CARPENTERIA")
        If InStr(LineaInput, "CLASSE_ISOLAMENTO=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|Q_ISOL")
        ' 'IP=' also matches inside any longer key ending in IP, so a line such as XIP=5 yields
        ' '5|Q_IP' as well.
        If InStr(LineaInput, "IP=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|Q_IP")


        If InStr(LineaInput, "PROGETTO=") <> 0 And InStr(LineaInput, "NOME_PROGETTO=") = 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|PROGETTO")
        If InStr(LineaInput, "ARCHIVIO=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|ARCHIVIO")
        If InStr(LineaInput, "DISEGNATORE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|DISEGNATORE")
        If InStr(LineaInput, "REVISIONE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|REVISIONE")
        If InStr(LineaInput, "TAVOLA=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|TAVOLA")
        If InStr(LineaInput, "INTESTAZIONE=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|INTESTAZIONE1")
        If InStr(LineaInput, "INTESTAZIONE2=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|INTESTAZIONE2")
        If InStr(LineaInput, "INTESTAZIONE3=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|INTESTAZIONE3")
        If InStr(LineaInput, "INTESTAZIONE4=") <> 0 Then list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|INTESTAZIONE4")

    End Sub
    ''' <summary>
    ''' Handles every line after the first section: marking lines become attribute items and block
    ''' open and close markers are copied as bare items, so List1 keeps the file order that
    ''' Elabora_lista_sch_bloc_mt relies on to nest blocks.
    ''' </summary>
    Sub PLNT1(ByRef LineaInput As String)
        ' The item keeps the text after the first '=' with tag DESCRIZIONE0, e.g. MARCATURA=Q1
        ' gives 'Q1|DESCRIZIONE0'.
        If InStr(LineaInput, "MARCATURA=") <> 0 Then List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|DESCRIZIONE0")
        ' '.END ECAB' does not contain '.ECAB', because a space precedes the E, so each marker
        ' line adds one item and only '.ECAB' increments New_blocco.
        If InStr(LineaInput, ".END ECAB") <> 0 Then List1.Items.Add(".END ECAB")
        If InStr(LineaInput, ".ECAB") <> 0 Then List1.Items.Add(".ECAB") : New_blocco = New_blocco + 1

    End Sub
    ''' <summary>
    ''' Writes one value into the first attribute of the block reference whose tag equals Etichetta;
    ''' under Option Compare Text the tag test ignores case, and an empty label never matches. After
    ''' Update the attribute is moved from the origin to the origin, a zero displacement, and the
    ''' whole document is regenerated once per call whenever the block has attributes, even when no
    ''' tag matched.
    ''' </summary>
    Sub ImpostaAttributi2(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object)

        Dim Indice As Short
        Dim AttributeObj As Attributes

        Dim NEWPT1 As New SeldeVia.Point
        NEWPT1.x = 0
        NEWPT1.y = 0
        NEWPT1.z = 0
        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                ' The attribute collection is read here with indexes 1 through Count.
                For Indice = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(Indice).TagString = Etichetta And Etichetta <> "" Then
                        Blocco.GetAttributes(Indice).TextString = valore
                        Blocco.GetAttributes(Indice).Update()
                        Blocco.GetAttributes(Indice).Move(NEWPT1, NEWPT1)


                        Exit For
                    End If
                Next Indice
            End If
            ObjIntelliCad.ActiveDocument.Regen()
            AttributeObj = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Works like ImpostaAttributi2 but takes parallel value and label arrays and uses only the
    ''' slot at index Quanti_att, so callers fill one slot at a time and pass its index.
    ''' </summary>
    Sub ImpostaAttributi1(ByRef valore() As String, ByRef Etichetta() As String, ByRef Blocco As Object, ByRef Quanti_att As Short)

        Dim Indice As Short
        Dim AttributeObj As Attributes


        Dim NEWPT1 As New SeldeVia.Point
        NEWPT1.x = 0
        NEWPT1.y = 0
        NEWPT1.z = 0
        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                For Indice = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(Indice).TagString = Etichetta(Quanti_att) And Etichetta(Quanti_att) <> "" Then
                        Blocco.GetAttributes(Indice).TextString = valore(Quanti_att)
                        Blocco.GetAttributes(Indice).Update()
                        Blocco.GetAttributes(Indice).Move(NEWPT1, NEWPT1)
                        Exit For
                    End If
                Next Indice
            End If
            ObjIntelliCad.ActiveDocument.Regen()
            AttributeObj = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Runs the drawing steps in order and returns as soon as one sets Interrompi: open the block
    ''' library drawing, build the row grid, place the blocks, place the title block, purge, number
    ''' the sheets, save under NomefileSALVA and optionally plot. Inserisci_blocchi1 must run before
    ''' INSERISCI_BLOCCOtav_sb_mt, because it sets Prog_layer, which fixes how many title-block
    ''' copies are made, and adds the sheet count to list.
    ''' </summary>
    Sub ELABORA_Dati_sbloc_mt(ByRef objPdf As clPdf)
        Dim objUtility As New clUtility

        x = 0
        y = 0

        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Blocchi_mt.dwg")
        insPt = ObjIntellicad.Library.CreatePoint(x, y)

        Call Bloccoesistente_mt_sb(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If


        ' The library drawing becomes the active document that all later insertions go into;
        ' Salvafile1 writes it out with SaveAs under NomefileSALVA.
        ObjIntellicad.Documents.Open(BlkName)
        COLx = 0
        y0 = 310 * Val(RIG)
        Inizio = 0

        Elabora_lista_sch_bloc_mt()
        If Interrompi = 1 Then
            Exit Sub
        End If
        Dim Indice As Short
        ' Warns once for each row at level 7, scanning rows in order up to the first row with no
        ' block name.
        For Indice = 1 To Righelista2
            If ListacolBlocchiMT(Indice, 2) = "7" Then
                MsgBox(objUtility.GetResourceString("WarningLevel7"))
            End If
            If ListacolBlocchiMT(Indice, 1) = "" Then
                Exit For

            End If
        Next
        Call Inserisci_blocchi1()
        If Interrompi = 1 Then
            Exit Sub
        End If
        ' The title block starts on the first sheet at the origin, x0 = 450 * 0 = 0, and its
        ' copies are spread to the right one sheet width apart.
        COLx = 0
        x0 = (450 * Val(COLx))
        y0 = 0

        INSERISCI_BLOCCOtav_sb_mt()
        If Interrompi = 1 Then
            Exit Sub
        End If
        Dim LayerObj As Layer
        LayerObj = ObjIntelliCad.ActiveDocument.Layers.Item("INTERRUTTORI")

        ObjIntelliCad.ActiveDocument.PurgeAll()
        ObjIntelliCad.ActiveDocument.SetVariable("ATTDIA", 1)

        Dim g_imposta_terzinoInvisibile As Boolean
        If Fine_elaborazione = 1 Then
            g_imposta_terzinoInvisibile = True
        Else
            g_imposta_terzinoInvisibile = False
        End If
        Dim objSheetsMan As New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi, SheetManagerType.Mtb, g_currentDwgIsSubProject, g_imposta_terzinoInvisibile)
        ' Empty sheets are erased, then numbering starts at g_dwgLastSheetNumber + 1; on success
        ' the manager's last number is stored back, so after a previous last of 12 this drawing
        ' starts at 13 and the next drawing continues after it.
        If objUtility.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            Dim result2 As Boolean


            Call objSheetsMan.eraseEmptySheets()
            result2 = objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1)

            If result2 = False Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If

        Salvafile1()

        If FrmInizio.CheckBoxPDF.Checked = True Then
            Call Stampa_pdfreale_blocchi_mt_V2(objPdf, objSheetsMan, objUtility)
        End If

    End Sub
    ''' <summary>
    ''' Closes the active document without saving and quits the CAD application.
    ''' </summary>
    Sub Disabilita_IntelliCAD2()

        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()

    End Sub
    ''' <summary>
    ''' Same steps as Disabilita_IntelliCAD2: close without saving, then quit.
    ''' </summary>
    Sub Disabilita_IntelliCAD3()

        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()

    End Sub

    ''' <summary>
    ''' Returns the only block reference with attributes on layer TESTATA; when there are none or
    ''' several it shows a message, returns Nothing, sets Interrompi and the error flag and logs the
    ''' input file name. The filter uses DXF group codes: 0 for the entity type INSERT, 8 for the
    ''' layer name and 66 = 1 for entities followed by attributes.
    ''' </summary>
    Function CreaSelezione1() As Object
        Dim TypeCode(2) As Short
        Dim DataValue(2) As Object


        Dim objUtility As New clUtility

        Dim SSobject As SelectionSet


        SSobject = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
        Dim FilterType As Object
        Dim FilterData As Object

        ' creiamo la selezione e scegliamo gli elementi
        TypeCode(0) = 0
        DataValue(0) = "INSERT"

        TypeCode(1) = 8
        DataValue(1) = "TESTATA"

        TypeCode(2) = 66
        DataValue(2) = 1

        FilterType = New Short(2) {}
        FilterData = New Object(2) {}
        Array.Copy(TypeCode, FilterType, 3)
        Array.Copy(DataValue, FilterData, 3)


        SSobject.Select(CType(0, SelectionSetType), Nothing, Nothing, FilterType, FilterData)

        If SSobject.Count = 1 Then
            CreaSelezione1 = SSobject.Item(1)
        ElseIf SSobject.Count = 0 Then
            MsgBox(objUtility.GetResourceString("MissingBlock"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        Else
            MsgBox(objUtility.GetResourceString("WarningLayerTes"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        End If

    End Function

    ''' <summary>
    ''' Purges, then saves the active document under NomefileSALVA in format VERSIONE. An empty name
    ''' skips the save but still falls through to the failure block, as does any error while purging
    ''' or saving: the session is marked inactive, the error flag is set and the input file name is
    ''' logged.
    ''' </summary>
    Sub Salvafile1()

        On Error GoTo fine
        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.PurgeAll()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
        End If
fine:
        INTELLICAD_ATTIVO = False
        erroririscontrati = 1
        Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
    End Sub
    ''' <summary>
    ''' Places one block per grid row, left to right, seven columns to a sheet, with sheets 450
    ''' units apart. Each block goes at x = 120 + 450 * COLx + 40 * Colonna and y = 250 - 25 *
    ''' level, so the first row at level 2 lands at (160, 200). After each block it adds the link
    ''' from the previous row and, for levels above 2, Linea blocks at lower levels still in use;
    ''' when a sheet fills it closes the open levels and reopens them on the next sheet.
    ''' </summary>
    Sub Inserisci_blocchi1()

        Nuovo_foglio = 0
        Progressivo2 = 0
        Nuovo_foglio_forzato = 0
        Prog_layer = 1
        x0 = (450 * Val(COLx))
        x = 150 + x0
        LivelloUsato(1) = False
        LivelloUsato(2) = False
        LivelloUsato(3) = False
        Risalitacorta = 0
        Contettopresente = 0
        Colonna = 0
        ProgressBar2.Visible = True
        Dim base As Short
        ' Keeps the bar width near 625 whatever the row count: with 10 rows, 625 / 10 = 62.5
        ' rounds to 62 in the Short, for a width of 620. At least one row is needed, since 625 / 0
        ' is infinite and cannot become a Short.
        base = Math.Abs(625 / numerorigaBlocchiMT)
        ProgressBar2.Width = Math.Abs(numerorigaBlocchiMT * base)
        ProgressBar2.Maximum = numerorigaBlocchiMT
        ProgressBar2.Value = 0
        For Indice3 = 1 To numerorigaBlocchiMT
            MontanteR = 0
            x0 = (450 * Val(COLx))
            x = 120 + x0

            ' Pos_blocco reads the digits after the first four characters of the name, e.g.
            ' 'BLOC3' gives 3, which equals the level in column 2 for rows built by
            ' Elabora_lista_sch_bloc_mt.
            Montante = CType(ListacolBlocchiMT(Indice3, 2), Short)
            Blocco = ListacolBlocchiMT(Indice3, 1)
            Pos_blocco = (Val(Mid(ListacolBlocchiMT(Indice3, 1), 5)))
            Colonna = Colonna + 1
            y = 250 - (25 * Pos_blocco)

            ' An eighth column opens the next sheet: levels still used from this row on get a
            ' RIMANDO block at x = 430 on the old sheet (type 2), then COLx and Prog_layer
            ' advance, the row moves to column 1 and the same levels get a RIPERT block on the new
            ' sheet (type 3). E.g. row 8 lands on sheet 2 at x = 120 + 450 + 40 = 610.
            If Colonna > 7 Then

                FogliUsati = FogliUsati + 1
                Colonna = 6
                Tipoinserimento = 2
                Gestione_montanti_livelli1(Indice3, Tipoinserimento)
                Prog_layer = Prog_layer + 1
                COLx = COLx + 1
                Colonna = 1
                Nuovo_foglio = 1

                Tipoinserimento = 3
                Gestione_montanti_livelli1(Indice3, Tipoinserimento)

            End If

            y = 250 - (25 * Pos_blocco)
            Aggiungi_blocco1()
            If Interrompi = 1 Then
                Exit Sub
            End If
            ' From the second row on, Gestione_montanti1 picks the link block by comparing this
            ' row's level with the previous row's level.
            If Indice3 > 1 Then
                Montante2 = CType(ListacolBlocchiMT(Indice3 - 1, 2), Short)
                y = 250 - (25 * Pos_blocco)


                Gestione_montanti1()
            End If
            ' Only blocks at level 3 or deeper draw lines, one at each lower level that reappears
            ' further down the list.
            If Montante > 2 Then
                Tipoinserimento = 1

                Gestione_montanti_livelli1(Indice3, Tipoinserimento)
            End If
        Next
        ' The final sheet count goes into list as the DI title entry, which
        ' INSERISCI_BLOCCOtav_sb_mt reads afterwards.
        list.Items.Add(CStr(Prog_layer) & "|DI")
    End Sub

    ''' <summary>
    ''' Flags which of levels 1 to 3 occur from row NumeroRiga to the end of the grid, stopping
    ''' early once all three are flagged; blank rows only flag slot 0.
    ''' </summary>
    Sub CalcolaLivelliUsati1(ByRef NumeroRiga As Object)
        Dim Indice As Short
        Dim Rnum As Short

        Indice = NumeroRiga
        LivelloUsato(1) = False
        LivelloUsato(2) = False
        LivelloUsato(3) = False


        For Rnum = NumeroRiga To Righelista2
            LivelloUsato(Val(ListacolBlocchiMT(Rnum, 2))) = True

            If LivelloUsato(1) And LivelloUsato(2) And LivelloUsato(3) Then
                Exit Sub
            End If
        Next Rnum
    End Sub
    ''' <summary>
    ''' Returns the lowest of levels 1 to 3 not flagged in LivelloUsato, capped at MontanteOrig; the
    ''' loop runs from 3 down to 1, so the last unflagged level it meets is the lowest. E.g. with
    ''' only level 1 flagged, Trovato is 2, so MontanteOrig 3 gives 2 and MontanteOrig 1 gives 1;
    ''' with all three flagged MontanteOrig is returned.
    ''' </summary>
    Function PrimoLibero1(ByRef MontanteOrig As Short) As Short
        Dim Indice As Short
        Dim Trovato As Short


        Trovato = -1
        For Indice = 3 To 1 Step -1
            If Not LivelloUsato(Indice) Then
                Trovato = Indice
            End If

        Next

        If Not Trovato = -1 And Trovato <= MontanteOrig Then
            Return Trovato
        Else
            Return MontanteOrig
        End If
    End Function
    ''' <summary>
    ''' Inserts the title block at (x0, y0), fills its attributes from list, repeats it on every
    ''' sheet, optionally adds the logo the same way and sets the drawing language. A missing
    ''' title-block or logo file sets Interrompi and ends the method here; the logo file is checked
    ''' even when the logo box is unchecked.
    ''' </summary>
    Sub INSERISCI_BLOCCOtav_sb_mt()

        x = x0
        y = y0
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav_sb_mt.dwg")
        Bloccoesistente_mt_sb(BlkName)

        If Interrompi = 1 Then
            Exit Sub
        End If

        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        ' Each entry is split at its first '|', so a value that itself contains '|' is cut short
        ' and its tag no longer matches, e.g. 'A|B|DATA' gives value 'A' and tag 'B|DATA'.
        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items.Item(Indice), "|") <> 0 Then
                valore(Indice) = Mid(list.Items.Item(Indice), 1, InStr(list.Items.Item(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items.Item(Indice), InStr(list.Items.Item(Indice), "|") + 1)
            End If
            ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
        Next

        ' This makes one copy per sheet used, never fewer than three, 450 units apart, one sheet
        ' width each.
        blockRefObj.ArrayRectangular(1, Math.Max(3, Prog_layer), 1, 0, 450, 2)

        x = x0 + 10
        y = y0 - 15
        insPt = ObjIntellicad.Library.CreatePoint(x, y)

        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\__LOGO_PERS__.dwg")

        Bloccoesistente_mt_sb(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.ArrayRectangular(1, Math.Max(3, Prog_layer), 1, 0, 450, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)

        End If
        Call clUtility.setLanguage(Documento, g_dwgLanguage)

    End Sub
    ''' <summary>
    ''' Plots every sheet through the sheets manager, passing PCAD_SetWindowToPlot as the callback;
    ''' the current-layout flag is True when either PDF option 2 or 3 is chosen. The cross-pointer
    ''' layers are turned on only for the plot and off again after it.
    ''' </summary>
    Sub Stampa_pdfreale_blocchi_mt_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager, ByVal objUtil As clUtility)

        Dim bStampaLayoutCorrente As Boolean = False
        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
            bStampaLayoutCorrente = True
        End If
        Call SetCrossPointerLayers(g_dwgCrossPointer)
        ' cancelliamo gli elementi sui layes freezzati per errori nella stampa
        Call objUtil.removeEntityOnFreeze(ObjIntellicad.ActiveDocument)
        Call objSheetsMan.plotSheets_Callback(objPdf, bStampaLayoutCorrente, AddressOf PCAD_SetWindowToPlot)
        Call SetCrossPointerLayers(False)

    End Sub

    ''' <summary>
    ''' Sets Interrompi to 1 and logs when the file named by BlkName does not exist (Dir returns an
    ''' empty string) and otherwise to 0, so every call clears an earlier stop request; callers must
    ''' test Interrompi right after it.
    ''' </summary>
    Public Sub Bloccoesistente_mt_sb(ByRef BlkName As String)
        '    Se ce non abbiamo il blocco e quindi si esce dal programma

        Dim risp As String
        Dim objUtility As New clUtility
        risp = Dir(BlkName)
        Interrompi = 0
        If risp = "" Then
            MsgBox(objUtility.GetResourceString("MissingBlockExit", {BlkName}))
            Interrompi = 1
            erroririscontrati = 1
            Call scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Places a Linea block in the current column at the y the caller set for a level, on layer
    ''' INTERRUTTORI.
    ''' </summary>
    Sub Inserisci__linea1()


        x0 = 450 * Val(COLx)
        x = 120 + x0 + (40 * Colonna)


        BlkName = "Linea"
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
        ObjIntellicad.ActiveDocument.Regen()

    End Sub
    ''' <summary>
    ''' Inserts the block named in Blocco for grid row Indice3 at the current column and y, fills
    ''' its attributes and advances the progress bar. Any error while inserting or filling jumps to
    ''' errore and sets Interrompi, which makes Inserisci_blocchi1 stop.
    ''' </summary>
    Sub Aggiungi_blocco1()

        x0 = 450 * Val(COLx)
        x = 120 + x0 + (40 * Colonna)

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco


        Documento = ObjIntellicad.ActiveDocument


        On Error GoTo errore


        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
        ' valore and Etichetta are indexed by grid column and ImpostaAttributi1 reads only that
        ' slot. Splitting at the last '=' keeps an '=' inside the value: MARCATURA=A=B was stored
        ' as 'A=B=DESCRIZIONE0', which splits back into 'A=B' and DESCRIZIONE0.
        For Indice = 4 To Colonnelista2
            ' Attributes are read from column 4 up to the first empty cell, split at the last
            ' '='.
            If ListacolBlocchiMT(Indice3, Indice) <> "" Then
                If InStr(ListacolBlocchiMT(Indice3, Indice), "=") <> 0 Then
                    valore(Indice) = Mid(ListacolBlocchiMT(Indice3, Indice), 1, InStrRev(ListacolBlocchiMT(Indice3, Indice), "=") - 1)
                    Etichetta(Indice) = Mid(ListacolBlocchiMT(Indice3, Indice), InStrRev(ListacolBlocchiMT(Indice3, Indice), "=") + 1)

                End If

                ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
            Else
                Exit For

            End If
        Next
        ' The click handler is called directly to count one row; with one call per row the bar
        ' reaches Maximum on the last row, and the call also lets a pending cancel run.
        Call ProgressBar2_Click(ProgressBar2, New System.EventArgs())


        Exit Sub
errore:
        Interrompi = 1
    End Sub
    ''' <summary>
    ''' Links the current block to the previous row at the same position: RIS_CORT when the previous
    ''' row sits at a lower level than this one, otherwise RIS_LUNG; levels 1 then 2 give RIS_CORT,
    ''' while 2 then 2 or 3 then 1 give RIS_LUNG.
    ''' </summary>
    Sub Gestione_montanti1()


        x0 = 450 * Val(COLx)
        x = 120 + x0 + (40 * Colonna)
        If Montante2 < Montante Then
            Blocco = "RIS_CORT"

        Else

            Blocco = "RIS_LUNG"

        End If

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco


        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
        ObjIntellicad.ActiveDocument.Regen()
    End Sub

    ''' <summary>
    ''' Flags each level up to Montante that occurs from row NumeroRiga to the grid end, then places
    ''' one block per flagged level: a Linea below Montante (type 1), a RIMANDO at x = 430 on the
    ''' current sheet (type 2) or a RIPERT on the current sheet (type 3). The first qualifying row
    ''' fixes UltimoLivUsato; since the scan starts at the current row, whose level is Montante,
    ''' every level up to Montante that reappears is flagged.
    ''' </summary>
    Sub Gestione_montanti_livelli1(ByRef NumeroRiga As Short, ByRef Tipoinserimento As Short)
        Dim primo As Integer
        Dim Rnum As Short
        Dim Indice As Short
        Dim UltimoLivUsato As Short


        ' Row 1000 is the last grid row, so nothing is scanned or placed there.
        If NumeroRiga = Righelista2 Then
            Exit Sub
        End If
        For Indice = 1 To 6
            LivelloUsato(Indice) = False
        Next
        primo = 0
        For Rnum = NumeroRiga To Righelista2
            If Val(ListacolBlocchiMT(Rnum, 2)) <= Montante Then

                If primo = 0 Then
                    LivelloUsato(Val(ListacolBlocchiMT(Rnum, 2))) = True
                    UltimoLivUsato = Val(ListacolBlocchiMT(Rnum, 2))
                Else
                    If UltimoLivUsato >= Val(ListacolBlocchiMT(Rnum, 2)) Then
                        LivelloUsato(Val(ListacolBlocchiMT(Rnum, 2))) = True
                    End If

                End If
                primo = 1
            ElseIf Val(ListacolBlocchiMT(Rnum, 2)) > Montante Then
            End If
        Next


        For Indice = 1 To 6
            If LivelloUsato(Indice) = True Then
                ' Level 1 gives Chr(64), level 2 'A', level 3 'B' and so on; y = 225 - 25 * (level
                ' - 1) equals 250 - 25 * level, the row where blocks of that level sit, e.g. level
                ' 2 at y = 200.
                ValoreAtt = Chr(65 + Indice - 2)
                y = 225 - (25 * (Indice - 1))
                If Tipoinserimento = 1 Then
                    If Indice < Montante Then
                        Inserisci__linea1()
                    End If
                End If
                If Tipoinserimento = 2 Then
                    x = 430 + (450 * Val(COLx))
                    Inserimento_terminazione1()

                End If
                If Tipoinserimento = 3 Then
                    Call Gestione_montanti_iniziopag1()
                End If

            End If

        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Places a RIMANDO block at the x and y set by the caller and writes ValoreAtt into its VALORE
    ''' attribute.
    ''' </summary>
    Sub Inserimento_terminazione1()

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = "RIMANDO"
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"

        ObjIntellicad.ActiveDocument.Regen()
        EtichettaAtt = "VALORE"
        ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)

        Exit Sub
    End Sub
    ''' <summary>
    ''' Places a RIPERT block at x = 160 on sheet COLx, the x of column 1 (120 + 40), labelled with
    ''' the same ValoreAtt as the matching RIMANDO on the previous sheet.
    ''' </summary>
    Sub Gestione_montanti_iniziopag1()
        x0 = 450 * Val(COLx)
        x = 160 + x0
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = "RIPERT"


        Documento = ObjIntellicad.ActiveDocument


        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"

        ObjIntellicad.ActiveDocument.Regen()
        EtichettaAtt = "VALORE"
        Call ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)

    End Sub
    ''' <summary>
    ''' Shows the form, then sets its localized captions and the label naming the CAD library
    ''' version.
    ''' </summary>
    Private Sub FRM_MEDIA_SBLOC_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim objUtility As New clUtility
        Me.Show()

        Me.Text = objUtility.GetResourceString("MakeBlk")
        Me.Label1.Text = objUtility.GetResourceString("SearchFile") & " " & objUtility.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
        Me.Annulla1.Text = objUtility.GetResourceString("CancelButton")
    End Sub
    ''' <summary>
    ''' Advances the bar by one and pumps pending window messages, which lets a click on Annulla1
    ''' run during a long insertion. Once PremoAnnulla has set ANNULL, the next call closes the CAD
    ''' session and End stops the program at once.
    ''' </summary>
    Private Sub ProgressBar2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBar2.Click

        ProgressBar2.Value = ProgressBar2.Value + 1
        System.Windows.Forms.Application.DoEvents()

        If ProgressBar2.Value = ProgressBar2.Maximum Then
            ProgressBar2.Visible = False
        End If
        If ANNULL Then
            Call Disabilita_IntelliCAD2()
            End
        End If
    End Sub

    ''' <summary>
    ''' Handles one input file: resets lists, coordinates and the grid, reads and deletes the file,
    ''' runs the drawing steps, then closes the document or quits the CAD application. A file
    ''' without '.END PRJD' is rejected with a message and the CAD session is closed.
    ''' </summary>
    Sub Premoelabora(ByRef objPdf As clPdf)

        Dim Comando As String
        Dim objUtility As New clUtility
        Dim objUtility2 As New clUtility
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        x = 0
        y = 0
        x0 = 0
        X1 = 0
        y0 = 0
        y1 = 0
        For i As Integer = 0 To Righelista2
            For Indice2 As Integer = 0 To Colonnelista2
                ListacolBlocchiMT(i, Indice2) = ""
            Next Indice2
        Next i
        numerorigaBlocchiMT = 0
        If InStr(Label1.Text, ObjIntellicad.Version) = 0 Then
            Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version
        End If


        Call Codici_intellicad()

        If nomef = "" Then
        End If
        Dim Conteggiolocale As Short
        Dim File4 As String

        If nomef = "" Then
            Disabilita_IntelliCAD3()
            Exit Sub
        End If

        If NomefileSALVA <> "" Then
            ' The output file name without its folder becomes the FILE title entry, e.g.
            ' C:\out\plan.dwg gives 'plan.dwg|FILE'.
            list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|FILE")

        Else
            MsgBox(objUtility2.GetResourceString("MissingFileName"))
            Exit Sub  ' Termina se file di salvataggio assente
        End If


        ' The whole text is loaded here only to look for '.END PRJD'; the line-by-line pass below
        ' reopens the file.
        File4 = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)
        Txt1.Text = File4
        FileClose(1)

        Conteggiolocale = 0

        New_blocco = 0

        Dim trovato As Short

        trovato = 0


        If InStr(Txt1.Text, ".END PRJD") <> 0 Then
            trovato = 1
        End If

        If trovato = 0 Then
            MsgBox(objUtility2.GetResourceString("IncompleteExport"), MsgBoxStyle.OkOnly)
            Call Disabilita_IntelliCAD2()
            Txt1.Text = ""
            Exit Sub
        End If
        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)

        Dim esiste_un1 As Boolean

        Dim F5 As String


        Do
            LineaInput = xxfile.ReadLine
            If LineaInput Is Nothing Then
                Exit Do
            End If


            ' A line with '.' but no '=' counts as a section marker: lines before the first marker
            ' are ignored, lines from the first marker up to the second go to PRJD1 and all later
            ' lines to PLNT1. ICC=12.5 contains '=' and so is not a marker.
            If InStr(LineaInput, ".") <> 0 And InStr(LineaInput, "=") = 0 Then
                Conteggiolocale = Conteggiolocale + 1

            End If


            If Conteggiolocale = 1 Then
                PRJD1(LineaInput)

            End If


            If Conteggiolocale > 1 Then

                PLNT1(LineaInput)

            End If
        Loop

        xxfile.Close()


        ' The input file is deleted once read, before any drawing is made; a failed delete is
        ' ignored.
        esiste_un1 = My.Computer.FileSystem.FileExists(nomef)
        If esiste_un1 Then
            Try

                Kill(nomef)

            Catch
                ' Do nothing.

            End Try

        End If


        Me.Text = objUtility2.GetResourceString("FileGenerationIn", {nomef1})

        If Non_elaborare = 0 Then
            Call ELABORA_Dati_sbloc_mt(objPdf)

        End If

        ' A stopped run still saves the partial drawing; if saving failed, Salvafile1 has marked
        ' the session inactive and the form just hides.
        If Interrompi = 1 Then
            Call Salvafile1()
            Interrompi = 0
            If INTELLICAD_ATTIVO = False Then
                GoTo usc
            End If

        End If

        ' With Fine_elaborazione = 1 the optional follow-up processes run, the CAD application is
        ' quit and PremoAnnulla ends the program unless Non_elaborare is set; otherwise only the
        ' document is closed.
        If Fine_elaborazione = 1 Then

            ObjIntellicad.ActiveDocument.Close(False)
            If FrmInizio.CheckEleCAE.Checked Then
                For Each F5 In execute_par
                    Call Proces(F5)
                Next
            End If
            Call Disabilita_IntelliCAD2()


            INTELLICAD_ATTIVO = False
            ' The sibling name drops the last four characters of nomef, so C:\in\job.txt maps to
            ' C:\in\job.vbi.
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If
            Comando = Dir(Percorsofile & "\*.ELB")
            If Comando <> "" Then

            End If
        Else

            ObjIntellicad.ActiveDocument.Close(False)
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If



        End If
        If Fine_elaborazione = 1 Then
            PremoAnnulla()
        End If


        Me.Hide()
        Elaborazione_FALLITA = 0

        Exit Sub
usc:
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Sets ANNULL so the progress handler ends the program, quits the CAD session if it is marked
    ''' active and, when the option is checked, opens the output folder in Explorer. With
    ''' Non_elaborare = 0 it reports a logged error, closes the form and exits the application;
    ''' otherwise it only resets Non_elaborare, so the next call exits.
    ''' </summary>
    Sub PremoAnnulla()

        Dim chiama As String
        Dim chiama8 As Object
        Dim objUtility As New clUtility

        ANNULL = True
        If INTELLICAD_ATTIVO = True Then
            Call Disabilita_IntelliCAD3()
        End If
        If FrmInizio.Chk_opne.CheckState = System.Windows.Forms.CheckState.Checked Then

            chiama = "explorer.exe """ & Percorso_text1 & """"
            chiama8 = Shell(chiama, 2, False)

        End If

        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then
                MsgBox(objUtility.GetResourceString("ErrorLog", {Percorso_text1}))
            End If
            Me.Close()
            System.Windows.Forms.Application.Exit()


        Else
            Non_elaborare = 0
        End If


    End Sub
    Private Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        PremoAnnulla()
    End Sub

    Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click
    End Sub


    ''' <summary>
    ''' Builds the grid from List1 in one pass. Each '.ECAB' opens a record with the next sequence
    ''' number and a level one deeper than the current one, each '|' item adds an attribute to the
    ''' latest record, and '.END ECAB' makes the level one shallower. E.g. .ECAB, .ECAB, .END ECAB,
    ''' .END ECAB, .ECAB gives records 1, 2, 3 at levels 1, 2, 1, stored as rows BLOC1, BLOC2,
    ''' BLOC1.
    ''' </summary>
    Sub Elabora_lista_sch_bloc_mt()


        Dim Conteggio As Integer
        Dim ConteggioApparecchio As Integer
        Dim objUtility As New clUtility

        On Error GoTo fineerrore

        Progressivo = 0
        Montante = 0


        Righe = 2

        Dim COUNTERSTRINGHE As Integer = 0
        Dim str As String = ""

        Dim Apparecchio() As Apparecchio1
        Dim Indice2 As Integer

        For Indice = 0 To List1.Items.Count - 1
            If InStr(List1.Items.Item(Indice), ".ECAB") <> 0 Then
                Progressivo = Progressivo + 1
                Montante = Montante + 1
                ConteggioApparecchio = ConteggioApparecchio + 1
                ' Slot 0 of Apparecchio is never filled; records start at 1, which is why the loop
                ' below runs from 1 to UBound.
                ReDim Preserve Apparecchio(ConteggioApparecchio)
                Apparecchio(ConteggioApparecchio).Progressivo = Progressivo
                Apparecchio(ConteggioApparecchio).Montante = Montante
                Conteggio = 0
            End If
            If InStr(List1.Items.Item(Indice), "|") <> 0 Then
                Conteggio = Conteggio + 1
                ReDim Preserve Apparecchio(ConteggioApparecchio).NomeAttributo(Conteggio)
                ReDim Preserve Apparecchio(ConteggioApparecchio).ValoreAttributo(Conteggio)
                ' NomeAttributo takes the text before '|', which PLNT1 filled with the value, and
                ' ValoreAttributo takes the tag; the grid cell joins them as 'value=TAG', the form
                ' Aggiungi_blocco1 splits.
                Apparecchio(ConteggioApparecchio).NomeAttributo(Conteggio) = Mid(List1.Items.Item(Indice), 1, InStr(List1.Items.Item(Indice), "|") - 1)
                Apparecchio(ConteggioApparecchio).ValoreAttributo(Conteggio) = Mid(List1.Items.Item(Indice), InStr(List1.Items.Item(Indice), "|") + 1)

            End If
            ' A '.END ECAB' item, which the test above does not match, lowers Montante and closes
            ' the current level.
            If InStr(List1.Items.Item(Indice), ".END ECAB") Then
                Montante = Montante - 1
            End If

        Next
        str = ""

        ' If List1 held no '.ECAB', Apparecchio was never allocated and UBound raises, so the run
        ' ends in fineerrore; the same happens earlier when an attribute item precedes the first
        ' '.ECAB'.
        For IndiceApp As Integer = 1 To UBound(Apparecchio)
            Blocco = ""

            ' A record's level is 0 only when one more '.END ECAB' than '.ECAB' came before it;
            ' such a record gets no row.
            If Apparecchio(IndiceApp).Montante <> 0 Then
                Blocco = "BLOC" & CStr(Apparecchio(IndiceApp).Montante)


            End If

            If Blocco <> "" Then
                numerorigaBlocchiMT = numerorigaBlocchiMT + 1
                ListacolBlocchiMT(numerorigaBlocchiMT, 1) = Blocco
                ListacolBlocchiMT(numerorigaBlocchiMT, 2) = CStr(Apparecchio(IndiceApp).Montante)
                ListacolBlocchiMT(numerorigaBlocchiMT, 3) = CStr(Apparecchio(IndiceApp).Progressivo)
                For Indice2 = 1 To UBound(Apparecchio(IndiceApp).NomeAttributo)
                    ListacolBlocchiMT(numerorigaBlocchiMT, 3 + Indice2) = CStr(Apparecchio(IndiceApp).NomeAttributo(Indice2) & "=" & Apparecchio(IndiceApp).ValoreAttributo(Indice2))
                Next Indice2
            End If
        Next IndiceApp
        Exit Sub
fineerrore:
        MsgBox(objUtility.GetResourceString("ErrorBlkMT"))
        Interrompi = 1

        erroririscontrati = 1
        Call scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

    End Sub

End Class
End Namespace

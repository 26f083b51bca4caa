' Builds a UPS schematic drawing in IntelliCAD from a text export file. Premoelabora reads the
' file and sends the lines of its first dot-marked section to PRJD1, which fills list with
' title-block values, and the rest to PLNT1, which fills List1 with device values and .ECOM
' markers. ELABORA_Dati_UPS then opens the UPS template and has Elabora_lista_UPS group List1 into
' rows of Listacollegamenti1. It inserts one block per row through Inserisci_blocchi1 and
' Aggiungi_blocco1, and fills the title block from list. Items in both lists have the form
' value|TAG, and ImpostaAttributi1 writes each value into the block attribute with the matching
' tag. Failures set the shared Interrompi flag, which callers test between stages to stop early;
' the drawing is then saved, optionally plotted to PDF, and closed, and the CAD application quits
' when Fine_elaborazione is 1.
Option Compare Text
Option Strict Off
Option Explicit On
Namespace CALVELIX
Public Class Frm_ups
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Upper bounds of Listacollegamenti1, set in New; the clearing loop in Premoelabora and the
	''' column loop in Aggiungi_blocco1 run up to these bounds.
	''' </summary>
	Dim Righelista As Integer
	Dim Colonnelista As Integer
	''' <summary>
	''' Grid of device rows, used from row 1: column 1 holds the block name, column 2 Montante,
	''' column 3 Progressivo, and columns from 4 hold value=tag pairs, where the first empty cell
	''' ends the row's pairs.
	''' </summary>
	Dim Listacollegamenti1 As String(,)
	''' <summary>
	''' Number of rows used in Listacollegamenti1; Premoelabora resets it to 0, Elabora_lista_UPS
	''' raises it, and Inserisci_blocchi1 uses it as its loop bound.
	''' </summary>
	Dim numeroriga As Integer
    ''' <summary>
    ''' Each key found adds the text after the line's first = and a pipe and title-block tag to
    ''' list, so TENSIONE=0.4 adds 0.4|KV_IMP; keys match as substrings anywhere in the line.
    ''' </summary>
    Sub PRJD1(LineaInput As String)
        Dim i As Integer
        Dim Testo As String
        Dim Blocco As String
        Dim Quanti_att As Short

        If InStr(LineaInput, "NOME_PROGETTO=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|IMPIANTO")
        End If

        If InStr(LineaInput, "RIF_PROGETTO=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|PROGETTO")

        End If

        If InStr(LineaInput, "CLIENTE=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|CLIENTE1")

        End If

        If InStr(LineaInput, "DATA_CREAZIONE=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|DATA")

        End If

        If InStr(LineaInput, "TENSIONE=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|KV_IMP")

        End If


        If InStr(LineaInput, "TERRA=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|NEUTRO")

        End If


        If InStr(LineaInput, "FREQUENZA=", vbTextCompare) <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|FREQ")

        End If

    End Sub
    ''' <summary>
    ''' Same value|TAG scheme as PRJD1 but into List1; SOC_ keys map onto the same UPS_ tags, so
    ''' SOC_MODELLO=A yields A|UPS_MODELLO. The TIPO item is the one Elabora_lista_UPS later reads
    ''' as the block name.
    ''' </summary>
    Sub PLNT1(LineaInput As String)
        If InStr(LineaInput, "UPS_MODELLO=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_MODELLO")
        End If
        If InStr(LineaInput, "UPS_AN=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_AN")
        End If
        If InStr(LineaInput, "UPS_AUT=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_AUT")
        End If
        If InStr(LineaInput, "UPS_THDI=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_THDI")
        End If
        If InStr(LineaInput, "UPS_TEC=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_TEC")
        End If
        If InStr(LineaInput, "UPS_VI=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_VI")
        End If
        If InStr(LineaInput, "UPS_VU=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_VU")
        End If
        If InStr(LineaInput, "UPS_REND=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_REND")
        End If
        If InStr(LineaInput, "UPS_PN=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_PN")
        End If
        If InStr(LineaInput, "UPS_BATT=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_BATT")
        End If
        If InStr(LineaInput, "UPS_ECONVERSION=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_ECONVERSION")
        End If
        If InStr(LineaInput, "UPS_RETE=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_RETE")
        End If
        If InStr(LineaInput, "UPS_CONTATTI=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_CONTATTI")
        End If
        If InStr(LineaInput, "TIPO=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|TIPO")
        End If

        If InStr(LineaInput, "SOC_MODELLO=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_MODELLO")
        End If
        If InStr(LineaInput, "SOC_AN=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_AN")
        End If
        If InStr(LineaInput, "SOC_AUT=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_AUT")
        End If
        If InStr(LineaInput, "SOC_THDI=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_THDI")
        End If
        If InStr(LineaInput, "SOC_TEC=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_TEC")
        End If
        If InStr(LineaInput, "SOC_VI=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_VI")
        End If
        If InStr(LineaInput, "SOC_VU=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_VU")
        End If
        If InStr(LineaInput, "SOC_REND=", vbTextCompare) <> 0 Then
            List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=", vbTextCompare) + 1) + "|UPS_REND")
        End If

        If InStr(LineaInput, ".END ECOM", vbTextCompare) <> 0 Then
            List1.Items.Add(".END ECOM")
        End If
        ' A ".END ECOM" line does not contain ".ECOM", because a space precedes the E, so only the
        ' opening line adds an item and increments New_blocco.
        If InStr(LineaInput, ".ECOM", vbTextCompare) <> 0 Then
            List1.Items.Add(".ECOM")
            ' New_blocco counts device sections; Premoelabora sets it to 0 before reading the
            ' file.
            New_blocco = New_blocco + 1
        End If
    End Sub


    ''' <summary>
    ''' Writes valore into the first attribute of Blocco whose tag equals Etichetta, compared
    ''' case-insensitively under Option Compare Text, then calls Update and a zero-length Move from
    ''' the origin to itself. An empty Etichetta matches nothing, and the active document is
    ''' regenerated whenever the block has attributes, whether or not a tag matched.
    ''' </summary>
    Public Sub ImpostaAttributi2(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object)
        Dim Attrib As SeldeVia.Attributes
        Dim Point As SeldeVia.Point
        Point = New SeldeVia.Point
        Point.x = 0
        Point.y = 0
        Point.z = 0

        If Blocco.HasAttributes Then
            Dim indice As Short
            Dim Lista_attributi As Object

            ' Otteniamo tutti gli attributi del blocco
            Dim nomeB As String
            Dim speed As Double
            Dim x, y, z As Double
            If Blocco.GetAttributes.Count > 0 Then


                ' Attributes are indexed from 1 here; Exit For stops at the first match, so when a
                ' tag repeats only its first attribute is written.
                For indice = 1 To Blocco.GetAttributes.Count
                    Lista_attributi = Blocco.GetAttributes(indice)
                    If Lista_attributi.TagString = Etichetta And Etichetta <> "" Then


                        Lista_attributi = Blocco.GetAttributes(indice)
                        Lista_attributi.TextString = valore
                        Lista_attributi = Blocco.GetAttributes(indice)


                        Lista_attributi.Update()


                        Lista_attributi = Blocco.GetAttributes(indice)
                        Lista_attributi.Move(Point, Point)
                        Exit For
                    End If
                Next
            End If
            ObjIntellicad.ActiveDocument.Regen()
            Attrib = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Works like ImpostaAttributi2, but the value and tag come from the arrays at index
    ''' Quanti_att, so callers can fill shared valore and Etichetta arrays by position and pass the
    ''' index.
    ''' </summary>
    Public Sub ImpostaAttributi1(ByRef valore() As String, ByRef Etichetta() As String, ByRef Blocco As Object, ByRef Quanti_att As Short)
        Dim Attrib As SeldeVia.Attributes
        Dim Point As SeldeVia.Point
        Point = New SeldeVia.Point
        Point.x = 0
        Point.y = 0
        Point.z = 0

        If Blocco.HasAttributes Then
            Dim indice As Short
            Dim Lista_attributi As Object

            ' Otteniamo tutti gli attributi del blocco
            Dim nomeB As String
            Dim speed As Double
            Dim x, y, z As Double
            If Blocco.GetAttributes.Count > 0 Then


                For indice = 1 To Blocco.GetAttributes.Count
                    Lista_attributi = Blocco.GetAttributes(indice)
                    If Lista_attributi.TagString = Etichetta(Quanti_att) And Etichetta(Quanti_att) <> "" Then


                        Lista_attributi = Blocco.GetAttributes(indice)
                        Lista_attributi.TextString = valore(Quanti_att)
                        Lista_attributi = Blocco.GetAttributes(indice)


                        Lista_attributi.Update()


                        Lista_attributi = Blocco.GetAttributes(indice)
                        Lista_attributi.Move(Point, Point)
                        Exit For
                    End If
                Next
            End If
            ' Regen runs once per call, and callers call once per attribute, so filling a block
            ' with n attributes regenerates the drawing n times.
            ObjIntellicad.ActiveDocument.Regen()
            Attrib = Nothing

        End If
    End Sub

    Public Sub ELABORA_Dati_UPS(ByRef objPdf As soltaRa.clPdf)
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility

        x = 0
        y = 0
        ' The template path goes through Conver_BlocchiToCAD before it is checked and opened; if
        ' the file is missing, Bloccoesistente_ups sets Interrompi and nothing is opened.
        BlkName = objUtility.Conver_BlocchiToCAD(PercorsoPath + "\Blocchi\UPS.dwg")
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Bloccoesistente_ups(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        ObjIntellicad.Documents.Open(BlkName)

        ' Rows are built and inserted into the template that was just opened, so the order Open,
        ' Elabora_lista_UPS, Inserisci_blocchi1 matters.
        y0 = 0
        Inizio = 0
        Elabora_lista_UPS()
        Inserisci_blocchi1()
        If Interrompi = 1 Then
            Exit Sub
        End If

        ' Title block origin: INSERISCI_BLOCCOtav_UPS inserts at (x0, y0) and places the logo 11
        ' units right and 13 units up from that point.
        COLx = 0
        x0 = -10.42
        y0 = -22.68

        Call INSERISCI_BLOCCOtav_UPS()


        If Interrompi = 1 Then

            Exit Sub
        End If
        ' ATTDIA is set to 1 only after code has filled all the attributes; Salvafile1 runs
        ' PurgeAll again before saving.
        ObjIntellicad.ActiveDocument.PurgeAll()
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)
        Dim objSheetsMan As soltaRa.clSheetsManager
        Dim g_isLastSheet As Boolean

        ' The sheet manager is told whether this is the last file of the run, taken from
        ' Fine_elaborazione.
        If Fine_elaborazione = 1 Then
            g_isLastSheet = True
        Else
            g_isLastSheet = False
        End If
        objSheetsMan = New soltaRa.clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi(), soltaRa.SheetManagerType.Ups, g_currentDwgIsSubProject, g_isLastSheet, 0)

        ' Sheets are renumbered only for major version 5. Numbering continues from the last number
        ' of the previous drawing, and the new last number is stored for the next one; if
        ' numbering fails, only a message is shown.
        If objUtility.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            If Not objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If

SaltaFile2:
        ' The drawing is saved before plotting, and the objSheetsMan created above is reused for
        ' the PDF.
        Salvafile1()


        If FrmInizio.CheckBoxPDF.Checked = True Then
            Stampa_pdfreale_V2(objPdf, objSheetsMan)
        End If

    End Sub

    Public Sub Elabora_lista_UPS()
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility
        Dim sxerr As String
        Dim x As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Y As Integer
        On Error GoTo L0

        Progressivo = 0

        Dim Montante As Integer
        Montante = 0
        Dim Appoggio1 As String
        Appoggio1 = ""
        Dim Apparec As Apparecchio1()
        Apparec = Nothing
        Dim App_Indice As Integer
        Dim a As Integer
        Dim Verifica As Integer

        ' Every item containing .ECOM starts a new device record; .END ECOM lines add no item.
        For Indice = 0 To List1.Items.Count - 1
            If InStr(List1.Items(Indice), ".ECOM", vbTextCompare) <> 0 Then
                Progressivo = Progressivo + 1
                App_Indice = App_Indice + 1
                ReDim Preserve Apparec(App_Indice)
                Apparec(App_Indice).Progressivo = Progressivo
                Apparec(App_Indice).Montante = Module1.Montante
                ' Verifica restarts so that each record's pairs start at index 1; because
                ' App_Indice is raised before the ReDim, Apparec(0) is never filled.
                Verifica = 0

            End If

            If InStr(List1.Items(Indice), "|", vbTextCompare) <> 0 Then
                Verifica = Verifica + 1
                ReDim Preserve Apparec(App_Indice).NomeAttributo(Verifica)
                ReDim Preserve Apparec(App_Indice).ValoreAttributo(Verifica)

                ' Items have the form value|TAG, so NomeAttributo receives the value before the
                ' pipe and ValoreAttributo the tag after it; for example, 30|UPS_PN gives
                ' NomeAttributo 30 and ValoreAttributo UPS_PN.
                Apparec(App_Indice).NomeAttributo(Verifica) = Mid(List1.Items(Indice), 1, InStr(List1.Items(Indice), "|", vbTextCompare) - 1)
                Apparec(App_Indice).ValoreAttributo(Verifica) = Mid(List1.Items(Indice), InStr(List1.Items(Indice), "|", vbTextCompare) + 1)

            End If


        Next Indice
        Appoggio1 = ""
        ' If List1 held no .ECOM item, Apparec is still Nothing here and UBound raises an error,
        ' which lands in L0.
        For i = 1 To UBound(Apparec)


            Blocco = ""

            ' A record becomes a row only when its first pair is tagged TIPO, and that pair's
            ' value names the block. For example, .ECOM, UPS_X|TIPO, 30|UPS_PN gives column 1
            ' UPS_X, column 4 UPS_X=TIPO and column 5 30=UPS_PN.
            If Apparec(i).ValoreAttributo IsNot Nothing AndAlso Apparec(i).ValoreAttributo(1) = "TIPO" Then
                Blocco = Apparec(i).NomeAttributo(1)
            End If

            If Blocco <> "" Then
                numeroriga = numeroriga + 1
                Listacollegamenti1(numeroriga, 1) = Blocco
                Listacollegamenti1(numeroriga, 2) = Apparec(i).Montante
                Listacollegamenti1(numeroriga, 3) = Apparec(i).Progressivo
                For j = 1 To UBound(Apparec(i).NomeAttributo)
                    ' Pairs are stored as value=tag from column 4 on; more than 47 pairs in a
                    ' record, or more than 1000 rows, index past the grid and end in L0.
                    Listacollegamenti1(numeroriga, 3 + j) = Apparec(i).NomeAttributo(j) + "=" + Apparec(i).ValoreAttributo(j)
                Next j

            End If
        Next i
        Exit Sub

' Any runtime error in this routine shows a message, sets Interrompi and erroririscontrati, and
' logs the input file name nomef.
L0:

        MsgBox(objUtility.GetResourceString("ErrorUPS"))

        Interrompi = 1
        erroririscontrati = 1

        scrivologerrrorielab("Errore generico rielaborare file:" + nomef)
        Exit Sub

    End Sub


    ''' <summary>
    ''' Closes the active document without saving and quits IntelliCAD; Disabilita_IntelliCAD3 does
    ''' the same.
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
    ''' Saves only when NomefileSALVA is set, purging first and writing in the format given by
    ''' VERSIONE. A save error clears INTELLICAD_ATTIVO, which Premoelabora checks after a stop to
    ''' decide whether to skip its closing steps.
    ''' </summary>
    Sub Salvafile1()
        On Error GoTo L0
        If NomefileSALVA <> "" Then

            ObjIntellicad.ActiveDocument.PurgeAll()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
L0:
            INTELLICAD_ATTIVO = False
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" + nomef)

            Exit Sub
SaltaT:

        End If

    End Sub
    Public Sub Inserisci_blocchi1()

        Nuovo_foglio = 0
        Progressivo2 = 0
        x0 = 0
        x = 0

        ProgressBar2.Visible = True
        Dim valore_ras As Short
        ' With no rows the bar width is 0. The quotient is rounded to a Short: with 2 rows,
        ' 312.5 becomes 312, giving a bar width of 624.
        If numeroriga > 0 Then valore_ras = Math.Abs(625 / numeroriga)
        ProgressBar2.Width = Math.Abs(numeroriga * valore_ras)
        ProgressBar2.Maximum = numeroriga
        ProgressBar2.Value = 0
        ' Indice3 is shared with Aggiungi_blocco1, which reads the current row through it; the
        ' loop ends at the first row that sets Interrompi.
        For Indice3 = 1 To numeroriga
            x0 = 0
            x = 0

            Blocco = Listacollegamenti1(Indice3, 1)
            ' Pos_blocco is the number after the fourth character of the block name, so UPS_12
            ' gives 12; Val yields 0 when no digits follow.
            Pos_blocco = CInt(Val(Mid(Listacollegamenti1(Indice3, 1), 5)))
            Aggiungi_blocco1()
            If Interrompi = 1 Then
                Exit For
            End If

        Next Indice3

        ' The layer progressive is added as a DI item after the devices are inserted and before
        ' INSERISCI_BLOCCOtav_UPS copies list into the title block.
        list.Items.Add(Prog_layer & "|" & "DI")

    End Sub
    Sub INSERISCI_BLOCCOtav_UPS()

        On Error GoTo L0
        x = x0
        y = y0
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\blocchi\ATT_tav.dwg")


        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)


        ' Each value|TAG item of list is split into valore and Etichetta at the item's own index
        ' and written at once; an item without a pipe leaves those slots unchanged, but
        ' ImpostaAttributi1 is still called for it.
        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|", vbTextCompare) <> 0 Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|", vbTextCompare) - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|", vbTextCompare) + 1)
            End If
            ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
        Next Indice

        ' With the origin set in ELABORA_Dati_UPS, the logo lands at (0.58, -9.68), since -10.42 +
        ' 11 = 0.58 and -22.68 + 13 = -9.68.
        x = x + 11
        y = y + 13
        insPt = ObjIntellicad.Library.CreatePoint(x, y)


        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath + "\Blocchi\__LOGO_PERS__.dwg")

        ' The logo file must exist even when the logo checkbox is off; a missing file stops the
        ' run before any logo is inserted.
        Bloccoesistente_ups(BlkName)
        If Interrompi = 1 Then
            Exit Sub
        End If
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked = True Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If
        ' g_dwgLanguage is applied to the document whether or not the logo was inserted.
        soltaRa.clUtility.setLanguage(Documento, g_dwgLanguage)
        Exit Sub


' Any error above, including a failed insert, sets Interrompi and returns to the caller.
L0: Interrompi = 1
    End Sub
    ''' <summary>
    ''' Dir$ returns an empty string when the path names no file; in that case the routine shows a
    ''' message, sets Interrompi and erroririscontrati, and writes the block path to the log.
    ''' </summary>
    Sub Bloccoesistente_ups(ByRef BlkName As String)

        Dim Existe As String
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility

        Dim a As String

        a = Dir$(BlkName)


        ' Interrompi is cleared on every call, so after this routine returns the flag reflects
        ' only this check.
        Interrompi = 0
        If a = "" Then
            MsgBox(objUtility.GetResourceString("MissingBlockExit", {BlkName}))
            Interrompi = 1
            erroririscontrati = 1

            scrivologerrrorielab("Manca blocco " + BlkName + " rielaborare file:" + nomef)

            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Inserts the block named in Blocco for row Indice3 at x = 0 and the current shared y, then
    ''' fills its attributes. The block must already be defined in the open template, because only
    ''' ExistName is tested.
    ''' </summary>
    Sub Aggiungi_blocco1()
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility
        Dim esiste As Integer
        esiste = 0

        x0 = 0
        x = 0

        insPt = ObjIntellicad.Library.CreatePoint(x, y)


        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        On Error GoTo L1
        If ObjIntellicad.ActiveDocument.Blocks.ExistName(Blocco) Then esiste = 1

        If esiste = 1 Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        Else
            GoTo L1

        End If

        ' Columns from 4 are read in order until the first empty cell; each value=tag cell is
        ' split at its first = into valore and Etichetta at the column index.
        For Indice = 4 To Colonnelista

            If Listacollegamenti1(Indice3, Indice) <> "" Then
                If InStr(Listacollegamenti1(Indice3, Indice), "=", vbTextCompare) <> 0 Then

                    valore(Indice) = Mid(Listacollegamenti1(Indice3, Indice), 1, InStr(Listacollegamenti1(Indice3, Indice), "=", vbTextCompare) - 1)
                    Etichetta(Indice) = Mid(Listacollegamenti1(Indice3, Indice), InStr(Listacollegamenti1(Indice3, Indice), "=", vbTextCompare) + 1)
                End If
                ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
            Else
                Exit For
            End If


        Next Indice
        ' Advances the progress bar once per inserted block; the handler also processes pending UI
        ' events, which is where a cancel can take effect.
        ProgressBar2_Click(ProgressBar2, New System.EventArgs())
        Exit Sub

' Reached both when the block is not defined and on any runtime error after On Error; the run is
' stopped and the block name is logged.
L1:
        MsgBox(objUtility.GetResourceString("ErroBlkIn", {Blocco}))

        Interrompi = 1
        erroririscontrati = 1

        scrivologerrrorielab("Manca blocco " + Blocco + " rielaborare file:" + nomef)
    End Sub

	''' <summary>
	''' Shows the form at once and sets localised texts for the title, the label and the cancel
	''' button, with the IntelliCAD version appended to the label.
	''' </summary>
	Private Sub FRM_MEDIA_SBLOC_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility

        Me.Show()

        Me.Text = objUtility.GetResourceString("MakeUPS") 'Creazione schema UPS
        Me.Label1.Text = objUtility.GetResourceString("SearchFile") + " " + objUtility.GetResourceString("UsedLibreries") + " " + ObjIntellicad.Version
        Me.Annulla1.Text = objUtility.GetResourceString("CancelButton") 'Annulla
    End Sub

    ''' <summary>
    ''' Aggiungi_blocco1 also calls this directly after each block. DoEvents lets a pending Annulla1
    ''' click run PremoAnnulla, which sets ANNULL; the bar hides when it reaches Maximum, and once
    ''' ANNULL is set, CAD is closed and End terminates the process.
    ''' </summary>
    Private Sub ProgressBar2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBar2.Click
        ProgressBar2.Value = ProgressBar2.Value + 1
        System.Windows.Forms.Application.DoEvents()
        If ProgressBar2.Value = ProgressBar2.Maximum Then
            ProgressBar2.Visible = False
        End If
        If ANNULL = True Then
            Disabilita_IntelliCAD2()
            End
        End If

    End Sub

    Public Sub Premoelabora(ByRef objPdf As soltaRa.clPdf)

L0:


        Dim Stringa_lavoro As String
        Dim percorso_lavoro As String
        Dim objUtility As soltaRa.clUtility = New soltaRa.clUtility
        Dim objUtilityU As soltaRa.clUtility = New soltaRa.clUtility
        Dim sxerr As String

        list.Items.Clear()

        List1.Items.Clear()
        x = 0
        y = 0
        x0 = 0
        X1 = 0
        y0 = 0
        y1 = 0



        numeroriga = 0
        Dim riga, j As Integer
        ' The whole grid is cleared, including row and column 0, so that pairs left from a
        ' previous file cannot extend a new row past its first empty cell.
        For riga = 0 To Righelista
            For j = 0 To Colonnelista
                Listacollegamenti1(riga, j) = ""
            Next j
        Next riga
        ' The version is appended only if the label does not already show it.
        If InStr(Label1.Text, ObjIntellicad.Version, vbTextCompare) = 0 Then
            Label1.Text = Label1.Text + " " + "Stai usando le librerie " + ObjIntellicad.Version

        End If
        Rem gestisce le variabili intellicad


        Codici_intellicad()
        ' With no input file name, CAD is closed and the routine returns without processing.
        If nomef = "" Then
            Disabilita_IntelliCAD3()
            Exit Sub
        End If

        If NomefileSALVA <> "" Then
            list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\", , vbTextCompare) + 1) + "|" + "FILE")
        Else
            MsgBox(objUtilityU.GetResourceString("MissingFileName"))
            Exit Sub
        End If

        ' The whole text is loaded into Txt1 so it can be checked for the .END PRJD marker before
        ' the file is streamed line by line.
        Dim testoFile As String = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)
        Txt1.Text = testoFile
        FileClose(1)
        Dim Linea1, sleeperiod As Short
        Dim riga_completa1, lineadadecodficare As String
        Dim caratteridaunire As Short
        Dim esiste As Integer
        Dim Appoggio1 As String
        Dim App_codice_collegamento As Integer
        Dim a As Integer
        Dim App As String

again6:

        Linea1 = 0
        New_blocco = 0
        Dim verificastazione As Short
        verificastazione = 0
        ' Without .END PRJD the export is treated as incomplete: CAD is closed and nothing is
        ' drawn.
        If InStr(Txt1.Text, ".END PRJD", vbTextCompare) <> 0 Then
            verificastazione = 1
        End If
        If verificastazione = 0 Then
            MsgBox(objUtilityU.GetResourceString("IncompleteExport"))
            Disabilita_IntelliCAD2()
            Txt1.Text = ""
            Exit Sub
        End If
        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8) 'encoding utl8 non influente sull'inserimento dello schema

        While Not xxfile.EndOfStream

            LineaInput = xxfile.ReadLine()
            If LineaInput Is Nothing Then Exit While
            ' A line with a dot and no = is a section marker and advances Linea1. Lines before the
            ' first marker are ignored, the first section goes to PRJD1, and everything from the
            ' second marker on goes to PLNT1; TENSIONE=0.4 contains an =, so it counts as data.
            If InStr(LineaInput, ".", vbTextCompare) <> 0 And InStr(LineaInput, "=", vbTextCompare) = 0 Then

                Linea1 = Linea1 + 1
            End If
            If Linea1 = 1 Then
                PRJD1(LineaInput)
            End If
            If Linea1 > 1 Then
                PLNT1(LineaInput)
            End If

        End While
        xxfile.Close()

        Dim esisteFILELAB As Boolean
        esisteFILELAB = My.Computer.FileSystem.FileExists(nomef)
        If esisteFILELAB = True Then
            Try
                ' The input file is deleted once it has been parsed; a failure to delete is
                ' ignored.
                Kill(nomef)

            Catch
            End Try

        End If

        Me.Text = objUtilityU.GetResourceString("FileGenerationIn", {nomef1})


        ' Essential operations per drawing


        If Non_elaborare = 0 Then
            ' A non-zero Non_elaborare skips drawing for this file.
            ELABORA_Dati_UPS(objPdf)
        End If
        ' After a stop, the partial drawing is still saved; if that save cleared
        ' INTELLICAD_ATTIVO, the closing steps are skipped and the form is only hidden.
        If Interrompi = 1 Then
            Salvafile1()
            Interrompi = 0

            If INTELLICAD_ATTIVO = True Then
            Else
                GoTo salta
            End If

        End If


        ' On the last file of the run, the document is closed, optional electrical processing runs
        ' on each file in execute_par, CAD quits and PremoAnnulla ends the run; for other files
        ' only the document is closed.
        If Fine_elaborazione = 1 Then

            ObjIntellicad.ActiveDocument.Close(False)

            'eleborazione elettrica?
            If FrmInizio.CheckEleCAE.Checked = True Then
                For Each nomefile As String In execute_par
                    Proces(nomefile)

                Next
            End If
            Disabilita_IntelliCAD2()
            INTELLICAD_ATTIVO = False


            ' The .vbi file name is the input name with its last four characters replaced, so
            ' job.txt gives job.vbi.
            sxerr = Dir$(Mid(nomef, 1, Len(nomef) - 4) + ".vbi", vbNormal)
            If sxerr <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) + ".vbi")
            End If

            Dim entity As String

            entity = Dir$(Percorsofile + "\*.ELB", vbNormal)
            If entity <> "" Then



            End If

        Else
            ObjIntellicad.ActiveDocument.Close(False)

            sxerr = Dir$(Mid(nomef, 1, Len(nomef) - 4) + ".vbi", vbNormal)
            If sxerr <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) + ".vbi")
            End If
        End If


        If Fine_elaborazione = 1 Then

            PremoAnnulla()

        End If
        Me.Hide()
        Elaborazione_FALLITA = 0
        Exit Sub

salta:

        Me.Hide()

    End Sub
    ''' <summary>
    ''' Plots with shadows when RadioPdf2 or RadioPdf3 is checked; the cross-pointer layers are set
    ''' from g_dwgCrossPointer only for the plot and reset with False afterwards.
    ''' </summary>
    Public Sub Stampa_pdfreale_V2(ByRef objPdf As soltaRa.clPdf, ByRef objSheetsMan As soltaRa.clSheetsManager)
        Dim Stampa_ombre As Boolean
        Stampa_ombre = False
        If (FrmInizio.RadioPdf3.Checked = True Or FrmInizio.RadioPdf2.Checked = True) Then
            Stampa_ombre = True
        End If
        Call SetCrossPointerLayers(g_dwgCrossPointer)
        objSheetsMan.plotSheets_Callback(objPdf, Stampa_ombre, AddressOf PCAD_SetWindowToPlot) 'stampa pdf automatica su testata AutoCAD
        Call SetCrossPointerLayers(False)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets ANNULL, quits CAD if it is active and, if the checkbox is ticked, opens Explorer on
    ''' Percorso_text1. Unless Non_elaborare is set, it then reports logged errors and exits the
    ''' application; when Non_elaborare is set, it only clears that flag.
    ''' </summary>
    Public Sub PremoAnnulla()
        Dim objutility As soltaRa.clUtility = New soltaRa.clUtility
        Dim shell1 As String
        Dim app1

        ANNULL = True
        If INTELLICAD_ATTIVO = True Then
            Call Disabilita_IntelliCAD3()
        End If

        If FrmInizio.Chk_opne.CheckState = CheckState.Checked Then
            shell1 = "explorer.exe" & " " & Percorso_text1
            app1 = Shell(shell1, AppWinStyle.MinimizedFocus)
        End If

        If Non_elaborare = 0 Then

            If erroririscontrati = 1 Then
                MsgBox(objutility.GetResourceString("ErrorLog", {Percorso_text1}))
            End If
            Me.Close()
            System.Windows.Forms.Application.Exit()
        Else
            Non_elaborare = 0
        End If

    End Sub

    Private Sub Annulla1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        PremoAnnulla()

    End Sub
    Private Sub CmdPCP1_Click(sender As Object, e As EventArgs) Handles CmdPCP1.Click

    End Sub

    ''' <summary>
    ''' The ReDim bounds of 1000 and 50 give indices 0 to 1000 and 0 to 50; rows are used from 1,
    ''' and attribute columns from 4.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Righelista = 1000
        Colonnelista = 50
        ReDim Listacollegamenti1(Righelista, Colonnelista)
        numeroriga = 0
        InitializeComponent()
    End Sub
End Class
End Namespace

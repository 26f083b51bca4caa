' Turns a line-based input file into a CAD drawing of framed panels, then saves it and can plot it
' to PDF. Premoelabora reads the file and splits it at "..endpln" markers: header lines go to
' PRJD_mt, which fills `list` with "value|TAG" pairs, and panel lines go to PLNT_mt, which fills
' List1 with section-tagged width and drawing entries. ELABORA_Dati_mt then opens a template,
' walks List1 to place one block per section left to right on 450-unit-wide pages, and adds header
' and table blocks filled from `list`. It then hands the sheets to clSheetsManager and calls
' Salvafile_mt. Most state is module-wide: the Interrompi abort flag, the X0mt/Y0mt insertion
' cursor and the CARPENTERIA section counter.
Imports SeldeVia
Imports soltaRa

Namespace NordeZo
Friend Class FRM_mt
#Region "Variables"

    Dim LivelloUsato(6) As Boolean
    Dim RighelistaMT As Integer = 1000
    Dim ColonnelistaMT As Integer = 20
    ''' <summary>
    ''' The bounds come from the two fields above, so the array spans indices 0..1000 by 0..20;
    ''' field initializers run in declaration order.
    ''' </summary>
    Dim ListacolMT(RighelistaMT, ColonnelistaMT) As String
    Dim numerorigaMT As Integer = 0

#End Region

    ''' <summary>
    ''' Takes the text after the first "=" and stores it as "value|TAG", which the INSERISCI_
    ''' methods later split into attribute value and tag. For example "ref=A12" becomes
    ''' "A12|NOME-QUADRO1". "ref=" is tested before "desc=", so a line holding both counts as a
    ''' reference.
    ''' </summary>
    Public Sub PRJD_mt(ByRef LineaInput As String)
        If InStr(LineaInput, "ref=") Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO1")
        ElseIf InStr(LineaInput, "desc=") Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO2")
        Else
            ' The three box dimensions go to globals that INSERISCI_BLOCCOPROGMT passes to
            ' insertAttDimBox.
            If InStr(LineaInput, "QUADRO_H=") <> 0 Then g_AttDimBox_H = Mid(LineaInput, InStr(LineaInput, "=") + 1)
            If InStr(LineaInput, "QUADRO_L=") <> 0 Then g_AttDimBox_W = Mid(LineaInput, InStr(LineaInput, "=") + 1)
            If InStr(LineaInput, "QUADRO_P=") <> 0 Then g_AttDimBox_D = Mid(LineaInput, InStr(LineaInput, "=") + 1)
        End If
    End Sub

    ''' <summary>
    ''' A ".com" line opens a new section: it bumps CARPENTERIA and clears LARG_CARP so that only
    ''' the first "larghezza=" line of each section is recorded.
    ''' </summary>
    Public Sub PLNT_mt(ByRef LineaInput As String)
        If InStr(LineaInput, ".com") Then
            CARPENTERIA = CARPENTERIA + 1
            LARG_CARP = 0
            Exit Sub
        End If
        If InStr(LineaInput, "larghezza=") <> 0 And LARG_CARP = 0 Then
            ' Builds "section%BLOCCOMOD$l=width". With section 2, BLOCCOMOD 0 and "larghezza=600"
            ' this gives "2%0$l=600", and ELABORA_Dati_mt parses it back.
            List1.Items.Add(CStr(CARPENTERIA) & "%" & CStr(BLOCCOMOD) & "$l=" & Mid(LineaInput, InStr(LineaInput, "=") + 1))
            LARG_CARP = 1
        End If
        If InStr(LineaInput, "emf=") Then
            ' Looks up the emf name case-insensitively in column 0 of rows 1..Righe_file. Only the
            ' first match emits "section%dwg=name" and counts toward the progress bar maximum.
            For Indice = 1 To Righe_file
                If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Mid(LineaInput, InStr(LineaInput, "=") + 1)) Then
                    List1.Items.Add(CStr(CARPENTERIA) & "%" & "dwg=" & Trim(FILE_emf_dwg(Indice, 1)))
                    Progressione_barra = Progressione_barra + 1
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes valore into the first attribute whose tag equals Etichetta; attributes are indexed
    ''' from 1. An empty label matches nothing. The move uses the same point as source and target.
    ''' </summary>
    Public Sub ImpostaAttributi_mt(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object, ByRef Quanti_att As Short)
        Dim Attr As SeldeVia.Attributes
        Dim PointObj As SeldeVia.Point
        PointObj = ObjIntellicad.Library.CreatePoint(0, 0)
        PointObj.x = 0
        PointObj.y = 0
        PointObj.z = 0
        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                Dim I1 As Short
                For I1 = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(I1).TagString = Etichetta And Etichetta <> "" Then
                        Blocco.GetAttributes(I1).TextString = valore
                        Blocco.GetAttributes(I1).Update()
                        Blocco.GetAttributes(I1).Move(PointObj, PointObj)
                        Exit For
                    End If
                Next
            End If
            Attr = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Dir returns an empty string when the file is absent. Interrompi is reset to 0 on every call,
    ''' so each caller must test it right after the call, before the next check clears it.
    ''' </summary>
    Public Sub Bloccoesistentemt(ByRef BlkName As String)
        Dim objUtility As New clUtility
        Dim file_di_prova As String
        file_di_prova = Dir(BlkName)
        Interrompi = 0
        If file_di_prova = "" Then
            MsgBox(objUtility.GetResourceString("MissingBlockExit", BlkName))
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Chooses the template by CheckCarpAlt and aborts early if it is missing. It then places the
    ''' section blocks, inserts the header and table blocks, and runs sheet cleanup and numbering.
    ''' Finally it saves and optionally plots.
    ''' </summary>
    Public Sub ELABORA_Dati_mt(ByRef objPdf As clPdf)
        Dim objUtility As New clUtility
        X = 0
        Y = 0

        If FrmInizio.CheckCarpAlt.Checked Then
            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\EmptyModel.dwg")
        Else
            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Frqmt.dwg")
        End If

        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then Exit Sub
        ObjIntellicad.Documents.Open(BlkName)
        Pag_corrente = 1
        ColX = Pag_corrente - 1
        ' Page n starts at X = 450*(n-1), so page 1 is at 0 and page 2 at 450.
        X00 = 450 * (Val(CStr(ColX)))
        CARPENTERIA = 0
        BLOCCOMOD = 0
        Dim Anno As String
        Dim I As Short
        Dim N_tav As Short
        Dim CC As Short
        Dim FileLayout As String
        Dim objSheetsMan As clSheetsManager
        CC = 0
        IncrementaY = 0
        Cambia_pag = 0
        clUtility.AddLogLine("elabora_dati_mt - 1...", False)
        ' A "dwg=" entry starts a section and an "l=" entry adds a width. "dwg=" is tested first
        ' so a drawing entry is never read as a width.
        For I = 0 To List1.Items.Count - 1
            If InStr(List1.Items(I), "dwg=") Then
                ' The section number is the text before "%", and FileLayout keeps the rest, e.g.
                ' "dwg=ABC", which maps to BLOCCHI\ABC.DWG.
                N_tav = CShort(Mid(List1.Items(I), 1, InStr(List1.Items(I), "%") - 1))
                FileLayout = Mid(List1.Items(I), InStr(List1.Items(I), "%") + 1)
                ' Only the first drawing entry of each section inserts a block, because
                ' CARPENTERIA is set to that section afterwards.
                If N_tav <> CARPENTERIA Then
                    If (FrmInizio.CheckCarpAlt.Checked) Then
                        Cambia_pag = 0
                    Else
                        ' Page changes are deferred to the start of the next section, so a section
                        ' is never split across pages. In the alternate mode the flag is just
                        ' dropped and everything stays on one page.
                        If (Cambia_pag = 1) Then
                            Pag_corrente = Pag_corrente + 1
                            ColX = Pag_corrente - 1
                            X00 = 450 * (Val(CStr(ColX)))
                            X0mt = X00 + 75
                            Y0mt = 105
                            Cambia_pag = 0
                        End If
                    End If
                    CC = 1
                    Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(FileLayout, InStr(FileLayout, "=") + 1) & ".DWG")
                    Bloccoesistentemt(Blocco)
                    If Interrompi = 1 Then Exit Sub
                    Aggiungi_bloccocarp()
                    CARPENTERIA = N_tav
                    INSERIMENTO_MODULARE = 0
                End If
            ElseIf InStr(List1.Items(I), "l=") <> 0 Then
                ' Widths are divided by 10. From X0mt 75 on page 0, widths 1200, 1000 and 1100
                ' move X0mt to 195, 295 and 405. Since 405 - 0 > 319, the next section opens page
                ' 2 at X0mt = 450 + 75 = 525.
                X0mt = X0mt + CDbl(Mid(CStr(List1.Items(I)), InStr(List1.Items(I), "=") + 1)) / 10
                If X0mt - X00 > 319 Then Cambia_pag = 1
                CC = 0
            End If
        Next
        ' Adds the page count and the saved file's bare name as DI and FILE attributes for the
        ' header and table blocks inserted below.
        list.Items.Add(CStr(Pag_corrente) & "|DI")
        list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|FILE")
        Anno = "0"
        I = -1
        ColX = 0
        X00 = 450 * (Val(CStr(ColX)))
        ' Header block sits at the top of page 0.
        Y00 = 330
        INSERISCI_BLOCCOPROGMT()
        clUtility.AddLogLine("elabora_dati_mt - 2...", False)
        If Interrompi = 1 Then Exit Sub
        ColX = 0
        X00 = 450 * (Val(CStr(ColX)))
        If Not FrmInizio.CheckCarpAlt.Checked Then
            'se attivo dimbox tabella non la inserisce
            INSERISCI_BLOCCOtav_mt()
        End If
        If Interrompi = 1 Then Exit Sub

        ObjIntellicad.ActiveDocument.PurgeAll()
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1) 'disattiva le richieste degli attributi

        ' Tells the sheet manager whether this drawing is the last one of the run.
        Dim IsLastSheet As Boolean = (Fine_elaborazione = 1)

        clUtility.AddLogLine("elabora_dati_mt - 3...", False)
        Dim objSheetsManagerType As SheetManagerType

        If FrmInizio.CheckCarpAlt.Checked Then
            objSheetsManagerType = SheetManagerType.MtAlt
        Else
            objSheetsManagerType = SheetManagerType.Mt
        End If

        objSheetsMan = New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi, objSheetsManagerType, g_currentDwgIsSubProject, IsLastSheet, 0)

        ' Sheet cleanup and numbering run only when the installed major version is 5.
        If objUtility.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            clUtility.AddLogLine("elabora_dati_mt - 3a...", False)
            'Cancella i fogli vuoti (potrebbero capitare perchè il blocco potrebbe essere anonimo: TEST-1)
            objSheetsMan.eraseEmptySheets()
            clUtility.AddLogLine("elabora_dati_mt - 3b...", False)
            'Compatta i fogli (la testata è obliqua e puoi lasciare dei "buchi")
            objSheetsMan.compactSheets()
            'Numera i fogli
            clUtility.AddLogLine("elabora_dati_mt - 3c...", False)
            ' Numbering continues from the previous drawing's last sheet, and the new last number
            ' is kept for the next drawing.
            If Not objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If

        clUtility.AddLogLine("elabora_dati_mt - 4...", False)

        ' The drawing is saved before any PDF plotting.
        Salvafile_mt()

        If FrmInizio.RadioPdf.Checked Or FrmInizio.RadioPdf1.Checked Or FrmInizio.RadioPdf2.Checked Or FrmInizio.RadioPdf3.Checked Then
            'Setta le pagine (foglio, tav. ecc..) per la stampa PDF
            If objUtility.getAlriTixMajorVersion(PercorsoPath) = 5 Then
                Call Stampa_pdfreale_Mt_V2(objPdf, objSheetsMan)
            End If

        End If

    End Sub

    ''' <summary>
    ''' RadioPdf2 and RadioPdf3 request single plots. Cross-pointer layers follow g_dwgCrossPointer
    ''' during plotting and are switched off afterwards.
    ''' </summary>
    Public Sub Stampa_pdfreale_Mt_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager)
        Dim singlePlot As Boolean = False

        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then singlePlot = True

        SetCrossPointerLayers(g_dwgCrossPointer)
        Call objSheetsMan.plotSheets_Callback(objPdf, singlePlot, AddressOf PCAD_SetWindowToPlot)
        SetCrossPointerLayers(False)

        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' In normal mode, inserts the header block at (X00, Y00) and fills its attributes from `list`,
    ''' leaving boxPos as Nothing. In alternate mode no header is inserted and the dimension box
    ''' goes at (75, 15).
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROGMT()
        Dim newAttDimBox As New cleXteemDimBox(ObjIntellicad, PercorsoPath)
        Dim boxPos As SeldeVia.Point = Nothing

        If Not FrmInizio.CheckCarpAlt.Checked Then
            X = X00
            Y = Y00
            insPt = ObjIntellicad.Library.CreatePoint(X, Y)
            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_PROG_MT.dwg")
            Bloccoesistentemt(BlkName)
            If Interrompi = 1 Then Exit Sub
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            For Indice = 0 To list.Items.Count - 1
                If InStr(list.Items(Indice), "|") Then
                    ' Items without "|" leave valore and Etichetta at that index unchanged before
                    ' the attribute is written.
                    valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                    Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                End If
                valx = valore(Indice)
                eticx = Etichetta(Indice)
                ImpostaAttributi_mt(valx, eticx, blockRefObj, Indice)
            Next
        Else
            boxPos = New SeldeVia.Point()
            boxPos.x = 75
            boxPos.y = 15
        End If

        newAttDimBox.insertAttDimBox(boxPos, g_AttDimBox_H, g_AttDimBox_W, g_AttDimBox_D)
    End Sub

    ''' <summary>
    ''' Inserts the table block at (X00, 0), fills it from `list`, then copies it.
    ''' ArrayRectangular(1, 5, 1, 0, 450, 2) makes one row of five copies 450 apart, one per page
    ''' slot.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_mt()
        X = X00
        Y = 0
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_tav_mt.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then Exit Sub
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|") Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)
            ImpostaAttributi_mt(valx, eticx, blockRefObj, Indice)
        Next
        blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)
        X = X00 + 11
        Y = 10
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        ' The logo file is checked even when ChkLogo is off, so a missing logo aborts the run
        ' either way.
        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\__LOGO_PERS__.dwg")
        Bloccoesistentemt(BlkName)
        If Interrompi = 1 Then Exit Sub
        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)
            ' The logo is repeated across five pages and then in two rows 330 apart, matching the
            ' header height used for Y00.
            blockRefObj.ArrayRectangular(2, 1, 1, 330, 0, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If
        clUtility.setLanguage(Documento, g_dwgLanguage)

    End Sub

    ''' <summary>
    ''' Closes the active drawing without saving and shuts down the CAD application.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD1_mt()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub

    ''' <summary>
    ''' Uses DXF group codes 0, 8 and 66 to select block references on layer TESTATA that carry
    ''' attributes. Exactly one match is returned. Zero or several matches show a message, set the
    ''' abort and error flags, and return Nothing.
    ''' </summary>
    Public Function CreaSelezione_mt() As Object
        Dim objUtility As New clUtility
        Dim OsnapMode4 As SeldeVia.SelectionSet = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
        Dim Vals(2) As Integer
        Dim vToConvert(2) As Object
        Vals(0) = 0
        vToConvert(0) = "INSERT"
        Vals(1) = 8
        vToConvert(1) = "TESTATA"
        Vals(2) = 66
        vToConvert(2) = 1
        OsnapMode4.Select(SelectionSetType.vicSelectionSetAll, Nothing, Nothing, Vals, vToConvert)
        'Ok ho un solo blocco con quel nome e proseguo
        If OsnapMode4.Count = 1 Then
            Return OsnapMode4.Item(1)
        ElseIf OsnapMode4.Count = 0 Then
            MsgBox(objUtility.GetResourceString("MissingBlock"))
            CreaSelezione_mt = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
            Exit Function
        Else
            MsgBox(objUtility.GetResourceString("WarningLayerTes"))
            CreaSelezione_mt = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
            Exit Function
        End If
    End Function
    Public Sub Salvafile_mt()
        Dim File_Ins As Boolean
        ' The input file is deleted only when the run was not aborted.
        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.Regen()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            ' After saving a completed run, the input file is deleted; a failed delete is ignored.
            File_Ins = My.Computer.FileSystem.FileExists(nomef)
            If File_Ins And Interrompi = 0 Then
                On Error Resume Next
                Kill(nomef)
            End If
        End If
        ' When a save name exists, execution falls through to L0, so INTELLICAD_ATTIVO ends False.
        ' Premoelabora's abort path relies on this to close the CAD session.
        On Error GoTo L0
        If NomefileSALVA = "" Then
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
        End If
L0:
        INTELLICAD_ATTIVO = False
    End Sub
    ''' <summary>
    ''' Inserts the current block at X0mt. Its Y is 80 when the file name starts with "X" in any
    ''' case, e.g. "XA1.DWG", and 105 otherwise. An insertion error shows a message but does not set
    ''' Interrompi.
    ''' </summary>
    Public Sub Aggiungi_bloccocarp()
        Dim objUtility As New clUtility
        On Error GoTo L0
        X = X0mt
        BlkName = Blocco
        Dim NOME_RIC As String
        NOME_RIC = Mid(BlkName, InStrRev(BlkName, "\") + 1)
        If UCase(Mid(NOME_RIC, 1, 1)) = "X" Then
            Y0mt = 80
        Else
            Y0mt = 105
        End If
        Y = Y0mt
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        ' Advances the progress bar through its click handler once per inserted block.
        ProgressBarmt_Click(ProgressBarMT, New System.EventArgs())
        Exit Sub
L0:
        MsgBox(objUtility.GetResourceString("ErrorInsertIn", BlkName))
    End Sub

    ''' <summary>
    ''' Marks the run as cancelled, closes CAD if it is still active, and can open Explorer on the
    ''' chosen folder with its quotes stripped and re-added. If Non_elaborare is 0 it reports logged
    ''' errors and exits the application; otherwise it only clears that flag.
    ''' </summary>
    Private Sub PremoAnnulla()
        Dim objUtility As New clUtility

        Dim Python As String
        Dim ProcessID As Object
        ANNULL = True
        If INTELLICAD_ATTIVO = True Then
            Disabilita_IntelliCAD1_mt()
        End If
        If FrmInizio.Chk_opne.CheckState = CheckState.Checked Then
            Python = "explorer.exe """ & Replace(FrmInizio.Text1.Text, """", "") & """"
            ProcessID = Shell(Python, AppWinStyle.MinimizedFocus)
        End If
        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then
                MsgBox(objUtility.GetResourceString("ErrorLog", Percorso_text1))
            End If
            Me.Close()
            System.Windows.Forms.Application.Exit()
        Else
            Non_elaborare = 0
            Exit Sub
        End If
    End Sub

    Public Sub Premoelabora(ByRef objPdf As clPdf)
        Dim objUtility As New clUtility
        Progressione_barra = 0
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        ' Every list is cleared first so entries from a previous file cannot leak into this
        ' drawing.
        numerorigaMT = 1
        Dim N_tav As Short
        clUtility.AddLogLine("elabora - 1...", False)
        If InStr(Label1.Text, ObjIntellicad.Version) = 0 Then Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version
        If nomef = "" Then
            Disabilita_IntelliCAD1_mt()
            Exit Sub
        End If
        N_tav = 0
        CARPENTERIA = 0
        BLOCCOMOD = 0
        LARG_CARP = 0
        ALT_BLOCCO = 0
        Noh = 0
        Dim valore As String
        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)
        Try
            While True
                valore = xxfile.ReadLine()
                If valore Is Nothing Then
                    Exit While
                End If
                ' N_tav counts marker lines. Lines before the first go to PRJD_mt, lines from the
                ' first marker up to the second go to PLNT_mt, and later lines are read but
                ' ignored.
                If valore = "..endpln" Then N_tav = N_tav + 1
                If N_tav = 0 Then PRJD_mt(valore)
                If N_tav = 1 Then PLNT_mt(valore)
            End While
        Finally
            xxfile.Close()
        End Try
        X0mt = 75
        Y0mt = 105
        Text = Text & " file: " & nomef1

        ProgressBarMT.Visible = True
        If Progressione_barra <> 0 Then
            ' The bar maximum equals the number of matched drawings, and Valore_toolbar is 625
            ' divided by it, e.g. 25 drawings give 25.
            Valore_toolbar = CShort(Math.Abs(625 / Progressione_barra))
            ProgressBarMT.Maximum = Progressione_barra
        End If

        clUtility.AddLogLine("elabora - 2...", False)

        If Non_elaborare = 0 Then ELABORA_Dati_mt(objPdf)

        clUtility.AddLogLine("elabora - 3...", False)

        ' On abort the partial drawing is still saved. If CAD is no longer marked active, the
        ' method closes it, cancels and returns.
        If Interrompi = 1 Then
            Salvafile_mt()
            Interrompi = 0
            If INTELLICAD_ATTIVO = False Then
                Disabilita_IntelliCAD1_mt()
                PremoAnnulla()
                Me.Hide()
                Exit Sub
            End If
        End If

        ' After the last file, it optionally runs Proces for each execute_par entry and shuts CAD
        ' down; otherwise it only closes the document. In both cases the ".vbi" file sharing the
        ' input's base name is removed, which assumes a four-character extension, e.g. "job.txt"
        ' gives "job.vbi".
        If Fine_elaborazione = 1 Then
            If FrmInizio.CheckEleCAE.Checked Then
                Dim Handle As String
                For Each Handle In execute_par
                    Proces(Handle)
                Next Handle
            End If
            Disabilita_IntelliCAD1_mt()
            INTELLICAD_ATTIVO = False
            If Dir(Mid(nomef, 1, Len(nomef) - 4) + ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) + ".vbi")
            End If
        Else
            ObjIntellicad.ActiveDocument.Close(False)
            If Dir(Mid(nomef, 1, Len(nomef) - 4) + ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) + ".vbi")
            End If
        End If
        If Fine_elaborazione = 1 Then
            PremoAnnulla()
        End If
        Me.Hide()
        Elaborazione_FALLITA = 0
    End Sub

    Private Sub Frm_mt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Show()
    End Sub
    ''' <summary>
    ''' Each call adds one step and hides the bar when it reaches the maximum.
    ''' </summary>
    Private Sub ProgressBarmt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBarMT.Click
        ProgressBarMT.Value = ProgressBarMT.Value + 1
        System.Windows.Forms.Application.DoEvents()
        If ProgressBarMT.Value = ProgressBarMT.Maximum Then
            ProgressBarMT.Visible = False
            Exit Sub
        End If
    End Sub

    Private Sub Annulla1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Annulla1.Click
        PremoAnnulla()
    End Sub

    Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click
    End Sub

    ''' <summary>
    ''' Shows the form and sets the localized caption, search label with library version, and cancel
    ''' text.
    ''' </summary>
    Private Sub FRM_mt_Load_1(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim objUtility As New clUtility
        Me.Show()

        Me.Text = objUtility.GetResourceString("MakeMT")
        Label1.Text = objUtility.GetResourceString("SearchFile") & " " & objUtility.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version

        Annulla1.Text = objUtility.GetResourceString("CancelButton")

    End Sub

    Private Sub Txt1_TextChanged(sender As Object, e As EventArgs) Handles Txt1.TextChanged

    End Sub
End Class
End Namespace

' Builds a low-voltage single-line diagram drawing in the CAD host. It opens a template drawing,
' places project, table, logo and typical-symbol blocks on a sheet grid 450 units wide and 330
' high, and fills block attributes from "value|tag" list entries. It then renumbers the sheets,
' saves, and can plot the sheets to PDF. The routines share form-level state (x, y, x0, y0, insPt,
' BlkName, blockRefObj, Documento, Indice), so each one sets its coordinates before creating
' insPt. After each Bloccoesistente call they check Interrompi and return when it is 1.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports seldeVia
Imports soltaRa
Imports System.IO
Imports System.Collections.ObjectModel

Namespace CALVELIX
Partial Friend Class frm_unifilare_bt
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes valore into the first attribute of Blocco whose tag equals Etichetta. With Option
    ''' Compare Text, "Tag" and "TAG" match. The ACCESSORI tag is the exception: its value is split
    ''' into separate accessory blocks instead of being written to an attribute. An empty Etichetta
    ''' never matches, so nothing is written.
    ''' </summary>
    Public Sub ImpostaAttributi(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object, ByRef Quanti_att As Short)


        Dim objAttrib As SeldeVia.Attribute
        Dim newPt As SeldeVia.Point
        Dim Attribs As Object
        Dim P1 As Short
        newPt = New SeldeVia.Point
        newPt.x = 0
        newPt.y = 0
        newPt.z = 0

        If Etichetta = "ACCESSORI" Then
            Scomponi_accessori(valore)
        Else
            If Blocco.HasAttributes Then

                If Blocco.GetAttributes.Count > 0 Then

                    ' Exit For stops at the first match, so if two attributes share a tag only the
                    ' first one receives the value.
                    For P1 = 1 To Blocco.GetAttributes.Count
                        If Blocco.GetAttributes(P1).TagString = Etichetta And Etichetta <> "" Then

                            Blocco.GetAttributes(P1).TextString = valore
                            Blocco.GetAttributes(P1).Update()
                            ' The move goes from the origin to the origin, so the attribute's
                            ' position does not change after Update.
                            Blocco.GetAttributes(P1).Move(newPt, newPt)
                            Exit For
                        End If
                    Next
                End If
                objAttrib = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits a comma-separated list and calls Aggiungi_blocco_Accessori once per item. Because the
    ''' string is passed ByRef, the caller's string is left holding only the last item. Example:
    ''' "A,B,C," loses its trailing comma, then A and B are peeled off inside the loop and C is
    ''' passed by the Else branch.
    ''' </summary>
    Public Sub Scomponi_accessori(ByRef accessori1 As String)
        Dim accessori2 As String
        Dim Ind As Short

        ' Mid with only a start position of Len returns the last character, so exactly one
        ' trailing comma is dropped. This keeps an empty final item from being passed on.
        If Mid(accessori1, Len(accessori1)) = "," Then accessori1 = Mid(accessori1, 1, Len(accessori1) - 1)

        ' The loop runs at most 21 times. On the last pass, if a comma is still present, the 21st
        ' item is passed and the rest of the string is not used.
        For Ind = 0 To 20
            If InStr(accessori1, ",") Then
                accessori2 = Mid(accessori1, 1, InStr(accessori1, ",") - 1)
                Aggiungi_blocco_Accessori(accessori2)
                accessori1 = Mid(accessori1, InStr(accessori1, ",") + 1)
            Else
                Aggiungi_blocco_Accessori(accessori1)
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Runs the whole drawing job and ends in Salvafile and the optional PDF plot. On any runtime
    ''' error it shows the message and sets Interrompi to 1.
    ''' </summary>
    Public Sub ELABORA_Dati(ByRef objPdf As clPdf, ByVal fileName As String)

        Dim Errore_caricamento As Byte
        Dim largh_par As String
        Dim Soc_alim As Byte
        Dim Tipo_quadro As Byte
        Dim Prima_colonna As Byte


        Dim cl As New soltaRa.clUtility

        On Error GoTo ErrHandler

        x = 0
        y = 0
        ' The "soc" case uses the SchemaBT_soc template and passes 6 instead of 2 to
        ' clSheetsManager through Soc_alim.
        If subString = "soc" Then
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\SchemaBT_soc.dwg")
            Soc_alim = 6
        Else
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\SchemaBT.dwg")
            Soc_alim = 2
        End If


        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub

        ' Opening the template makes it the active document, which every later ModelSpace
        ' insertion targets.
        ObjIntellicad.Documents.Open(BlkName)


        Dim Inizio As String
        Dim COL As Short
        Dim Somma As Boolean

        Errore_caricamento = 0
        Somma = False
        Tipo_quadro = 0
        Inizio = "0"
        COL = -1
        RIG = 4
        COLx = 0


        y0 = 330 * Val(RIG)
        Inizio = 0
        Elabora_lista3()

        Prima_colonna = 1
        If Interrompi = 1 Then Exit Sub

        Dim strConta_appo As String
        Dim larg1_par_cart As String
        Dim larg2_par_cart As String
        Dim Indice_logo As Byte
        Dim azioni As Byte
        Dim Indice_Col As Byte

        Dim Indice_RIGA As Byte
        Dim logo As Boolean
        Dim inizio_scrittura As Byte
        Dim altezza_testo_par As Byte
        Dim larghezza_testo_par As Single
        Dim TestoString As String
        Dim Lunghezza_testo_par_cart As Single
        Dim obje_layerchk As object
        Dim str_UTF As String = ""
        Dim Layer As Layer
        Dim i As Integer
        Indice_Col = 0 : Indice_RIGA = 1 : azioni = 1 : inizio_scrittura = 1
        i = 0

        ' These values override the earlier RIG = 4 setup. With RIG 5 and COLx 0, x0 is 0 and y0
        ' is 1650, and the block routines position themselves from this point.
        RIG = 5
        COLx = 0
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)

        ''''''''''''''CARTIGLIO''''''''''''''''''''

        INSERISCI_BLOCCOPROG()
        If Interrompi = 1 Then Exit Sub

        ''''''''''''''CARTIGLIO''''''''''''''''''''

        INSERISCI_BLOCCOtav()
        If Interrompi = 1 Then Exit Sub
        ''''''''''''''CARTIGLIO'''''''''''''''''''''
        INSERISCI_BLOCCOCart()
        If Interrompi = 1 Then Exit Sub
        INSERISCI_tipici()
        If Interrompi = 1 Then Exit Sub

        Layer = ObjIntellicad.ActiveDocument.Layers.Item("INTERRUTTORI")
        ObjIntellicad.ActiveDocument.PurgeAll()

        Dim Punto_opp As System.Drawing.Point
        Punto_opp = New System.Drawing.Point
        Punto_opp.X = 5
        Punto_opp.Y = 5

        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)


        Dim ExtensioneFile As String
        Dim num_aumento As Integer = 0
        Dim File_inesistente As Boolean = True
        Dim File_aumento As String = ""

        ' An extension longer than four characters carries a numeric suffix. For "plan.dwg3",
        ' num_aumento is 3 and File_aumento becomes "plan.dwg4" in the same folder. Without a
        ' suffix, "plan.dwg" gives "plan.dwg1".
        ExtensioneFile = Path.GetExtension(fileName)
        If Len(ExtensioneFile) > 4 Then
            num_aumento = Mid(ExtensioneFile, 5)
            File_aumento = Path.GetDirectoryName(fileName) & "\" & Path.GetFileNameWithoutExtension(fileName) & Mid(ExtensioneFile, 1, 4) & (num_aumento + 1).ToString

            If File.Exists(File_aumento) Then
                File_inesistente = False
            Else
                File_inesistente = True
            End If
            ' In this branch the flag passed to clSheetsManager is decided by Fine_elaborazione:
            ' it is True only when Fine_elaborazione is 1.
            If Fine_elaborazione = 1 Then
                File_inesistente = True
            Else
                File_inesistente = False
            End If
        Else
            File_aumento = fileName & "1"
            If File.Exists(File_aumento) Then
                File_inesistente = False
            Else
                File_inesistente = True
            End If
        End If

        ' The sheet manager gets the host, a block selection group, the Soc_alim code, the
        ' subproject flag and File_inesistente.
        Dim obj_sheet As New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi(), Soc_alim, g_currentDwgIsSubProject, File_inesistente, 0)
        ' Sheet clean-up and numbering run only when the reported major version is 5. Numbering
        ' continues from g_dwgLastSheetNumber + 1, and on success the new last number is stored
        ' for the next drawing.
        If cl.getAlriTixMajorVersion(PercorsoPath) = 5 Then
            obj_sheet.eraseEmptySheets()
            obj_sheet.compactSheets()
            obj_sheet.inserMissingPotAttiva(nomef, PercorsoPath)

            If Not obj_sheet.numberingSheets(g_dwgLastSheetNumber + 1) Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = obj_sheet.lastSheetNumber
            End If
        End If
        ' Saving happens before plotting, so the PDF step works on the saved sheet layout.
        Salvafile()

        ' RadioPdf1 and RadioPdf3 also ask the PDF step to check sheets deleted from the data
        ' files.
        If FrmInizio.CheckBoxPDF.Checked Then
            Dim delSht As Boolean
            delSht = False
            If FrmInizio.RadioPdf1.Checked Or FrmInizio.RadioPdf3.Checked Then
                delSht = True
            End If
            Stampa_pdfreale_unifilare_bt_V2(objPdf, obj_sheet, delSht)
        End If
        System.Windows.Forms.Application.DoEvents()
        Exit Sub

ErrHandler:
        Dim S As String
        S = Err.Description
        MsgBox(S)
        Interrompi = 1
    End Sub
    ''' <summary>
    ''' Inserts ATT_PROG at (x0, y0) and fills its attributes from List1. An entry such as
    ''' "12A|CORRENTE" gives value "12A" and tag "CORRENTE". Entries with no "|", or with an empty
    ''' side, are skipped.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROG()



        Dim Attribs As Object
        Dim Test As Boolean
        Dim attrValue As String
        Dim blk_prog As String
        Dim insert_point_String As String
        Dim insert_point_pl_String As String
        Dim differ_installaz_String As String
        Dim num_new As String
        Dim new_point As SeldeVia.Point

        x = x0 : y = y0

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_PROG.dwg")
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub

        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)

        For Indice = 0 To List1.Items.Count - 1
            If InStr(List1.Items(Indice).ToString, "|") Then
                valore(Indice) = Mid(List1.Items(Indice), 1, InStr(List1.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(List1.Items(Indice), InStr(List1.Items(Indice), "|") + 1)

                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)
                If EtichettaAtt <> "" And ValoreAtt <> "" Then
                    ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)

                End If
            End If
        Next



    End Sub

    ''' <summary>
    ''' Places the logo block at (x0 + 11, y0 - 317), which is (11, 1333) for x0 0 and y0 1650. It
    ''' is inserted only when ChkLogo is checked, but the language setting is applied in both cases.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOCart()

        x = x0 + 11 : y = y0 - 330 + 13

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\__LOGO_PERS__.dwg")

        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub

        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked = True Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)

            ' The first call makes 9 rows stepping 330 downward by 5 columns 450 apart. The second
            ' makes 2 rows stepping 330 upward by 3 columns, both from the same original block.
            blockRefObj.ArrayRectangular(9, 5, 1, -330, 450, 2)
            blockRefObj.ArrayRectangular(2, 3, 1, 330, 450, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If

        soltaRa.clUtility.setLanguage(Documento, g_dwgLanguage)

    End Sub

    ''' <summary>
    ''' Inserts three ATT_tav blocks at y0 - 330, y0 - 1980 and y0 - 2970, fills each from list, and
    ''' arrays them. Downward row counts of 5, 3 and 1 give continuous rows from y0 - 330 to y0 -
    ''' 2970 across 5 columns. With y0 at 1650, that covers 1320 down to -1320.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav()


        x = x0

        y = y0 - 330

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav.dwg")
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub


        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)


        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|") Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)
                If EtichettaAtt <> "" And ValoreAtt <> "" Then
                    ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)
                End If
            End If
        Next
        blockRefObj.ArrayRectangular(5, 5, 1, -330, 450, 2)
        ' This array adds two rows stepping upward, at y0 - 330 and y0, in the first three
        ' columns.
        blockRefObj.ArrayRectangular(2, 3, 1, 330, 450, 2)
        x = x0 : y = y0 + (-330 * 6)

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav.dwg")
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub


        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)


        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|") Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)
                If EtichettaAtt <> "" And ValoreAtt <> "" Then
                    ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)
                End If
            End If
        Next
        blockRefObj.ArrayRectangular(3, 5, 1, -330, 450, 2)
        x = x0 : y = y0 + (-330 * 9)

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_tav.dwg")
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub


        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)

        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items(Indice), "|") Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)
                If EtichettaAtt <> "" And ValoreAtt <> "" Then
                    ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)
                End If
            End If
        Next
        blockRefObj.ArrayRectangular(1, 5, 1, -330, 450, 2)

    End Sub

    ''' <summary>
    ''' Each ListTipico entry starts "name:rows:", naming a block file and how many 100-unit slots
    ''' it takes on a sheet. Blocks are packed left to right, at most 4 slots per sheet and 5 sheets
    ''' per row of sheets. Any parse or insert error ends the loop with a warning naming BlkName,
    ''' without setting Interrompi.
    ''' </summary>
    Public Sub INSERISCI_tipici()


        Dim Quante_par As String
        Dim Num1 As String
        Dim STRING1 As String
        Dim RigheBloc As Integer
        Dim STRING2 As String
        Dim Num2 As Integer
        Dim Righe As String
        Dim Riga As Integer
        Dim Riga_par As Integer
        Dim Conta_blocchi As Integer
        Dim Conta_Quad As Integer
        Dim CollSort As Collection

        Conta_blocchi = 0
        Conta_Quad = 1
        Dim cl As New soltaRa.clUtility

        On Error GoTo ErrHandler

        ' An empty list returns before PaginaTipicototali is set, and nothing is inserted.
        If ListTipico.Items.Count <> 0 Then
            PaginaTipicototali = 1
        Else
            Exit Sub
        End If


        Riga_par = 0
        For Indice = 0 To ListTipico.Items.Count - 1

            STRING2 = Mid(ListTipico.Items(Indice), 1, InStr(ListTipico.Items(Indice), ":") - 1) '' nome simbolo
            Quante_par = Mid(ListTipico.Items(Indice), InStr(ListTipico.Items(Indice), ":") + 1) ' quante volte
            RigheBloc = Mid(Quante_par, 1, InStr(Quante_par, ":") - 1) ' righe blocco
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" + STRING2 + ".dwg")
            Bloccoesistente(BlkName)
            If Interrompi = 1 Then Exit Sub

            '' se va a capo
            If Riga_par + RigheBloc > 4 Then
                Riga_par = 0
                Conta_Quad += 1

                PaginaTipicototali = PaginaTipicototali + 1

                If Conta_Quad = 6 Then
                    Conta_Quad = 1
                    Conta_blocchi = Conta_blocchi + 1
                End If
            End If
            x0 = 32 + (((Conta_Quad * 450) - 450) + (100 * Riga_par))
            y0 = -42 - (Conta_blocchi * 330)


            insPt = ObjIntellicad.Library.CreatePoint(x0, y0)
            Riga_par = Riga_par + RigheBloc

            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0.0)
        Next

        Exit Sub

ErrHandler:
        MsgBox(cl.GetResourceString("WarningCheckBlock", BlkName))
    End Sub


    ''' <summary>
    ''' uPDF is True for RadioPdf2 or RadioPdf3. Cross-pointer layers follow g_dwgCrossPointer only
    ''' while plotting and are switched off afterwards. PCAD_SetWindowToPlot is passed as the
    ''' callback for each sheet plot.
    ''' </summary>
    Public Sub Stampa_pdfreale_unifilare_bt_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager, ByVal delSheets As Boolean)
        Dim uPDF As Boolean = False
        If FrmInizio.RadioPdf3.Checked Or FrmInizio.RadioPdf2.Checked Then
            uPDF = True
        End If
        SetCrossPointerLayers(g_dwgCrossPointer)
        If delSheets Then
            objSheetsMan.checkDeletedSheetsForDirectPDF(g_currentDataFileList, nomef)
        End If
        objSheetsMan.plotSheets_Callback(objPdf, uPDF, AddressOf PCAD_SetWindowToPlot)
        SetCrossPointerLayers(False)
    End Sub


    ''' <summary>
    ''' Closes the active drawing without saving changes, then quits the CAD host.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD()

        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()

    End Sub
    ''' <summary>
    ''' Same steps as Disabilita_IntelliCAD: closes the active drawing without saving, then quits
    ''' the host.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD1()

        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()

    End Sub

End Class
End Namespace

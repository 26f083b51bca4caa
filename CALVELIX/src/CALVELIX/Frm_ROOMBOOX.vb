' Converts a sectioned text export into a drawing through the CAD session held in ObjIntellicad.
' Premoelabora is the entry point: it checks and reads the input file, and routes each line to
' PRJD1, PLNT1 or ECOL1 by section, which store "value|TAG" rows in the list boxes list, List1 and
' List2. ELABORA_Dati_Roombox then opens a template and places blocks on a grid of cells, using
' List2, and copies the stored values into block attributes through ImpostaAttributi1/2. It stamps
' project and title blocks from List1 and list, purges the drawing and saves it. The shared
' Interrompi flag is reset by each block-file check and tested after every step, so any failure
' stops the chain. Option Compare Text makes every = comparison and InStr search here
' case-insensitive, so "Roombox.dwg" matches a stored "ROOMBOX.DWG".
Option Compare Text
Imports SeldeVia
Imports SeldeVia.HatchEnum

Namespace CALVELIX
Public Class Frm_ROOMBOOX
    ''' <summary>
    ''' Instance used by the error handlers to fetch localized message text.
    ''' </summary>
    Dim objUtil As New soltaRa.clUtility
    ''' <summary>
    ''' Field initializers run in declaration order, so Righelista and Colonnelista already hold
    ''' 1000 and 50 when Listacollegamenti1 is sized.
    ''' </summary>
    Dim Righelista As Integer = 1000
    Dim Colonnelista As Integer = 50
    ''' <summary>
    ''' VB upper bounds are inclusive, so this is a 1001 x 51 grid; Premoelabora blanks every cell
    ''' before each run.
    ''' </summary>
    Dim Listacollegamenti1(Righelista, Colonnelista) As String
    ''' <summary>
    ''' Reset to zero at the start of Premoelabora.
    ''' </summary>
    Dim numeroriga As Integer = 0

    ''' <summary>
    ''' Grid cursor for Elabora_lista_Roombox: Numero_calonne runs 0 to 4 and wraps to 0 while
    ''' Numero_righe advances; Numero_Pagine counts the cells consumed. All three are reset at the
    ''' start of each list pass.
    ''' </summary>
    Dim Numero_righe As Integer = 0
    Dim Numero_calonne As Integer = 0
    Dim Numero_Pagine As Integer = 0
    ''' <summary>
    ''' Handles the first section of the export. Each test is independent, so one line can add more
    ''' than one row. The value is everything after the first "=" in the line, paired with a fixed
    ''' tag: "CLIENTE=ABC" becomes "ABC|CLIENTE1". Rows in list feed the att_tav title block, and
    ''' rows in List1 feed the ATT_PROG project block.
    ''' </summary>
    Public Sub PRJD1(ByRef LineaInput As String)
        'LO struttura progetto..
On Error GoTo erroreelenco
        ' Mid starts one past the first "=", so a value that contains "=" is kept whole.
        If InStr(LineaInput, "NOME_PROGETTO=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "IMPIANTO")
        If InStr(LineaInput, "DATA_CREAZIONE=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "DATA")
        If InStr(LineaInput, "CLIENTE=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "CLIENTE1")
        If InStr(LineaInput, "CLIENTE2=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "CLIENTE2")
        ' A REVISIONE line adds both REVISIONE and REV.
        If InStr(LineaInput, "ARCHIVIO=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ARCHIVIO")
        If InStr(LineaInput, "DISEGNATORE=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "DISEGNATORE")
        If InStr(LineaInput, "REVISIONE=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "REVISIONE")
        If InStr(LineaInput, "INTESTAZIONE1=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "INTESTAZIONE1")
        If InStr(LineaInput, "INTESTAZIONE2=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "INTESTAZIONE2")
        If InStr(LineaInput, "INTESTAZIONE3=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "INTESTAZIONE3")
        If InStr(LineaInput, "INTESTAZIONE4=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "INTESTAZIONE4")
        If InStr(LineaInput, "REVISIONE=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "REV")
        '****************************************************************
        If InStr(LineaInput, "PROGETTO=") <> 0 And InStr(LineaInput, "NOME_PROGETTO=") = 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "PROGETTO")
        If InStr(LineaInput, "COMMITTENTE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMITTENTE1")
        If InStr(LineaInput, "COMMITTENTE2=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMITTENTE2")
        If InStr(LineaInput, "COMMITTENTE3=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMITTENTE3")
        If InStr(LineaInput, "COMMESSA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMESSA1")
        If InStr(LineaInput, "COMMESSA2=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMESSA2")
        If InStr(LineaInput, "COMMESSA3=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "COMMESSA3")
        ' The project name goes to both lists under the IMPIANTO tag, so it fills the title block
        ' and the project block.
        If InStr(LineaInput, "NOME_PROGETTO=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "IMPIANTO")
        If InStr(LineaInput, "NOME_PROGETTO2=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "IMPIANTO2")
        If InStr(LineaInput, "IMPIANTO_MONTE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_IMP_MONTE1")
        If InStr(LineaInput, "IMPIANTO_MONTE2=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_IMP_MONTE2")
        If InStr(LineaInput, "TAVOLA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "TAVOLA")
        If InStr(LineaInput, "TENSIONE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_TENS")
        If InStr(LineaInput, "TERRA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_S-NEUTRO")
        If InStr(LineaInput, "FREQUENZA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_FRE")

        Exit Sub

' Any runtime error shows the offending line and returns, so the keys not yet tested for that line
' are skipped.
erroreelenco:
        MsgBox(objUtil.GetResourceString("ImportError", LineaInput))
        Exit Sub
    End Sub
    ''' <summary>
    ''' Handles the second section, using the same "value|TAG" scheme. Most rows go to List1 for the
    ''' project block, and MARCATURA goes to list for the title block.
    ''' </summary>
    Public Sub PLNT1(ByRef LineaInput As String)
On Error GoTo errPLNT1
        ' Both QUADRO_MONTE and ARRIVO-LINEA map to Q_IMP_MONTE1. INSERISCI_BLOCCOPROG_roombox
        ' applies List1 rows in order, so whichever line comes later in the file sets the
        ' attribute.
        If InStr(LineaInput, "QUADRO_MONTE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_IMP_MONTE1")
        If InStr(LineaInput, "MARCATURA=") <> 0 Then Me.list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "RIF_QUADRO")
        If InStr(LineaInput, "NOME_QUADRO=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "QUADRO1")
        ' This test has no trailing "=", so any line containing ICTO matches. If such a line has
        ' no "=", InStr returns 0, Mid starts at position 1, and the whole line becomes the value.
        If InStr(LineaInput, "ICTO") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_ICC")
        If InStr(LineaInput, "ARRIVO-LINEA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_IMP_MONTE1")
        If InStr(LineaInput, "IN_SBARRE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "SB_IN")
        If InStr(LineaInput, "ICC_SBARRE=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "SB_ICC")
        If InStr(LineaInput, "CARPENTERIA=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_CARPENTERIA")
        If InStr(LineaInput, "CLASSE_ISOLAMENTO=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_ISOL")
        ' A substring test, so "IP=" also matches at the end of any longer key that ends in IP=.
        If InStr(LineaInput, "IP=") <> 0 Then Me.List1.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "Q_IP")

        Exit Sub
errPLNT1:
        MsgBox(objUtil.GetResourceString("ImportError", LineaInput))

        Exit Sub
    End Sub
    ''' <summary>
    ''' Writes one value into the first attribute of a late-bound block reference whose tag equals
    ''' Etichetta. The comparison is case-insensitive under Option Compare Text. An empty Etichetta
    ''' never matches. The drawing is regenerated once per call, whether or not a tag matched.
    ''' </summary>
    Public Sub ImpostaAttributi2(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object)
        Dim SottoSostituisci As Short
        Dim AttDef As Attributes
        Dim newPos As New SeldeVia.Point
        newPos.x = 0
        newPos.y = 0
        newPos.z = 0

        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                ' The loop runs from 1 to Count, so this code treats GetAttributes as a 1-based
                ' collection.
                For SottoSostituisci = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(SottoSostituisci).TagString = Etichetta And Etichetta <> "" Then
                        Blocco.GetAttributes(SottoSostituisci).TextString = valore
                        Blocco.GetAttributes(SottoSostituisci).Update()
                        ' The source and destination points are the same origin, so the move has
                        ' zero displacement and leaves the attribute where it is.
                        Blocco.GetAttributes(SottoSostituisci).Move(newPos, newPos)
                        Exit For
                    End If
                Next SottoSostituisci
            End If
            ' Runs on every call, including calls that changed nothing, so the total regeneration
            ' cost grows with the number of rows applied.
            ObjIntellicad.ActiveDocument.Regen()
            AttDef = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Does the same job as ImpostaAttributi2, but takes whole arrays and uses only the element at
    ''' Quanti_att. INSERISCI_BLOCCOtav_roombox passes its loop index here, so row N of list drives
    ''' attribute lookup N.
    ''' </summary>
    Public Sub ImpostaAttributi1(ByRef valore() As String, ByRef Etichetta() As String, ByRef Blocco As Object, ByRef Quanti_att As Short)
        Dim SottoSostituisci As Short
        Dim AttDef As Attributes
        Dim newPos As New SeldeVia.Point
        newPos.x = 0
        newPos.y = 0
        newPos.z = 0

        If Blocco.HasAttributes Then
            If Blocco.GetAttributes.Count > 0 Then
                For SottoSostituisci = 1 To Blocco.GetAttributes.Count
                    ' Compares against the element at the given index, so that index must lie
                    ' within both arrays.
                    If Blocco.GetAttributes(SottoSostituisci).TagString = Etichetta(Quanti_att) And Etichetta(Quanti_att) <> "" Then
                        Blocco.GetAttributes(SottoSostituisci).TextString = valore(Quanti_att)
                        Blocco.GetAttributes(SottoSostituisci).Update()
                        Blocco.GetAttributes(SottoSostituisci).Move(newPos, newPos)
                        Exit For
                    End If
                Next SottoSostituisci
            End If
            ObjIntellicad.ActiveDocument.Regen()
            AttDef = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Runs the drawing phase. It checks and opens the Schema_ORB template, then builds the
    ''' component grid. It then places the project block and the title and logo blocks, sets ATTDIA,
    ''' and saves. Every sub-step can set Interrompi, and the method returns at the first check that
    ''' finds it set to 1. The objPdf argument is not read here.
    ''' </summary>
    Public Sub ELABORA_Dati_Roombox(ByRef objPdf As soltaRa.clPdf)

        x = 0
        y = 0
        ' The converted path serves twice: it is checked on disk, and Elabora_lista_Roombox
        ' inserts it as a block at the origin.
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Schema_ORB.dwg")

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        ' Sets Interrompi to 0 when the file exists and to 1 when it does not, so the test on the
        ' next line reflects only this check.
        Bloccoesistente_Roombox(BlkName)

        If Interrompi = 1 Then Exit Sub

        ' Later steps insert into ObjIntellicad.ActiveDocument, which is the document they work on
        ' after this call.
        ObjIntellicad.Documents.Open(BlkName)

        '70 Inserisce i blocchi del progetto nuovo
        y0 = 0
        Inizio = "0"

        Elabora_lista_Roombox()
        If Interrompi = 1 Then Exit Sub
        COLx = 0


        x0 = 0
        y0 = 0
        Dim i1 As Integer = 0

        ' With RIG = 5 and COLx = 0, x0 = 450 * 0 = 0 and y0 = 330 * 5 = 1650. This is the anchor
        ' for the project block and, through offsets, for the title and logo blocks.
        RIG = 5
        COLx = 0
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)

        ' Places ATT_PROG at (0, 1650) and fills it from List1.
        INSERISCI_BLOCCOPROG_roombox()
        If Interrompi = 1 Then Exit Sub

        ' Places the title block 338.55 units below y0, at y = 1311.45, and repeats it across the
        ' page grid.
        INSERISCI_BLOCCOtav_roombox()
        If Interrompi = 1 Then Exit Sub


        If Interrompi = 1 Then Exit Sub

        ObjIntellicad.ActiveDocument.PurgeAll()
        ' Set only after all insertions and attribute updates are finished.
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)

        Salvafile1()
    End Sub
    ''' <summary>
    ''' Inserts ATT_PROG at (x0, y0) and applies every List1 row to it. Each row is split at its
    ''' first "|" into a value and a tag. The parts are stored at the same index of the shared
    ''' valore and Etichetta arrays, then written with ImpostaAttributi2.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROG_roombox()
        ''''' BLOCCO PROGETTO
        x = x0
        y = y0
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        ' The file is checked before insertion, and a missing file stops the method with
        ' Interrompi = 1.
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\ATT_PROG.dwg")
        Bloccoesistente_Roombox(BlkName)
        If Interrompi = 1 Then Exit Sub


        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        For Indice = 0 To List1.Items.Count - 1
            If InStr(List1.Items.Item(Indice).ToString(), "|") <> 0 Then
                ' Splits at the first "|": "ABC|CLIENTE1" gives the value "ABC" and the tag
                ' "CLIENTE1". A value must not contain "|", or it would be cut short.
                valore(Indice) = Mid(List1.Items.Item(Indice), 1, InStr(List1.Items.Item(Indice), "|") - 1)
                Etichetta(Indice) = Mid(List1.Items.Item(Indice), InStr(List1.Items.Item(Indice), "|") + 1)
                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)
                ' Rows with an empty value are skipped, so an empty key in the file leaves the
                ' block's existing attribute text in place.
                If EtichettaAtt <> "" And ValoreAtt <> "" Then
                    Call ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks List2 in order. A "BLOCCO|file" row inserts that block file, and every other
    ''' "value|TAG" row writes an attribute into the block inserted last. Attribute rows therefore
    ''' must follow their BLOCCO row, as ECOL1 produces them. Cells are filled left to right, five
    ''' per row. A CAVO2_ORB block closes the current cell. A Roombox entry first adds intx_orb and
    ''' cavo1_orb when none was seen since the last reset.
    ''' </summary>
    Public Sub Elabora_lista_Roombox()
        Dim objUtil As New soltaRa.clUtility
        On Error GoTo Err
        Progressivo = 0

        Dim cavo1x As Integer = 0
        Dim cavo2x As Integer = 0
        Dim Int_X As Integer = 0
        Dim cavo0X As Integer = 0
        Dim nomefile As String = ""
        Dim contaprogressbar1 As Integer = 0
        Dim ProgressbarStep As Short

        ' First pass: counts the BLOCCO rows, because the progress bar advances once per inserted
        ' component.
        For Indice = 0 To List2.Items.Count - 1
            If InStr(List2.Items.Item(Indice).ToString(), "BLOCCO") <> 0 Then
                contaprogressbar1 += 1
            End If
        Next


        Numero_righe = 0
        Numero_calonne = 0
        Numero_Pagine = 0

        ProgressBar2.Visible = True
        ' Assigning to a Short rounds the quotient. With 4 blocks the step is 625 / 4 = 156.25,
        ' which becomes 156, so the width is 624. With 3 blocks the step is 208 and the width is
        ' also 624.
        ProgressbarStep = Math.Abs(625 / contaprogressbar1)
        ProgressBar2.Width = Math.Abs(contaprogressbar1 * ProgressbarStep)

        ProgressBar2.Maximum = contaprogressbar1
        ProgressBar2.Value = 0
        Documento = ObjIntellicad.ActiveDocument
        ' BlkName and insPt still hold the template path and the origin from the caller, so the
        ' template is inserted here first. Any attribute rows that come before the first BLOCCO
        ' row apply to it.
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        For Indice = 0 To List2.Items.Count - 1

            If InStr(List2.Items.Item(Indice).ToString(), "BLOCCO") <> 0 Then
                If InStr(List2.Items.Item(Indice).ToString(), "|") <> 0 Then
                    ' The file name is the text after "|", as in "BLOCCO|ROOMBOX.DWG".
                    nomefile = Mid(List2.Items.Item(Indice), InStr(List2.Items.Item(Indice), "|") + 1)
                    ' A case-insensitive match, so the upper-case names stored by ECOL1 match
                    ' here. Int_X records that at least one Roombox was seen, for the fallback
                    ' after the loop.
                    If nomefile = "Roombox.dwg" Then
                        cavo2x = 0
                        Int_X = 1

                        ' cavo1x is set by an Int_orb row and cavo0X by a cavo1_orb row. A flag
                        ' still at 0 means that companion block was missing since the last reset,
                        ' so a default is inserted at the current insPt. That point is the point
                        ' of the previously placed block, or the origin before any block has been
                        ' placed.
                        If cavo1x = 0 Then
                            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\intx_orb.dwg")
                            Bloccoesistente_Roombox(BlkName)
                            If Interrompi = 1 Then Exit Sub
                            Documento = ObjIntellicad.ActiveDocument
                            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
                        End If
                        If cavo0X = 0 Then
                            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\cavo1_orb.dwg")
                            Bloccoesistente_Roombox(BlkName)
                            If Interrompi = 1 Then Exit Sub
                            Documento = ObjIntellicad.ActiveDocument
                            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
                        End If

                        ' Clears both flags so each Roombox group is checked on its own.
                        cavo1x = 0
                        cavo0X = 0
                    Else
                        If nomefile = "cavo2_orb.dwg" Then
                            cavo2x = 1

                        End If
                    End If
                    If nomefile = "cavo1_orb.dwg" Then
                        ' spegne messo il cavo0 inseriamo cavo2

                        cavo0X = 1
                        If cavo2x = 1 Then
                            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\cavo2_orb.dwg")
                            Bloccoesistente_Roombox(BlkName)
                            If Interrompi = 1 Then Exit Sub
                            Documento = ObjIntellicad.ActiveDocument
                            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
                            Numero_Pagine = Numero_Pagine + 1
                            Numero_calonne = Numero_calonne + 1
                            If Numero_calonne = 5 Then
                                Numero_calonne = 0
                                Numero_righe = Numero_righe + 1
                            End If
                            cavo2x = 0
                        End If
                    End If
                    If nomefile = "Int_orb.dwg" Then
                        cavo1x = 1
                        If cavo2x = 1 Then
                            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\cavo2_orb.dwg")
                            Bloccoesistente_Roombox(BlkName)
                            If Interrompi = 1 Then Exit Sub
                            Documento = ObjIntellicad.ActiveDocument
                            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

                            Numero_Pagine = Numero_Pagine + 1
                            Numero_calonne = Numero_calonne + 1
                            If Numero_calonne = 5 Then
                                Numero_calonne = 0
                                Numero_righe = Numero_righe + 1
                            End If

                            cavo2x = 0
                        End If

                    End If


                    ' Every BLOCCO row inserts its own file from the Blocchi folder, after any
                    ' companion blocks added above. That leaves blockRefObj pointing at this block
                    ' for the attribute rows that follow.
                    BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & nomefile)
                    Bloccoesistente_Roombox(BlkName)
                    If Interrompi = 1 Then Exit Sub
                    Documento = ObjIntellicad.ActiveDocument
                    ' Cell origin: x = 16 + column * 450 and y = 1360 - row * 330. After 7 closed
                    ' cells, the column is 2 and the row is 1, so the next block goes to (916,
                    ' 1030).
                    x = 16 + Numero_calonne * 450
                    y = 1360 - Numero_righe * 330
                    insPt = ObjIntellicad.Library.CreatePoint(x, y)
                    blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
                    ' Called directly to advance the bar by one step. Its DoEvents call also lets
                    ' a pending cancel click take effect.
                    Call ProgressBar2_Click(ProgressBar2, New System.EventArgs())

                    ' Closing a cell moves the cursor one column right, wrapping after the fifth
                    ' column to a new row. It also clears all three companion flags.
                    If nomefile = "CAVO2_ORB.dwg" Then
                        Numero_Pagine = Numero_Pagine + 1
                        Numero_calonne = Numero_calonne + 1
                        If Numero_calonne = 5 Then
                            Numero_calonne = 0
                            Numero_righe = Numero_righe + 1
                        End If
                        cavo1x = 0
                        cavo0X = 0
                        cavo2x = 0
                    End If

                End If
            Else


                ' Non-block rows go to the block inserted last. Empty tags and empty values are
                ' ignored.
                If InStr(List2.Items.Item(Indice).ToString(), "|") <> 0 Then
                    ValoreAtt = Mid(List2.Items.Item(Indice), 1, InStr(List2.Items.Item(Indice), "|") - 1)
                    EtichettaAtt = Mid(List2.Items.Item(Indice), InStr(List2.Items.Item(Indice), "|") + 1)
                    If EtichettaAtt <> "" And ValoreAtt <> "" Then
                        Call ImpostaAttributi2(ValoreAtt, EtichettaAtt, blockRefObj)
                    End If
                End If
            End If
        Next
        ' If the list had no Roombox at all, one extra cavo2_orb is placed at the last insertion
        ' point and counted as a cell.
        If Int_X = 0 Then
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\cavo2_orb.dwg")
            Bloccoesistente_Roombox(BlkName)
            If Interrompi = 1 Then Exit Sub
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            Numero_Pagine = Numero_Pagine + 1
        End If
        ' The same companion defaults as inside the loop, applied after the last entry, at the
        ' final insPt.
        If cavo1x = 0 Then
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\intx_orb.dwg")
            Bloccoesistente_Roombox(BlkName)
            If Interrompi = 1 Then Exit Sub
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        End If
        If cavo0X = 0 Then
            BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\cavo1_orb.dwg")
            Bloccoesistente_Roombox(BlkName)
            If Interrompi = 1 Then Exit Sub
            Documento = ObjIntellicad.ActiveDocument
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        End If


        Exit Sub
' Any runtime error in the pass lands here. It reports the error, sets Interrompi so the caller
' stops, marks that errors occurred, and logs the file name held in nomef.
Err:
        MsgBox(objUtil.GetResourceString("ErrorRB"))
        Interrompi = 1
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)

        Exit Sub
    End Sub
    ''' <summary>
    ''' Closes the active drawing without saving and ends the CAD application.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD2()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub
    ''' <summary>
    ''' Saves the active drawing to NomefileSALVA in the format held in VERSIONE.
    ''' </summary>
    Public Sub Salvafile1()
        On Error GoTo ERR_NOMEFILE
        ' An empty file name, or any error from PurgeAll or SaveAs, ends here, is logged and marks
        ' the CAD session as inactive.
        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.PurgeAll()
            ' Premoelabora tests INTELLICAD_ATTIVO after this call; it is False only when this
            ' branch fails.
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
        Else
ERR_NOMEFILE:
            INTELLICAD_ATTIVO = False
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        End If
    End Sub
    ''' <summary>
    ''' Places the att_tav title block at (x0, y0 - 338.55) and fills it from the rows of list. It
    ''' then repeats the block over the page grid and, if requested, does the same with the logo
    ''' block. Errors are reported and logged, and they set Interrompi.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_roombox()
On Error GoTo errINSERISCI_BLOCCOprog
        'BLOCCO PROGETTO
        x = x0
        y = y0 - 330 - 8.55
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        ' Inserted by a bare block name, with no file-path conversion and no check through
        ' Bloccoesistente_Roombox.
        BlkName = "att_tav"


        Documento = ObjIntellicad.ActiveDocument
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        For Indice = 0 To list.Items.Count - 1
            If InStr(list.Items.Item(Indice).ToString(), "|") <> 0 Then
                valore(Indice) = Mid(list.Items.Item(Indice), 1, InStr(list.Items.Item(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items.Item(Indice), InStr(list.Items.Item(Indice), "|") + 1)

            End If
            ' Called for every index, so each row of list is matched against attributes by its own
            ' position in the valore and Etichetta arrays.
            Call ImpostaAttributi1(valore, Etichetta, blockRefObj, Indice)
        Next

        ' Read in the usual order of rows, columns, levels and their spacings, this repeats the
        ' title block over 3 rows and 5 columns. The rows are spaced -330 apart and the columns
        ' 450 apart, matching the cell grid of Elabora_lista_Roombox.
        blockRefObj.ArrayRectangular(3, 5, 1, -330, 450, 2)
        ' The rows here are 338.55 apart, so the copies land at y = 1311.45 + 338.55 = 1650, the
        ' y0 line, in 2 columns.
        blockRefObj.ArrayRectangular(2, 2, 1, 338.55, 450, 2)

        ' Logo anchor: (x0 + 11, 1650 - 330 + 4.45) = (11, 1324.45). It is repeated with the same
        ' two arrays as the title block.
        x = x0 + 11
        y = y0 - 330 + 4.45
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\__LOGO_PERS__.dwg")
        Bloccoesistente_Roombox(BlkName)
        If Interrompi = 1 Then Exit Sub
        Documento = ObjIntellicad.ActiveDocument
        ' The logo file is checked before this test, so a missing logo file stops processing even
        ' when the logo option is off.
        If FrmInizio.ChkLogo.Checked = True Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.ArrayRectangular(3, 5, 1, -330, 450, 2)
            blockRefObj.ArrayRectangular(2, 2, 1, 338.55, 450, 2)
            SpegniLayer("CARTIGLIO_LOGO", False)
        End If
        soltaRa.clUtility.setLanguage(Documento, g_dwgLanguage)
        Exit Sub

errINSERISCI_BLOCCOprog:
        MsgBox(objUtil.GetResourceString("ErrorRB"))
        Interrompi = 1
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Checks that BlkName names an existing file. Interrompi is reset to 0 first, so each call
    ''' replaces the result of the previous one, and callers must test the flag right after calling.
    ''' A missing file is reported, logged, and leaves Interrompi at 1.
    ''' </summary>
    Public Sub Bloccoesistente_Roombox(ByRef BlkName As String)
        Dim objUtil As New soltaRa.clUtility


        Dim bloccoesisteX As String = Dir(BlkName, FileAttribute.Normal)

        ' Dir returns an empty string when no file matches, which is the only failure path here.
        Interrompi = 0
        If bloccoesisteX = "" Then
            MsgBox(objUtil.GetResourceString("MissingBlockExit", BlkName))
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
            Exit Sub
        End If


    End Sub
    ''' <summary>
    ''' Shows the form at once and sets the localized caption, the button text, and a label that
    ''' includes the CAD library version. Premoelabora later looks for that version text in the
    ''' label.
    ''' </summary>
    Private Sub FRM_MEDIA_SBLOC_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim objUtil As New soltaRa.clUtility

        Me.Show()

        Me.Text = objUtil.GetResourceString("MakeRB")
        Label1.Text = objUtil.GetResourceString("SearchFile") & " " & objUtil.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
        Annulla1.Text = objUtil.GetResourceString("CancelButton")

    End Sub
    ''' <summary>
    ''' Advances the bar by one and hides it once it reaches Maximum. Besides real clicks,
    ''' Elabora_lista_Roombox calls it once per inserted component.
    ''' </summary>
    Private Sub ProgressBar2_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ProgressBar2.Click
        ProgressBar2.Value = ProgressBar2.Value + 1
        ' Processing pending window messages here lets a click on Annulla1 run PremoAnnulla, which
        ' sets ANNULL, during the long insertion loop.
        System.Windows.Forms.Application.DoEvents()

        If ProgressBar2.Value = ProgressBar2.Maximum Then

            ProgressBar2.Visible = False
        End If

        ' After a cancel, the CAD session is closed and End terminates the whole process
        ' immediately.
        If ANNULL = True Then
            Call Disabilita_IntelliCAD2()
            End
        End If

    End Sub
    ''' <summary>
    ''' Full run for one input file. It resets the lists, coordinates and link grid, and requires
    ''' both nomef and NomefileSALVA. It rejects an export that lacks the ".END PRJD" marker, then
    ''' routes each line to a section parser. It deletes the input file and runs the drawing phase
    ''' unless Non_elaborare is set. Finally it closes or shuts down the CAD session, depending on
    ''' Fine_elaborazione.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As soltaRa.clPdf)
        Dim objUtil As New soltaRa.clUtility
        Dim objUtil_i As New soltaRa.clUtility
        Me.list.Items.Clear()
        Me.List1.Items.Clear()
        Me.List2.Items.Clear()
        x = 0
        y = 0
        x0 = 0
        X1 = 0
        y0 = 0
        y1 = 0
        numeroriga = 0
        ' Clears all 1001 x 51 cells, so no link from a previous run survives.
        For PlinePunto As Integer = 0 To Righelista
            For j As Integer = 0 To Colonnelista
                Listacollegamenti1(PlinePunto, j) = ""
            Next
        Next
        If InStr(Me.Label1.Text, ObjIntellicad.Version) = 0 Then Me.Label1.Text &= " Stai usando le librerie " & ObjIntellicad.Version

        Call Codici_intellicad()
        ' An empty input name shuts down the CAD session and returns before any list is filled.
        If nomef = "" Then
            Disabilita_IntelliCAD2()
            Exit Sub
        End If
        ' The saved file's name, the text after the last backslash, becomes the FILE attribute for
        ' the title block.
        If NomefileSALVA <> "" Then
            Me.list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|" & "FILE")
        Else
            MsgBox(objUtil.GetResourceString("MissingFileName"))
            Exit Sub
        End If
        'crea lista solo primo andare
        Dim result As String
        ' The whole text is read once only to look for the end-of-project marker. The line-by-line
        ' parse below opens the file again.
        result = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)
        Me.Txt1.Text = result
        FileClose(1)
        Dim i As Short
        Dim InputString As String
        i = 0
        New_blocco = 0
        Dim i2 As Short
        i2 = 0
        ' A missing ".END PRJD" is treated as an incomplete export. The CAD session is shut down
        ' and nothing is parsed.
        If InStr(Me.Txt1.Text, ".END PRJD") <> 0 Then i2 = 1
        If i2 = 0 Then
            MsgBox(objUtil.GetResourceString("IncompleteExport"))
            Disabilita_IntelliCAD2()
            Me.Txt1.Text = ""
            Exit Sub
        End If
        ' Create an instance of StreamReader to read from a file.
        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)
        While xxfile.EndOfStream = False
            InputString = xxfile.ReadLine()
            If InputString Is Nothing Then Exit While
            ' InStr = 1 means the line starts with the marker. Every such line, ".END" lines
            ' included, moves i to the next section. For example, ".PRJD" makes i = 1, and a later
            ' ".END PRJD" makes i = 2.
            If InStr(InputString, ".EN") = 1 Or InStr(InputString, ".EC") = 1 Or InStr(InputString, ".PR") = 1 _
            Or InStr(InputString, ".PL") = 1 Then
                i = i + 1
            End If
            ' The marker line itself is also passed to the parser of the section it opens.
            If i = 1 Then
                Call PRJD1(InputString)
            End If
            If i = 2 Then
                Call PLNT1(InputString)
            End If
            If i > 2 Then
                Call ECOL1(InputString)
            End If
        End While
        xxfile.Close()


        Dim Yyfile As Boolean
        Yyfile = My.Computer.FileSystem.FileExists(nomef)
        ' The input file is deleted once parsing is done, so a rerun needs a fresh export.
        If Yyfile = True Then Kill(nomef)
        Text = objUtil.GetResourceString("FileGenerationIn", nomef1)
        If Non_elaborare = 0 Then Call ELABORA_Dati_Roombox(objPdf)
        ' After a failed drawing phase, the partial drawing is still saved. If that save fails
        ' too, the method only hides the form.
        If Interrompi = 1 Then
            Call Salvafile1()
            Interrompi = 0
            If INTELLICAD_ATTIVO = False Then GoTo Finished
        End If
        ' Fine_elaborazione = 1 ends the session: it runs the optional follow-up processes, quits
        ' CAD, and deletes the ".vbi" file next to the input. Otherwise only the drawing is
        ' closed, and the session stays open for the next file.
        If Fine_elaborazione = 1 Then
            ObjIntellicad.ActiveDocument.Close(False)
            If FrmInizio.CheckEleCAE.Checked = True Then
                Dim spName As String
                For Each spName In execute_par
                    Proces(spName)
                Next
            End If
            Disabilita_IntelliCAD2()
            INTELLICAD_ATTIVO = False
            ' Removes the last four characters (the dot and extension) before adding ".vbi", so
            ' "job.txt" becomes "job.vbi".
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", FileAttribute.Normal) <> "" Then Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            Dim Cfdeltempo As String
            Cfdeltempo = Dir(Percorsofile & "\*.ELB", FileAttribute.Normal)
        Else
            ObjIntellicad.ActiveDocument.Close(False)
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", FileAttribute.Normal) <> "" Then Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
        End If
        If Fine_elaborazione = 1 Then Call PremoAnnulla()
        Me.Hide()
        Elaborazione_FALLITA = 0
        Exit Sub
Finished:
        Me.Hide()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Handles the component sections. An ".ECOM" code line pushes a "BLOCCO|file" row, and the key
    ''' lines that follow push "value|TAG" rows. Elabora_lista_Roombox writes those into the block
    ''' inserted last, so the file order of components and their keys must be kept.
    ''' </summary>
    Public Sub ECOL1(ByRef LineaInput As String)
        'affronta gli ECOML entita' relative ai componenti
On Error GoTo ERRECOL1
        ' Matched by prefix only, so any code beginning with these letters selects the block.
        If InStr(LineaInput, ".ECOM LKL4P-T") <> 0 Then Me.List2.Items.Add("BLOCCO" & "|" & "CANALIS_ORB.DWG")

        If InStr(LineaInput, ".ECOM ROO") <> 0 Then Me.List2.Items.Add("BLOCCO" & "|" & "ROOMBOX.DWG")

        If InStr(LineaInput, ".ECOM LCCUS") <> 0 Then Me.List2.Items.Add("BLOCCO" & "|" & "CAVO2_ORB.DWG")
        If InStr(LineaInput, ".ECOM L2F") <> 0 Then Me.List2.Items.Add("BLOCCO" & "|" & "CAVO1_ORB.DWG")
        If InStr(LineaInput, ".ECOM IM") <> 0 Then Me.List2.Items.Add("BLOCCO" & "|" & "INT_ORB.DWG")

        ' Requires a row already in List2, so a TIPO line before any component is dropped. A line
        ' with "_" anywhere, in the key or the value, is also skipped.
        If InStr(LineaInput, "TIPO=") <> 0 And List2.Items.Count > 0 And InStr(LineaInput, "_") = 0 Then
            Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "TIPO")
        End If
        If InStr(LineaInput, "MODELLO=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "CAN_MODELLO")

        If InStr(LineaInput, "INT_NOME=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "APP_TIPO")
        If InStr(LineaInput, "INT_SIGLA=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "APP_N")
        If InStr(LineaInput, "FASE=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "FASE")
        If InStr(LineaInput, "PROTOCOLLO=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "PROTOCOLLO")
        If InStr(LineaInput, "PULSANTI=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "PULSANTI")
        If InStr(LineaInput, "ZONAATIPO_USCITA1=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAATIPO_USCITA1")
        If InStr(LineaInput, "ZONAATIPO_USCITA2=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAATIPO_USCITA2")
        If InStr(LineaInput, "ZONAATIPO_USCITA3=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAATIPO_USCITA3")
        If InStr(LineaInput, "ZONAAUSCITA1POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA1POT")
        If InStr(LineaInput, "ZONAAUSCITA1LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA1LUN")
        If InStr(LineaInput, "ZONAAUSCITA1DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA1DESC")
        If InStr(LineaInput, "ZONAAUSCITA2POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA2POT")
        If InStr(LineaInput, "ZONAAUSCITA2LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA2LUN")
        If InStr(LineaInput, "ZONAAUSCITA2DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA2DESC")
        If InStr(LineaInput, "ZONAAUSCITA3POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA3POT")
        If InStr(LineaInput, "ZONAAUSCITA3LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA3LUN")
        If InStr(LineaInput, "ZONAAUSCITA3DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONAAUSCITA3DESC")

        ' Sensor flags store "X" only when the trimmed value is exactly "1". Any other value adds
        ' no row, so the attribute keeps its default. Zones B, C and D follow the same rule.
        If InStr(LineaInput, "ZONAASENSORE=") <> 0 Then If Trim(Mid(LineaInput, InStr(LineaInput, "=") + 1)) = "1" Then Me.List2.Items.Add("X" & "|" & "ZONAASENSORE")

        If InStr(LineaInput, "ZONABTIPO_USCITA1=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABTIPO_USCITA1")
        If InStr(LineaInput, "ZONABTIPO_USCITA2=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABTIPO_USCITA2")
        If InStr(LineaInput, "ZONABTIPO_USCITA3=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABTIPO_USCITA3")
        If InStr(LineaInput, "ZONABUSCITA1POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA1POT")
        If InStr(LineaInput, "ZONABUSCITA1LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA1LUN")
        If InStr(LineaInput, "ZONABUSCITA1DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA1DESC")
        If InStr(LineaInput, "ZONABUSCITA2POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA2POT")
        If InStr(LineaInput, "ZONABUSCITA2LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA2LUN")
        If InStr(LineaInput, "ZONABUSCITA2DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA2DESC")
        If InStr(LineaInput, "ZONABUSCITA3POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA3POT")
        If InStr(LineaInput, "ZONABUSCITA3LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA3LUN")
        If InStr(LineaInput, "ZONABUSCITA3DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONABUSCITA3DESC")
        If InStr(LineaInput, "ZONABSENSORE=") <> 0 Then If Trim(Mid(LineaInput, InStr(LineaInput, "=") + 1)) = "1" Then Me.List2.Items.Add("X" & "|" & "ZONABSENSORE")

        If InStr(LineaInput, "ZONACTIPO_USCITA1=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACTIPO_USCITA1")
        If InStr(LineaInput, "ZONACTIPO_USCITA2=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACTIPO_USCITA2")
        If InStr(LineaInput, "ZONACTIPO_USCITA3=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACTIPO_USCITA3")
        If InStr(LineaInput, "ZONACUSCITA1POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA1POT")
        If InStr(LineaInput, "ZONACUSCITA1LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA1LUN")
        If InStr(LineaInput, "ZONACUSCITA1DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA1DESC")
        If InStr(LineaInput, "ZONACUSCITA2POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA2POT")
        If InStr(LineaInput, "ZONACUSCITA2LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA2LUN")
        If InStr(LineaInput, "ZONACUSCITA2DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA2DESC")
        If InStr(LineaInput, "ZONACUSCITA3POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA3POT")
        If InStr(LineaInput, "ZONACUSCITA3LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA3LUN")
        If InStr(LineaInput, "ZONACUSCITA3DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONACUSCITA3DESC")
        If InStr(LineaInput, "ZONACSENSORE=") <> 0 Then If Trim(Mid(LineaInput, InStr(LineaInput, "=") + 1)) = "1" Then Me.List2.Items.Add("X" & "|" & "ZONACSENSORE")

        If InStr(LineaInput, "ZONADTIPO_USCITA1=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADTIPO_USCITA1")
        If InStr(LineaInput, "ZONADTIPO_USCITA2=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADTIPO_USCITA2")
        If InStr(LineaInput, "ZONADTIPO_USCITA3=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADTIPO_USCITA3")
        If InStr(LineaInput, "ZONADUSCITA1POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA1POT")
        If InStr(LineaInput, "ZONADUSCITA1LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA1LUN")
        If InStr(LineaInput, "ZONADUSCITA1DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA1DESC")
        If InStr(LineaInput, "ZONADUSCITA2POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA2POT")
        If InStr(LineaInput, "ZONADUSCITA2LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA2LUN")
        If InStr(LineaInput, "ZONADUSCITA2DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA2DESC")
        If InStr(LineaInput, "ZONADUSCITA3POT=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA3POT")
        If InStr(LineaInput, "ZONADUSCITA3LUN=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA3LUN")
        If InStr(LineaInput, "ZONADUSCITA3DESC=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "ZONADUSCITA3DESC")
        If InStr(LineaInput, "ZONADSENSORE=") <> 0 Then If Trim(Mid(LineaInput, InStr(LineaInput, "=") + 1)) = "1" Then Me.List2.Items.Add("X" & "|" & "ZONADSENSORE")

        ' The error handler below reports the offending line and skips the rest of that line's
        ' tests.
        If InStr(LineaInput, "CAV_LUNGH=") <> 0 Then Me.List2.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|" & "CAV_LUNGH")

        Exit Sub
ERRECOL1:
        MsgBox(objUtil.GetResourceString("ImportError", LineaInput))
        Exit Sub
    End Sub
    ''' <summary>
    ''' Handles cancel and end of run. It sets ANNULL, which ProgressBar2_Click checks, shuts down
    ''' CAD if the session is active, and can open the output folder. When Non_elaborare is 0, it
    ''' reports logged errors and exits the application. Otherwise it only clears Non_elaborare.
    ''' </summary>
    Public Sub PremoAnnulla()
        Dim objUtil As New soltaRa.clUtility
        ANNULL = True
        If INTELLICAD_ATTIVO = True Then Call Disabilita_IntelliCAD2()
        If FrmInizio.Chk_opne.CheckState = System.Windows.Forms.CheckState.Checked Then
            Dim MyString As String
            Dim returnValue As Object
            ' The folder path is wrapped in quotes so a path with spaces reaches explorer as one
            ' argument.
            MyString = "explorer.exe """ & Percorso_text1 & """"
            returnValue = Shell(MyString, AppWinStyle.MinimizedFocus)
        End If
        ' Non_elaborare = 1 means no drawing was built, so the form stays open and the flag is
        ' cleared for the next run.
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
    ''' The Cancel button goes through the same path as the end of a finished run.
    ''' </summary>
    Private Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        Call PremoAnnulla()
    End Sub
    Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click
    End Sub

End Class
End Namespace

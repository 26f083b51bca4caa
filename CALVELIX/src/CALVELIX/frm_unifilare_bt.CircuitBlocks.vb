' Builds one column of a single-line switchboard diagram in the open CAD document.
' Inserisci_blocchi tags the rows of ListacolUNIBT and looks each row's name up in FILEDWG.CSV.
' The CSV gives a block file and a slot from 0 to 6, and the row is copied into that slot of
' ListacolfinaleUNIBT. It then moves the column and sheet counters, fills in default blocks and
' inserts every filled slot through Aggiungi_blocco. The helpers communicate through shared state
' (x, y, y1, x0, y0, BlkName, Indice3, Colonna, COLx, rig), so each must be called after its
' caller has set those values. Option Compare Text makes every plain string comparison here
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Math
Imports System.Threading.Thread
Imports SeldeVia
Imports soltaRa

Namespace CALVELIX
Partial Friend Class frm_unifilare_bt
    Inherits System.Windows.Forms.Form

    Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    ''' <summary>
    ''' Flags for levels 1 to 3, set from column 2 of the rows scanned by CalcolaLivelliUsati.
    ''' </summary>
    Dim LivelloUsato() As Boolean
    ''' <summary>
    ''' Last column index copied from a source row into its slot and read back as attributes by
    ''' Aggiungi_blocco.
    ''' </summary>
    Dim Colonnelista0 As Integer
    ''' <summary>
    ''' Rows 0 to 6 are the vertical slots of one diagram column; column 1 holds the block file name
    ''' and later columns hold "label=value" attribute strings.
    ''' </summary>
    Dim ListacolfinaleUNIBT(,) As String
    Dim RighelistaTotali As Integer
    Dim Righelista01 As Integer
    Dim ListacolUNIBT(,) As String
    Dim numerorigaUNIBTCorrente As Integer
    Dim numerocolonnaUNIBTlist01 As Integer
    Dim Colonnelista02 As Integer
    ''' <summary>
    ''' Counts insertions made by Aggiungi_blocco_inizio exactly at point (156,1600); the first inx
    ''' block is added only while this is below 3.
    ''' </summary>
    Dim BLKS_IN_X156_Y1600 As Integer

    Public Sub Inserisci_blocchi()

    Dim objutility As New soltaRa.clUtility

    Nuovo_foglio = 0
    Nuovo_foglio_forzato = 0
    Prog_layer = 1

    Dim Arrfinale() As String
    Dim zz As String
    Dim idc As Short
    Dim xnome As String
    Dim xscala As String
    Dim filenamedoloop As String

        ' Applies only to a single-row list in the first column outside Canalis mode. The circuit
        ' number is the text before the first "=" of Listacolegamenti1(1,8), so "12=X" gives "12",
        ' and it stays empty when there is no "=".
        If RighelistaTotali = 1 And BLKS_IN_X156_Y1600 < 3 And Colonna = 1 And FFM_Is_Canalis = False Then
            Dim circnumvero As String = ""
            Dim pos1 As Integer

            xnome = "inx.dwg"
            xscala = "1"

            pos1 = Listacolegamenti1(1, 8).IndexOf("=")
            If pos1 > -1 Then circnumvero = Listacolegamenti1(1, 8).Substring(0, pos1)
            Call Aggiungi_primo_blocco_inx(156, 1600, xnome, xscala, circnumvero)
        End If

        ' A single-row list stops here, so the column counters do not advance and no slot blocks
        ' are drawn.
        If RighelistaTotali = 1 Then
            Exit Sub
        End If

        For Indice3 = 1 To RighelistaTotali
            numerorigaUNIBTCorrente = Indice3

            ' For a CTAC3 or TL row, the code peeks at the next row. If that row is AV_ or TES,
            ' the current row's name gets an "X" suffix, so "TL4" becomes "TL4X" and maps to a
            ' different CSV entry. On the last row there is no next row, so the name stays
            ' unchanged.
            If (InStr(ListacolUNIBT(numerorigaUNIBTCorrente, 1), "CTAC3", vbTextCompare) <> 0 Or Mid(ListacolUNIBT(Indice3, 1), 1, 2) = "TL") Then
                If numerorigaUNIBTCorrente <> RighelistaTotali Then numerorigaUNIBTCorrente = numerorigaUNIBTCorrente + 1
                If numerorigaUNIBTCorrente = Indice3 Or Not (InStr(ListacolUNIBT(numerorigaUNIBTCorrente, 1), "AV_", vbTextCompare) <> 0 Or InStr(ListacolUNIBT(numerorigaUNIBTCorrente, 1), "TES", vbTextCompare) <> 0) Then

                    numerorigaUNIBTCorrente = Indice3
                    numerocolonnaUNIBTlist01 = 1
                Else
                    numerorigaUNIBTCorrente = numerorigaUNIBTCorrente - 1
                    ListacolUNIBT(numerorigaUNIBTCorrente, 1) = ListacolUNIBT(numerorigaUNIBTCorrente, 1) & "X"

                End If

            End If
            ' Meter rows take their number from column 2, defaulting to 1 when it is empty, and
            ' append it to the name. For example, "AMPEROMETRO" with "3" becomes "AMPEROMETRO3",
            ' which selects the matching CSV line.
            If InStr(ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01), "MULTIFUNZIONE", vbTextCompare) <> 0 = True Or InStr(ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01), "AMPEROMETRO", vbTextCompare) Then
                numerocolonnaUNIBTlist01 = 2
                If ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = "" Then
                    idc = 1
                Else
                    idc = ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01)
                End If
                numerocolonnaUNIBTlist01 = 1
                ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) & idc
            End If

        Next

        ' Second pass: each named row is matched against FILEDWG.CSV lines of the form
        ' name;file;slot. The file is reopened for every row, so each search starts at its first
        ' line.
        For Indice3 = 1 To RighelistaTotali
            numerocolonnaUNIBTlist01 = 1
            numerorigaUNIBTCorrente = Indice3

            Blocco = ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01)

            If Blocco <> "" Then
                xxfile = New System.IO.StreamReader(PercorsoPath & "\FILEDWG.CSV")

                Do

                    filenamedoloop = xxfile.ReadLine
                    ' A blank line or the end of the file (ReadLine returns Nothing, which Trim
                    ' turns into "") ends the search and reports the block as missing.
                    If Trim(filenamedoloop) <> "" Then
                        If UCase(Mid(filenamedoloop, 1, InStr(filenamedoloop, ";", vbTextCompare) - 1)) = UCase(Blocco) Then
                            zz = Mid(filenamedoloop, InStr(filenamedoloop, ";", vbTextCompare) + 1)
                            BlkName = Mid(zz, 1, InStr(zz, ";", vbTextCompare) - 1)
                            ' y1 is the slot row from the third field. A line "ABC;abc.dwg;2" puts
                            ' the row in slot 2 under the name abc.dwg, and a later row mapped to
                            ' the same slot overwrites it.
                            y1 = Val(Mid(zz, InStr(zz, ";", vbTextCompare) + 1))

                            For idx As Short = 2 To Colonnelista0
                                ListacolfinaleUNIBT(y1, idx) = ListacolUNIBT(Indice3, idx)
                            Next

                            ListacolfinaleUNIBT(y1, 1) = BlkName 'metti il nome del bl su ogni tuo blocco
                            Exit Do
                        End If

                    Else
                        MsgBox(objutility.GetResourceString("MissingCvsBlock", Blocco))
                        erroririscontrati = 1
                        scrivologerrrorielab("Manca blocco " & Blocco & " rielaborare file:" & nomef)
                        Exit Do
                    End If
                Loop
                xxfile.Close()

            End If
        Next

        ' Snapshot of the slot names taken before the defaults below are added, so the default
        ' rules test only the blocks found in the CSV.
        ReDim Arrfinale(6)

        For Indice3 = 0 To 6

            Arrfinale(Indice3) = ListacolfinaleUNIBT(Indice3, 1)

        Next

        ' The first column of the starting sheet position begins from COLONNAInizio instead of 0.
        If Colonna = 0 And COLx = 0 And rig = 4 Then
            Colonna = COLONNAInizio
        End If

        Colonna = Colonna + 1

        ' Column 8 forces a new sheet only when some upper slot (0 to 3) is filled and slots 4 and
        ' 5 are both empty. Otherwise the column stays on the current sheet.
        If Colonna = 8 Then
            Dim prima_col_lungh As Short
            Dim arrlg As Short

            arrlg = 0
            finelinea = 0
            prima_col_lungh = 0

            If Arrfinale(1) <> "" Or Arrfinale(0) <> "" Or Arrfinale(2) <> "" Or Arrfinale(3) <> "" Then
                arrlg = 1
            End If

            If Arrfinale(5) <> "" Or Arrfinale(4) <> "" Then
                finelinea = 1
            End If
            If finelinea = 0 And arrlg = 1 Then
                Prog_layer = Prog_layer + 1

                FogliUsati = FogliUsati + 1

                Nuovo_foglio_forzato = 1
                If Montante1 < Montante Then

                    Call Inserisci_risalita()
                    Montante2 = Montante1
                    Montante1 = Montante
                Else
                    Montante2 = Montante1
                End If
                Call Gestione_montanti_finepag()

                ' Sheets sit five per row (COLx 0 to 4). After the fifth, drawing wraps to the
                ' next row down: from rig 4, COLx 4 it goes to rig 3, COLx 0, giving x0 = 0 and y0
                ' = 990.
                Colonna = 0
                COLx = COLx + 1
                If COLx > 4 Then
                    COLx = 4
                    Call Gestione_punti()
                    Nopunto = 1
                    rig = rig - 1
                    COLx = 0

                    x0 = 450 * Val(COLx)
                    y0 = 330 * Val(rig)

                    Call Gestione_montanti_iniziopag()
                Else

                    Call Gestione_montanti_iniziopag()
                End If

            Else
                Nuovo_foglio_forzato = 0

            End If

        End If


        ' Past column 8 a new sheet is always started, with the same wrap rule.
        If Colonna > 8 Then
            FogliUsati = FogliUsati + 1
            Prog_layer = Prog_layer + 1

            Call Gestione_montanti_finepag()
            COLx = COLx + 1
            If COLx > 4 Then
                COLx = 4
                Call Gestione_punti()
                Nopunto = 1
                rig = rig - 1
                COLx = 0

                x0 = 450 * Val(COLx)
                y0 = 330 * Val(rig)
                Colonna = 0

                Call Gestione_montanti_iniziopag()
            Else
                Colonna = 0
                Call Gestione_montanti_iniziopag()
            End If
        End If


        ' When slots 1 and 2 are both filled, only the block name of slot 2 becomes ZISX.DWG and
        ' its attributes are kept. Arrfinale is updated as well so the link rule below sees the
        ' change.
        If Arrfinale(1) <> "" And Arrfinale(2) <> "" Then
            ListacolfinaleUNIBT(2, 1) = "ZISX.DWG"
            Arrfinale(2) = "ZISX.DWG"
        End If

        ' A column with nothing in slots 0 to 2 gets a default INX block in slot 1, with
        ' attributes built from the current Progressivo. DESCRIZIONE1 skips past "]" and one more
        ' character, so "[A] Luce" gives "Luce".
        If Arrfinale(1) = "" And Arrfinale(2) = "" And Arrfinale(0) = "" And FFM_Is_Canalis = False Then
            ListacolfinaleUNIBT(1, 1) = "INX.DWG"
            ListacolfinaleUNIBT(1, 2) = Montante
            ListacolfinaleUNIBT(1, 3) = Progressivo
            ListacolfinaleUNIBT(1, 4) = "CIRC_NUM=" & Progressivo
            ListacolfinaleUNIBT(1, 5) = "DESCRIZIONE1=" & Mid(SIG40(Progressivo), InStr(SIG40(Progressivo), "]", vbTextCompare) + 2)
            ListacolfinaleUNIBT(1, 6) = "DESCRIZIONE2=" & SIG50(Progressivo)
            ListacolfinaleUNIBT(1, 7) = "DESCRIZIONE3=" & SIG60(Progressivo)
            ListacolfinaleUNIBT(1, 8) = SIGDistribuzione(Progressivo)
        End If

        ' Slot 3 receives a link block only when slots 0, 3 and 4 are empty. CLIV3 follows ZISX,
        ' CLIV2 follows an empty slot 2, ZIS or ZISX, and CLIV1 follows any other slot-2 block.
        ' Lamp, WPSU and IMT_REFLEX columns get none.
        If Arrfinale(3) = "" And Arrfinale(4) = "" And Arrfinale(0) = "" Then
            If Arrfinale(2) = "" Or UCase(Arrfinale(2)) = "ZIS.DWG" Or UCase(Arrfinale(2)) = "ZISX.DWG" Or UCase(Arrfinale(2)) = "IMT_REFLEX.DWG" Then
                If UCase(Arrfinale(5)) = "L2FN-T-LAMP.DWG" Or UCase(Arrfinale(6)) = "WPSU.DWG" Or UCase(Arrfinale(2)) = "IMT_REFLEX.DWG" Then
                Else

                    If UCase(Arrfinale(2)) = "ZISX.DWG" Then
                        ListacolfinaleUNIBT(3, 1) = "CLIV3.DWG"
                    Else
                        If FFM_Is_Canalis = False Then
                            ListacolfinaleUNIBT(3, 1) = "CLIV2.DWG"
                        Else
                            Dim nonvuota As Boolean
                            nonvuota = False
                            ' In Canalis mode CLIV2 is added only when at least one slot had a
                            ' block.
                            For Each item As String In Arrfinale
                                If item <> "" Then nonvuota = True
                            Next
                            If nonvuota Then ListacolfinaleUNIBT(3, 1) = "CLIV2.DWG"
                        End If
                    End If

                End If
            Else
                ListacolfinaleUNIBT(3, 1) = "CLIV1.DWG"
            End If
        End If

        ' Aggiungi_blocco reads Indice3 as the slot row and y1 as the height above y0. Slots 0 to
        ' 2 sit at 280, slots 3, 4 and 6 at 240, and slot 5 at 210.
        For Indice3 = 0 To 6
            BlkName = ListacolfinaleUNIBT(Indice3, 1)

            If Indice3 = 1 Or Indice3 = 2 Or Indice3 = 0 Then y1 = 280
            If Indice3 = 3 Or Indice3 = 4 Or Indice3 = 6 Then y1 = 240
            If Indice3 = 5 Then y1 = 210

            If BlkName <> "" Then Call Aggiungi_blocco()

        Next

        If RighelistaTotali > 1 Then
            ' A riser is inserted when Montante1 is below Montante; otherwise the riser state is
            ' handled from the slot snapshot.
            If Montante1 < Montante Then

                Call Inserisci_risalita()

                Call Gestione_punti()

            Else

                Call Gestione_montanti(Arrfinale)
                Call Gestione_punti()

            End If
        End If
        ''''''''''''''''''''''''''
        'inserimento del blocco TAPUNIT
        ''''''''''''''''''''''''''

        If FFM_Is_Canalis Then
            Call Inserisci_TAPUNIT()
        End If


    End Sub
    ''' <summary>
    ''' Scans column 2 from NumeroRiga up to Righelista01 - 1, stops once levels 1, 2 and 3 have all
    ''' been seen, and restores numerorigaUNIBTCorrente afterwards so the caller's row position is
    ''' unchanged.
    ''' </summary>
    Public Sub CalcolaLivelliUsati(ByRef NumeroRiga)
        Dim rowList01 As Short

        rowList01 = numerorigaUNIBTCorrente
        Dim c As Short
        LivelloUsato(1) = False
        LivelloUsato(2) = False
        LivelloUsato(3) = False

        For c = NumeroRiga To (Righelista01 - 1)
            numerorigaUNIBTCorrente = c
            LivelloUsato(Val(ListacolUNIBT(numerorigaUNIBTCorrente, 2))) = True

            If LivelloUsato(1) And LivelloUsato(2) And LivelloUsato(3) Then
                Exit For
            End If
        Next

        numerorigaUNIBTCorrente = rowList01

    End Sub
    ''' <summary>
    ''' Draws a vertical line from y0+210 to y0+252.5. The COLONNAGen flags are cleared on use. With
    ''' only COLONNAGen21 set, or both flags set, the line goes two columns back; with only
    ''' COLONNAGen34 set, nothing is drawn. For example, Colonna 5 with only COLONNAGen21 set gives
    ''' X1 = 120 + 36*3 = 228.
    ''' </summary>
    Public Sub Inserisci__linea()

        If COLONNAGen21 = 1 And COLONNAGen34 = 0 Then
            COLONNAGen21 = 0
            X1 = 120
            X1 = X1 + (36 * (Colonna - 2))
        Else
            If COLONNAGen34 = 1 And COLONNAGen21 = 0 Then
                COLONNAGen34 = 0
                Exit Sub

            Else
                If COLONNAGen34 = 1 And COLONNAGen21 = 1 Then
                    COLONNAGen21 = 0
                    COLONNAGen34 = 0
                    X1 = 120
                    X1 = X1 + (36 * (Colonna - 2))
                Else
                    X1 = 120
                    X1 = X1 + (36 * Colonna)
                End If
            End If
        End If

        x0 = 450 * Val(COLx)
        y0 = 330 * Val(rig)

        x = x0 + X1
        y = y0 + 210
        myStartPt = ObjIntellicad.Library.CreatePoint(x, y)
        y = y0 + 252.5
        myEndPt = ObjIntellicad.Library.CreatePoint(x, y)
        lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)
        lineObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Draws the same vertical line one column back, only when COLONNAGen33 is set, and clears that
    ''' flag.
    ''' </summary>
    Public Sub Inserisci__lineaxx()
        If COLONNAGen33 = 1 Then
            COLONNAGen33 = 0
            X1 = 120

            X1 = X1 + (36 * (Colonna - 1))

            x0 = 450 * Val(COLx)
            y0 = 330 * Val(rig)

            x = x0 + X1
            y = y0 + 210
            myStartPt = ObjIntellicad.Library.CreatePoint(x, y)
            y = y0 + 252.5
            myEndPt = ObjIntellicad.Library.CreatePoint(x, y)
            lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)
            lineObj.Layer = "INTERRUTTORI"
        End If
    End Sub
    ''' <summary>
    ''' Joins slot heights 280 and 240 with a vertical line at the current column, using a local X
    ''' so the shared X1 is left unchanged.
    ''' </summary>
    Public Sub Inserisci_linee_aggiuntive()
        Dim X1tmp As Short

        X1tmp = 120
        X1tmp = X1tmp + (36 * Colonna)

        x0 = 450 * Val(COLx)
        y0 = 330 * Val(rig)

        x = x0 + X1tmp
        y = y0 + 240
        myEndPt = ObjIntellicad.Library.CreatePoint(x, y)
        y = y0 + 280
        myStartPt = ObjIntellicad.Library.CreatePoint(x, y)

        lineObj = ObjIntellicad.ActiveDocument.ModelSpace.AddLine(myStartPt, myEndPt)
        lineObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Inserts the named accessory block at unit scale at the x and y already set by the caller.
    ''' Nothing is inserted when Interrompi is 1 after the Bloccoesistente call.
    ''' </summary>
    Public Sub Aggiungi_blocco_Accessori(ByRef acc As String)
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & acc & ".DWG")
        Call Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        Documento = ObjIntellicad.ActiveDocument
        Dim atrrstampa As Object = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        atrrstampa.Layer = "INTERRUTTORI"
    End Sub
    Public Sub Aggiungi_blocco_inizio()

            Dim yold As Double
            Dim objutility As New soltaRa.clUtility

            yold = y
            ' LG4P-T is placed 70 units below the requested y.
            If Blocco = "LG4P-T" Then
                yold = y - 70
            End If

            insPt = ObjIntellicad.Library.CreatePoint(x, yold)

            BlkName = objutility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & Blocco & ".DWG")
            Documento = ObjIntellicad.ActiveDocument

        Call Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        If (insPt.x = 156 And insPt.y = 1600) Then BLKS_IN_X156_Y1600 = BLKS_IN_X156_Y1600 + 1

            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
            blockRefObj.Layer = "INTERRUTTORI"

            rigaListColCorrente = Indice3

            ' Attributes come from row Indice3 of Listacolegamenti1, from column 4 up to the first
            ' empty column. Each entry is split at its last "=": "A=B=C" gives the value "A=B" and
            ' the label "C".
            For Indice = 4 To Colonnelista02
                ColListColCorrente = Indice


                If Listacolegamenti1(rigaListColCorrente, ColListColCorrente) <> "" Then
                    If InStr(Listacolegamenti1(rigaListColCorrente, ColListColCorrente), "=", vbTextCompare) <> 0 Then
                        valore(Indice) = Mid(Listacolegamenti1(rigaListColCorrente, ColListColCorrente), 1, InStrRev(Listacolegamenti1(rigaListColCorrente, ColListColCorrente), "=", , vbTextCompare) - 1)
                        Etichetta(Indice) = Mid(Listacolegamenti1(rigaListColCorrente, ColListColCorrente), InStrRev(Listacolegamenti1(rigaListColCorrente, ColListColCorrente), "=", , vbTextCompare) + 1)

                        ValoreAtt = valore(Indice)
                        EtichettaAtt = Etichetta(Indice)

                        If EtichettaAtt <> "" And ValoreAtt <> "" Then Call ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)
                    End If
                Else
                    Exit For

                End If

            Next

            If objutility.getAlriTixMajorVersion(PercorsoPath) = 5 Then


                ' Only under major version 5, the first LL4P-T gets the C_P attribute from
                ' POT_ATTIVA_INIZIO. The value is then reset to "0" so later blocks skip it.
                If Blocco = "LL4P-T" And POT_ATTIVA_INIZIO <> "0" And POT_ATTIVA_INIZIO <> "-9999" And POT_ATTIVA_INIZIO <> "" Then
                    Call ImpostaAttributi(POT_ATTIVA_INIZIO, "C_P", blockRefObj, 0)
                    POT_ATTIVA_INIZIO = "0"

                End If
            End If

            ProgressBar1_Click(ProgressBar1, New System.EventArgs())
        End Sub
        ''' <summary>
        ''' Places a slot block at x = 450*COLx + 120 + 36*Colonna and y = 330*rig + y1. With COLx
        ''' 1, rig 4, Colonna 2 and y1 280, this gives (642, 1600).
        ''' </summary>
        Public Sub Aggiungi_blocco()


        X1 = 120 + (36 * Colonna)

        x0 = 450 * Val(COLx)
        y0 = 330 * Val(rig)

        x = x0 + X1
        y = y0 + y1
        insPt = ObjIntellicad.Library.CreatePoint(x, y)

        Documento = ObjIntellicad.ActiveDocument
        BlkName = soltaRa.clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & BlkName)
        Call Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"

        ' Column 4 may be empty, but any later empty column ends the scan. Each entry is split at
        ' its first "=", so "CIRC_NUM=7" gives the label CIRC_NUM and the value 7. Columns 2 and 3
        ' are never read as attributes.
        For Indice = 4 To Colonnelista0
            If ListacolfinaleUNIBT(Indice3, Indice) = "" And Indice > 4 Then
                Exit For

            End If
            If InStr(ListacolfinaleUNIBT(Indice3, Indice), "=", vbTextCompare) <> 0 Then
                Etichetta(Indice) = Mid(ListacolfinaleUNIBT(Indice3, Indice), 1, InStr(ListacolfinaleUNIBT(Indice3, Indice), "=", vbTextCompare) - 1)
                valore(Indice) = Mid(ListacolfinaleUNIBT(Indice3, Indice), InStr(ListacolfinaleUNIBT(Indice3, Indice), "=", vbTextCompare) + 1)
                ValoreAtt = valore(Indice)
                EtichettaAtt = Etichetta(Indice)

                If EtichettaAtt <> "" And ValoreAtt <> "" Then Call ImpostaAttributi(ValoreAtt, EtichettaAtt, blockRefObj, Indice)


            End If
        Next


        ProgressBar1_Click(ProgressBar1, New System.EventArgs())

    End Sub

End Class
End Namespace

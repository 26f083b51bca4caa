' Turns a list of text records held in lIST2 into tabular rows for drawing a low-voltage
' single-line diagram. The text is split into a header part, parsed into per-column attribute
' arrays and summarised into Listacolegamenti1, and a body part, which is walked line by line. In
' the body, each column's component rows are built in ListacolUNIBT and handed to
' Inserisci_blocchi at every column boundary. Progressivo, Montante, blocco, Nomecircuito,
' Interrompi and the row and column cursors are form-level state shared with Inizio_del_Disegno,
' AnalyzeList1 and Inserisci_blocchi. Text comparison makes every InStr and equality test here
' case-insensitive.
Option Compare Text

Namespace CALVELIX
Partial Class frm_unifilare_bt
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects lIST2 to be filled already. Any runtime error jumps to ErrHand, which sets
    ''' Interrompi and writes to the error log instead of raising.
    ''' </summary>
    Public Sub Elabora_lista3()
        ':::::::ELABORA LISTA :::::
        Dim mylist As New ArrayList
        ' Only used in the error handler, to build a localised message.
        Dim utility As New soltaRa.clUtility

        On Error GoTo ErrHand

        Dim riga As String
        Dim gg As Integer
        Dim RigaPartenza As Integer
        Dim trovato As Integer
        Dim RigaArrivo As Integer
        Dim NumColonna As Integer
        Dim NumeroRiga As Integer
        Dim position As Integer
        Dim c As Integer
        Dim b As Integer

        ' Both counters are reset again before the header parse, so these first values do not
        ' affect it.
        Progressivo = 0
        Montante = 0

        Righe = 2
        Dim indice2 As Integer
        Dim indicerighe As Integer

        trovato = 0
        For indice = 0 To lIST2.Items.Count - 1
            mylist.Add(lIST2.Items(indice).ToString)
        Next

        ' The body starts at the nearest ".ECOL" line at or above the first CIRC_NUM line whose
        ' next line has no "PROVA". Lines with "PROVA" after them are passed over and the search
        ' goes on.
        For indice = 0 To lIST2.Items.Count - 1
            If InStr(lIST2.Items(indice), "CIRC_NUM") <> 0 Then
                If InStr(lIST2.Items(indice + 1), "PROVA") = 0 Then
                    ' Walks back from the CIRC_NUM line itself, so the column holding that circuit
                    ' becomes RigaPartenza.
                    For indice1 = indice To 0 Step -1
                        If InStr(lIST2.Items(indice1), ".ECOL") <> 0 Then
                            RigaPartenza = indice1
                            trovato = 1
                            Exit For
                        End If
                    Next
                End If

                If trovato = 1 Then
                    Exit For
                End If
            End If
        Next

        For indice = 0 To lIST2.Items.Count - 1

            If InStr(lIST2.Items(indice), ".END ECOL 1") <> 0 Then
                ' Length 11 keeps only a line that is exactly ".END ECOL 1". Lines such as ".END
                ' ECOL 12" or ones with trailing spaces are not taken.
                If Len(lIST2.Items(indice)) = 11 Then
                    RigaArrivo = indice
                    Exit For
                End If
            End If

        Next

        ' List3 receives the body, from the start line up to but excluding the closing ".END ECOL
        ' 1" line. List9 receives everything before the body.
        For indice = RigaPartenza To RigaArrivo - 1
            List3.Items.Add(lIST2.Items(indice))
        Next

        For indice = 0 To RigaPartenza - 1
            List9.Items.Add(lIST2.Items(indice))
        Next

        Dim Nomecircuito As String
        ' App0 is 1-based; slot 0 is allocated by ReDim but never filled. Each element is one
        ' ".ECOL" or ".ECOM" block with its own attribute arrays, also filled from index 1.
        Dim Apparecchio() As Apparecchio
        Dim App0() As Apparecchio

        Nomecircuito = ""
        Erase Apparecchio
        Erase App0
        Progressivo = 0
        Montante = 0

        NumColonna = 0
        For indice = 0 To List9.Items.Count - 1


            ' An opening ".ECOL" starts a new entry and raises both the running number and the
            ' depth. A ".ECOM" entry reuses the current values.
            If InStr(List9.Items(indice).ToString, ".ECOL") <> 0 And InStr(List9.Items(indice).ToString, "END") = 0 Then
                riga = List9.Items(indice).ToString
                Progressivo = Progressivo + 1
                Montante = Montante + 1
                NumColonna = NumColonna + 1
                ReDim Preserve App0(0 To NumColonna)
                App0(NumColonna).Progressivo = Progressivo
                App0(NumColonna).Montante = Montante
                NumeroRiga = 0
            End If
            If InStr(List9.Items(indice).ToString, ".ECOM") <> 0 And InStr(List9.Items(indice).ToString, "END") = 0 Then
                NumColonna = NumColonna + 1
                ReDim Preserve App0(0 To NumColonna)
                App0(NumColonna).Progressivo = Progressivo
                App0(NumColonna).Montante = Montante
                NumeroRiga = 0
            End If
            ' "name=value" lines are split at the first "="; a line holding both "=" and "|" is
            ' stored twice, once by each branch.
            If InStr(List9.Items(indice).ToString, "=") <> 0 Then
                NumeroRiga = NumeroRiga + 1
                ReDim Preserve App0(NumColonna).NomeAttributo(0 To NumeroRiga)
                ReDim Preserve App0(NumColonna).ValoreAttributo(0 To NumeroRiga)
                App0(NumColonna).NomeAttributo(NumeroRiga) = Mid(List9.Items(indice).ToString, 1, InStr(List9.Items(indice).ToString, "=") - 1)
                App0(NumColonna).ValoreAttributo(NumeroRiga) = Mid(List9.Items(indice).ToString, InStr(List9.Items(indice).ToString, "=") + 1)

            End If
            ' For "left|right" lines, the left part goes into NomeAttributo and the right part
            ' into ValoreAttributo.
            If InStr(List9.Items(indice).ToString, "|") <> 0 Then
                NumeroRiga = NumeroRiga + 1
                ReDim Preserve App0(NumColonna).NomeAttributo(0 To NumeroRiga)
                ReDim Preserve App0(NumColonna).ValoreAttributo(0 To NumeroRiga)
                App0(NumColonna).NomeAttributo(NumeroRiga) = Mid(List9.Items(indice).ToString, 1, InStr(List9.Items(indice).ToString, "|") - 1)
                App0(NumColonna).ValoreAttributo(NumeroRiga) = Mid(List9.Items(indice).ToString, InStr(List9.Items(indice).ToString, "|") + 1)
                If InStr(List9.Items(indice).ToString, "CIRC_NUM") <> 0 Then
                    Nomecircuito = App0(NumColonna).NomeAttributo(NumeroRiga) & "=" & App0(NumColonna).ValoreAttributo(NumeroRiga)
                End If

            End If


            ' A closing column lowers the depth, so a later ".ECOL" gets the right nesting level
            ' in Montante.
            If InStr(List9.Items(indice).ToString, ".END ECOL") <> 0 Then

                Montante = Montante - 1

            End If

        Next

        Nomecircuito = ""

        ' UBound fails if List9 held no ".ECOL" or ".ECOM" line, which sends control to ErrHand.
        ' An entry with no attribute lines fails the same way at index 1.
        For c = 1 To UBound(App0)
            blocco = ""
            ' A header line "12|CIRC_NUM" gives "12=CIRC_NUM"; that circuit name is then applied
            ' to the blocks that follow it.
            If App0(c).ValoreAttributo(1) = "CIRC_NUM" Then
                Nomecircuito = App0(c).NomeAttributo(1) & "=" & App0(c).ValoreAttributo(1)
            Else
                ' Only entries whose first attribute is TIPO yield a block, and the four end-user
                ' types are left out here.
                If App0(c).NomeAttributo(1) = "TIPO" Then
                    If App0(c).ValoreAttributo(1) <> "Utenza" And App0(c).ValoreAttributo(1) <> "Motore" And App0(c).ValoreAttributo(1) <> "Rifasamento" And App0(c).ValoreAttributo(1) <> "Collegamento" Then
                        blocco = App0(c).ValoreAttributo(1)
                    End If
                End If
            End If

            ' Each summary row has the block type in column 1, depth in column 2 and running
            ' number in column 3, with "name=value" pairs from column 4 on. RigheTotaliListCol
            ' keeps growing and is not reset in this method.
            If blocco <> "" And blocco <> "BG" Then
                RigheTotaliListCol = RigheTotaliListCol + 1
                rigaListColCorrente = RigheTotaliListCol
                Listacolegamenti1(rigaListColCorrente, 1) = blocco
                Listacolegamenti1(rigaListColCorrente, 2) = App0(c).Montante
                Listacolegamenti1(rigaListColCorrente, 3) = App0(c).Progressivo
                ColListColCorrente = 3
                For b = 1 To UBound(App0(c).NomeAttributo)

                    ColListColCorrente = ColListColCorrente + 1


                    Listacolegamenti1(rigaListColCorrente, ColListColCorrente) = App0(c).NomeAttributo(b) & "=" & App0(c).ValoreAttributo(b)

                Next
                ' For these switching-device types, the row also gets the circuit name and three
                ' descriptions looked up by circuit number.
                If blocco = "IMT" Or blocco = "IM" Or blocco = "IMTD" Or blocco = "IMD" Or blocco = "ID" Or blocco = "IME" Or blocco = "IMTE" Or blocco = "LINEAEME" Or blocco = "IS" Or blocco = "IMTS" Or blocco = "ISX" Or blocco = "INX" Then
                    ColListColCorrente = ColListColCorrente + 1

                    Listacolegamenti1(rigaListColCorrente, ColListColCorrente) = Nomecircuito
                    ColListColCorrente = ColListColCorrente + 1
                    ' Val of the text before "=" gives the index; with "12=CIRC_NUM" the index is
                    ' 12. The description is the SIG40 text starting two characters after its
                    ' first "]".
                    Listacolegamenti1(rigaListColCorrente, ColListColCorrente) = Mid(SIG40(Val(Mid(Nomecircuito, 1, InStr(Nomecircuito, "=") - 1))), InStr(SIG40(Val(Mid(Nomecircuito, 1, InStr(Nomecircuito, "=") - 1))), "]") + 2) & "=DESCRIZIONE1"
                    ColListColCorrente = ColListColCorrente + 1
                    Listacolegamenti1(rigaListColCorrente, ColListColCorrente) = SIG50(Val(Mid(Nomecircuito, 1, InStr(Nomecircuito, "=") - 1))) & "=DESCRIZIONE2"
                    ColListColCorrente = ColListColCorrente + 1
                    Listacolegamenti1(rigaListColCorrente, ColListColCorrente) = SIG60(Val(Mid(Nomecircuito, 1, InStr(Nomecircuito, "=") - 1))) & "=DESCRIZIONE3"

                End If
            End If

        Next
        ' Inizio_del_Disegno can set Interrompi, in which case no body rows are built.
        Inizio_del_Disegno()
        If Interrompi = 1 Then
            Exit Sub
        End If

        ProgressBar1.Visible = True

        Dim passoProgressBar As Double
        passoProgressBar = Math.Abs(625 / (List3.Items.Count - 1 + RigheTotaliListCol))
        ' The bar maximum is the index of the last body line.
        ProgressBar1.Maximum = List3.Items.Count - 1

        Numero_di_colonne_da_elaborare = 0
        Dim riga1 As String
        riga1 = ""
        AnalyzeList1(List3)

        For gg = 0 To List3.Items.Count - 1

            ' Raised once for every body line, not once per column.
            Numero_di_colonne_da_elaborare = Numero_di_colonne_da_elaborare + 1
            riga = List3.Items(gg)
            ' And binds tighter than Or: an opening ".ECOL" line, or the very last body line,
            ' flushes the column built so far.
            If InStr(riga, ".ECOL") <> 0 And InStr(riga, "END") = 0 Or gg = List3.Items.Count - 1 Then
                numerocolonnaUNIBTlist01 = 1
                If RighelistaTotali = 0 Then
                    RighelistaTotali = 1
                End If
                numerorigaUNIBTCorrente = RighelistaTotali
                ' If the current row never received a type, it is dropped when beyond row 2.
                ' Otherwise it becomes an "INX" row carrying the circuit name, descriptions and
                ' distribution value.
                If ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = "" Or ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = Nothing Then

                    If numerorigaUNIBTCorrente > 2 Then
                        RighelistaTotali = RighelistaTotali - 1

                    Else
                        ListacolUNIBT(numerorigaUNIBTCorrente, 1) = "INX"
                        ListacolUNIBT(numerorigaUNIBTCorrente, 2) = Montante
                        ListacolUNIBT(numerorigaUNIBTCorrente, 3) = Progressivo

                        ListacolUNIBT(numerorigaUNIBTCorrente, 4) = Nomecircuito
                        ' Here Nomecircuito has the form "CIRC_NUM=12", so the circuit number is
                        ' read after the "=".
                        ListacolUNIBT(numerorigaUNIBTCorrente, 5) = "DESCRIZIONE1" & "=" & Mid(SIG40(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1))), InStr(SIG40(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1))), "]") + 2)
                        ListacolUNIBT(numerorigaUNIBTCorrente, 6) = "DESCRIZIONE2" & "=" & SIG50(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                        ListacolUNIBT(numerorigaUNIBTCorrente, 7) = "DESCRIZIONE3" & "=" & SIG60(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                        ListacolUNIBT(numerorigaUNIBTCorrente, 8) = SIGDistribuzione(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                        position = 0
                    End If

                End If
                ' Runs on the rows of ListacolUNIBT as they stand now; they are cleared straight
                ' afterwards.
                Inserisci_blocchi()

                If Interrompi = 1 Then
                    Exit Sub
                End If

                ' Clears only the rows used by this column, up to Colonnelista01 columns.
                For indicerighe = 1 To RighelistaTotali
                    For indice2 = 1 To Colonnelista01
                        ListacolUNIBT(indicerighe, indice2) = ""
                    Next
                Next


                ' The next column starts writing at row 2, with row 1 holding the new running
                ' number in column 3.
                RighelistaTotali = 1
                Progressivo = Progressivo + 1
                RighelistaTotali = RighelistaTotali + 1
                numerorigaUNIBTCorrente = 1
                numerocolonnaUNIBTlist01 = 3
                ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = Progressivo

                For indicerighe = 0 To Righelista0
                    For indice2 = 0 To Colonnelista0
                        ListacolfinaleUNIBT(indicerighe, indice2) = ""
                    Next
                Next
            End If


            ' ".END ECOM" closes one component. Row 1 is refreshed with the current depth and
            ' number before the component's row is finished.
            If InStr(riga, ".END ECOM") <> 0 Then

                ListacolUNIBT(1, 2) = Montante
                ListacolUNIBT(1, 3) = Progressivo
                ' Prefix match: "I" covers IMT, IBG and similar, and "T" covers TR and TE. Setting
                ' position to 1 lets the next "L…-" line skip its own INX row.
                If Mid(blocco, 1, 1) = "I" Or Mid(blocco, 1, 1) = "G" Or Mid(blocco, 1, 1) = "T" Or Mid(blocco, 1, 2) = "CT" Or Mid(blocco, 1, 2) = "LI" Or Mid(blocco, 1, 2) = "AT" Or Mid(blocco, 1, 2) = "TE" Or Mid(blocco, 1, 2) = "FU" Or Mid(blocco, 1, 2) = "SC" Or Mid(blocco, 1, 2) = "VO" Or Mid(blocco, 1, 2) = "AM" Or Mid(blocco, 1, 3) = "ACL" Or Mid(blocco, 1, 2) = "MC" Then
                    position = 1
                    numerocolonnaUNIBTlist01 = numerocolonnaUNIBTlist01 + 1
                    ' When the depth cell of this row is empty, the attribute cursor jumps to 5,
                    ' so later "|" attributes follow the circuit name.
                    If ListacolUNIBT(numerorigaUNIBTCorrente, 2) = "" Then
                        ListacolUNIBT(numerorigaUNIBTCorrente, 4) = Nomecircuito
                        numerocolonnaUNIBTlist01 = 5
                    Else
                        ListacolUNIBT(numerorigaUNIBTCorrente, 4) = Nomecircuito
                    End If
                Else
                    ' A line type with a dash looks at the row above. An "IBG" there forces a
                    ' fresh INX row even if position was set.
                    If Mid(blocco, 1, 1) = "L" And InStr(blocco, "-") <> 0 Then

                        numerorigaUNIBTCorrente = numerorigaUNIBTCorrente - 1
                        numerocolonnaUNIBTlist01 = 1
                        If ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = "IBG" Then
                            riga1 = ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01)
                        End If

                        numerorigaUNIBTCorrente = numerorigaUNIBTCorrente + 1
                        numerocolonnaUNIBTlist01 = 5
                        ' The position flag is used once: a line right after a switching device
                        ' clears it and adds no INX row.
                        If position = 1 And riga1 <> "IBG" Then
                            position = 0
                        Else
                            riga1 = ""


                            ' Adds an "INX" row after the current one, in the same layout as the
                            ' column-flush case.
                            RighelistaTotali = RighelistaTotali + 1

                            numerorigaUNIBTCorrente = numerorigaUNIBTCorrente + 1
                            ListacolUNIBT(numerorigaUNIBTCorrente, 1) = "INX"
                            ListacolUNIBT(numerorigaUNIBTCorrente, 2) = Montante
                            ListacolUNIBT(numerorigaUNIBTCorrente, 3) = Progressivo

                            ListacolUNIBT(numerorigaUNIBTCorrente, 4) = Nomecircuito
                            ListacolUNIBT(numerorigaUNIBTCorrente, 5) = "DESCRIZIONE1" & "=" & Mid(SIG40(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1))), InStr(SIG40(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1))), "]") + 2)
                            ListacolUNIBT(numerorigaUNIBTCorrente, 6) = "DESCRIZIONE2" & "=" & SIG50(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                            ListacolUNIBT(numerorigaUNIBTCorrente, 7) = "DESCRIZIONE3" & "=" & SIG60(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                            ListacolUNIBT(numerorigaUNIBTCorrente, 8) = SIGDistribuzione(Val(Mid(Nomecircuito, InStr(Nomecircuito, "=") + 1)))
                            position = 0
                        End If

                        If Mid(blocco, 1, 1) = "G" Or Mid(blocco, 1, 2) = "TR" Or Mid(blocco, 1, 2) = "LI" Then
                            If (RighelistaTotali = 1) Then
                                numerocolonnaUNIBTlist01 = 3
                                If ListacolUNIBT(1, numerocolonnaUNIBTlist01) < 3 Then

                                    RighelistaTotali = RighelistaTotali + 1
                                    numerorigaUNIBTCorrente = RighelistaTotali
                                    ListacolUNIBT(numerorigaUNIBTCorrente, 1) = "INN"
                                    ListacolUNIBT(numerorigaUNIBTCorrente, 2) = 1
                                    ListacolUNIBT(numerorigaUNIBTCorrente, 3) = 1
                                    ListacolUNIBT(numerorigaUNIBTCorrente, 4) = Nomecircuito

                                End If
                            End If

                        End If
                    End If

                End If
                ' End-user types are not kept: the row counter steps back and the row is blanked,
                ' leaving the next component to reuse it. Any other type moves on to a new row.
                If blocco = "Utenza" Or blocco = "Motore" Or blocco = "Rifasamento" Or blocco = "Collegamento" Then
                    RighelistaTotali = RighelistaTotali - 1

                    ' Reuses NumColonna as the loop counter; the header parse that used it has
                    ' finished.
                    For NumColonna = 0 To Colonnelista01
                        ListacolUNIBT(RighelistaTotali, NumColonna) = ""
                    Next
                Else
                    RighelistaTotali = RighelistaTotali + 1
                    numerorigaUNIBTCorrente = numerorigaUNIBTCorrente + 1
                End If
            End If

            ' A "TIPO=" line not naming INT_R sets the type in column 1 of the current row and
            ' updates blocco for the ".END ECOM" checks.
            If Mid(riga, 1, 5) = "TIPO=" And InStr(riga, "INT_R") = 0 Then
                numerocolonnaUNIBTlist01 = 1
                ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = Mid(riga, InStr(riga, "=") + 1)
                blocco = Mid(riga, InStr(riga, "=") + 1)

            End If
            ' The previous depth is kept in Montante1 before the level from the line is taken.
            If InStr(riga, "LIVELLO=") <> 0 Then
                Montante1 = Montante
                Montante = Mid(riga, InStr(riga, "=") + 1)
                ' When this option is on, a fourth level stops processing, flags the error and
                ' logs it with the file name.
                If enable_error_for_level_4 Then
                    If Montante = 4 Then
                        Interrompi = 1
                        erroririscontrati = 1
                        scrivologerrrorielab("Errore generico rielaborare file:" & nomef & " presenti 4 livelli")
                        Exit Sub
                    End If
                End If
            End If
            ' Here "|" lines are stored reversed as "right=left". A line "12|CIRC_NUM" gives
            ' Nomecircuito "CIRC_NUM=12".
            If InStr(riga, "|") <> 0 Then

                If InStr(riga, "CIRC_NUM") <> 0 Then
                    Nomecircuito = Mid(riga, InStr(riga, "|") + 1) & "=" & Mid(riga, 1, InStr(riga, "|") - 1)
                Else

                    ' Attributes fill columns from 5 on. A cursor at 3 or below jumps to 5; from 4
                    ' upward it moves one column each line.
                    If numerocolonnaUNIBTlist01 > 3 Then
                        numerocolonnaUNIBTlist01 = numerocolonnaUNIBTlist01 + 1
                    Else
                        numerocolonnaUNIBTlist01 = 5
                    End If
                    ListacolUNIBT(numerorigaUNIBTCorrente, numerocolonnaUNIBTlist01) = Mid(riga, InStr(riga, "|") + 1) & "=" & Mid(riga, 1, InStr(riga, "|") - 1)
                End If

            End If
        Next
        Exit Sub

' Sets the same stop and error flags as the level check, so the caller can tell that processing
' was cut short.
ErrHand:
        Dim messaggioErrore As String = utility.GetResourceString("ErrorBTIn", vbCrLf & Err.Description & vbCrLf & Err.Source)
        Interrompi = 1
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef & " " & messaggioErrore)
    End Sub
End Class
End Namespace

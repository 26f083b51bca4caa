' Block-name tests below use = on strings, so under Option Compare Text they ignore case. The code
' draws a single-line diagram in the active CAD document from the rows of Listacolegamenti1. Each
' row's block goes in a column chosen from its depth, and the drawing moves to a new sheet when
' the columns run out. The code also finds the one header block, checks that block files exist and
' saves the drawing. Failures are reported through the shared flags Interrompi and
' erroririscontrati plus a log call, so Interrompi must be tested after each step.
Option Compare Text

Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Security
Imports System.Runtime.InteropServices.Marshal

Namespace CALVELIX
Partial Class frm_unifilare_bt
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are read from index 1; column 1 holds the block name and column 3 the depth, as
    ''' Inizio_del_Disegno reads them.
    ''' </summary>
    Dim Listacolegamenti1(,) As String
    Dim rigaListColCorrente As Integer
    Dim ColListColCorrente As Integer
    ''' <summary>
    ''' Zero here makes Inizio_del_Disegno stop with the ExportError message.
    ''' </summary>
    Dim RigheTotaliListCol As Integer

    ''' <summary>
    ''' Returns the single attributed block reference on layer TESTATA. Zero or several matches both
    ''' return Nothing, set Interrompi and erroririscontrati, and log the file name; the two cases
    ''' differ only in the message shown.
    ''' </summary>
    Public Function CreaSelezione()
        Dim gest As New soltaRa.clUtility
        Dim selectionsetDoc As SeldeVia.SelectionSet
        selectionsetDoc = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
        Dim FilterType(2) As Short 'Dxf group code(Dxf optcode) that specifies what property of an entity to filter on.
        Dim FilterData(2) 'Array containing the values that the Dxf optcode can join(value)

        ' DXF group 0 is the entity type, 8 the layer name and 66 the attributes-follow flag, so
        ' only inserts on TESTATA that carry attributes match.
        FilterType(0) = 0
        FilterData(0) = "INSERT"
        FilterType(1) = 8
        FilterData(1) = "TESTATA"
        FilterType(2) = 66
        FilterData(2) = 1

        ' The selection call receives typed arrays wrapped as Object; Array.Copy widens the Short
        ' codes into the Integer array.
        Dim FilterType1 As Object : FilterType1 = New Integer(2) {}

        Array.Copy(FilterType, FilterType1, 3)

        Dim FilterData2 As Object : FilterData2 = New Object(2) {}

        Array.Copy(FilterData, FilterData2, 3)

        selectionsetDoc.Select(SeldeVia.SelectionSetType.vicSelectionSetAll, Nothing, Nothing, FilterType1, FilterData2)
        ' Selection set items are numbered from 1.
        If selectionsetDoc.Count = 1 Then
            CreaSelezione = selectionsetDoc.Item(1)
        ElseIf selectionsetDoc.Count = 0 Then
            MsgBox(gest.GetResourceString("MissingBlock"), 0)
            CreaSelezione = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        Else
            MsgBox(gest.GetResourceString("WarningLayerTes"), 0)
            CreaSelezione = Nothing
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
        End If
    End Function

    ''' <summary>
    ''' An empty NomefileSALVA skips the Exit Sub and falls into the errore label, so it is reported
    ''' just like a failing PurgeAll or SaveAs.
    ''' </summary>
    Public Sub Salvafile()
        On Error GoTo errore

        If NomefileSALVA <> "" Then
            ObjIntellicad.ActiveDocument.PurgeAll()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
        End If
errore:
        INTELLICAD_ATTIVO = False
        erroririscontrati = 1
        scrivologerrrorielab("Errore generico rielaborare file:" & nomef)
    End Sub

    Public Sub Bloccoesistente(ByRef BlkName As String)
        Dim gest As New soltaRa.clUtility
        Dim dirstring As String
        ' Dir returns an empty string when no file matches BlkName. Interrompi is cleared first so
        ' an earlier stop does not carry over.
        dirstring = Dir(BlkName)
        Interrompi = 0
        If dirstring = "" Then
            MsgBox(gest.GetResourceString("MissingBlockExit", BlkName), 0)
            Interrompi = 1
            erroririscontrati = 1
            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef)
        End If
    End Sub

    ''' <summary>
    ''' Each row gets a column from its depth, triggers a sheet change when needed, gets an
    ''' insertion point and is inserted through Aggiungi_blocco_inizio. Any insertion that sets
    ''' Interrompi ends the whole drawing. A CONG row whose next row starts with L raises the loop
    ''' counter, skipping that next row.
    ''' </summary>
    Sub Inizio_del_Disegno()
        Dim gest As New soltaRa.clUtility
        Dim linea_precedente As String = ""
        Dim Interruttore_blocco_montante_aggiunto As Integer
        Dim prof_cv As Integer
        Dim prof_cv_precedente As Short
        Dim aggiungiblocco As Short = Nothing
        Documento = ObjIntellicad.ActiveDocument
        If RigheTotaliListCol = 0 Then
            MsgBox(gest.GetResourceString("ExportError"), 0)
            Interrompi = 1
            Exit Sub
        Else
            For Indice3 = 1 To RigheTotaliListCol 'Descrizione 3) vengono imposti 
                'i valori del foglio sotto inseriti con la macrorregistrata dove
                'vengono posti i numeri di linee e pagine e poi sulla bottone "analizza"
                'ecc. con copia su Access nelle variabili riassunto diviso per linea
                rigaListColCorrente = Indice3
                ColListColCorrente = 1
                Blocco = Listacolegamenti1(rigaListColCorrente, ColListColCorrente)
                ' linea_precedente receives the name of the following row. On the last row it
                ' keeps the value from the pass before, which is the current row's own name.
                If Indice3 < RigheTotaliListCol Then
                    rigaListColCorrente = Indice3 + 1
                    ColListColCorrente = 1
                    linea_precedente = Listacolegamenti1(rigaListColCorrente, ColListColCorrente)
                    rigaListColCorrente = Indice3
                End If
                ColListColCorrente = 3
                'PROF_CV rappresenta la profondità della cella all'interno dell'impianto
                prof_cv = Listacolegamenti1(rigaListColCorrente, ColListColCorrente)
                ' The column advances only when depth grows. A CONG block moves two columns and
                ' sets the flag, and the next deeper non-CONG row then moves one and clears it.
                ' For example, column 1 becomes 3 at a CONG and 4 at the next deeper block.
                If Indice3 > 1 Then
                    rigaListColCorrente = Indice3 - 1
                    ColListColCorrente = 3
                    prof_cv_precedente = Listacolegamenti1(rigaListColCorrente, ColListColCorrente)

                    'Controllo sul cambio di profondità di colonna del diagramma
                    If prof_cv > prof_cv_precedente Then
                        If Mid(Blocco, 1, 4) = "CONG" Then 'prima era CONG
                            COLONNAInizio = COLONNAInizio + 2
                            Interruttore_blocco_montante_aggiunto = 1
                        Else
                            If Interruttore_blocco_montante_aggiunto = 1 Then
                                COLONNAInizio = COLONNAInizio + 1
                                Interruttore_blocco_montante_aggiunto = 0
                            Else
                                COLONNAInizio = COLONNAInizio + 2
                            End If
                        End If
                    End If
                Else
                    COLONNAInizio = 1
                End If
                ' On a sheet change, the end-of-page routine sees Colonna one past the last column
                ' used, then Colonna returns to 0 before the new sheet begins at column 1.
                If COLONNAInizio >= 7 Then 'prima 8
                    'condizione sul limite di collonne di una pagina di disegno, cambio pagina
                    Montante = 1
                    Montante1 = 1
                    Nopunto = 1
                    FogliUsati = FogliUsati + 1
                    Prog_layer = Prog_layer + 1
                    Colonna = COLONNAInizio + 1
                    Gestione_montanti_finepag()
                    Colonna = 0
                    COLx = COLx + 1
                    ' Sheets sit on a 450 by 330 grid, five across (COLx 0 to 4). Reaching 5 wraps
                    ' COLx to 0 and moves one row down; for example, RIG 2 gives y0 = 660.
                    If COLx > 4 Then
                        RIG = RIG - 1
                        COLx = 0
                        x0 = 450 * Val(COLx) 'aggiornamento delle coordinate del prossimo foglio
                        y0 = 330 * Val(RIG)
                    End If
                    Gestione_montanti_iniziopaginiziodisegno()
                    COLONNAInizio = 1
                End If
                ' The look-ahead and look-back reads moved the cursor, so it is reset to the
                ' current row.
                rigaListColCorrente = Indice3
                ColListColCorrente = 1
                Blocco = Listacolegamenti1(rigaListColCorrente, ColListColCorrente)
                ' For example, COLONNAInizio 3 gives X1 = 120 + 108 = 228, so the block lands at
                ' x0 + 228, y0 + 280.
                y1 = 280
                X1 = 120 + (36 * COLONNAInizio)
                x = x0 + X1
                y = y0 + y1
                ' Numbered transformer and generator variants share one block name and raise
                ' aggiungiblocco. Numbered lines collapse to LINEA without it.
                If UCase(Blocco) = "TRAFO1" Or UCase(Blocco) = "TRAFO2" Or UCase(Blocco) = "TRAFO3" Then
                    Blocco = "TRAFO"
                    aggiungiblocco = 1
                End If
                If UCase(Blocco) = "TRAFO" Then
                    aggiungiblocco = 1
                End If
                If UCase(Blocco) = "GEN" Then
                    aggiungiblocco = 1
                End If
                If UCase(Blocco) = "GEN1" Or UCase(Blocco) = "GEN2" Or UCase(Blocco) = "GEN3" Then
                    Blocco = "GEN"
                    aggiungiblocco = 1
                End If
                If UCase(Blocco) = "LINEA1" Or UCase(Blocco) = "LINEA2" Or UCase(Blocco) = "LINEA3" Then
                    Blocco = "LINEA"
                End If
                ' Names not starting with L, and names starting with LL, are always inserted.
                ' Other L names are inserted when they equal Linea in any case or LINEAEME, and
                ' once more if aggiungiblocco is set. Transformer and generator rows take the
                ' first branch, so the flag stays set until the next single-L row, which resets it
                ' to 0.
                If Mid(Blocco, 1, 1) <> "L" Then
                    Aggiungi_blocco_inizio()
                    If Interrompi = 1 Then Exit Sub
                Else
                    If Mid(Blocco, 1, 2) = "LL" Then
                        Aggiungi_blocco_inizio()
                        If Interrompi = 1 Then Exit Sub
                    Else
                        If Blocco = "Linea" Or UCase(Blocco) = "LINEAEME" Then
                            Aggiungi_blocco_inizio()
                        End If
                        If Interrompi = 1 Then Exit Sub
                        If aggiungiblocco = 1 Then
                            Aggiungi_blocco_inizio()
                            If Interrompi = 1 Then Exit Sub
                            aggiungiblocco = Nothing
                        End If
                    End If
                End If
                'parte Rielaborare Fe
                If UCase(Blocco) = "CONG" And Mid(linea_precedente, 1, 1) = "L" Then ' se il blocco in elaborazione è CONG 
                    '(teleruttore di alimentazione del montante) e il blocco precedente è una LINEA 
                    Indice3 = Indice3 + 1 'allora si salta il blocco successivo poichè corrisponde al CONG (le icone CONG e LINEA sono unite senza spazio)
                End If
            Next Indice3
            ' After the loop, Colonna keeps the last column reached and X1 returns to its base
            ' offset of 120.
            Colonna = COLONNAInizio
            X1 = 120
        End If
    End Sub
End Class
End Namespace

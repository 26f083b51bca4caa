' Converts a line-based input file into a CAD drawing in two passes. Premoelabora sends lines
' before the first "..endpln" marker to PRJD1 and the rest to PLNT1. These store each drawing as a
' List1 string of the form carpentry%module$key=value, store title values in list as value|tag,
' and keep side data in lstAttributes, lstAttributesX and newExportData. ELABORA_Dati1 then opens
' a base drawing and replays List1 in order, tracking three origins: X0bt/Y0bt for carpentry
' blocks, X1bt/Y1bt for general blocks and X2bt/Y2bt for modular blocks. Each inserted block's
' PUNTO0 attribute moves the origin one level down, and l=, h=, h1= and passi= entries shift the
' origins between inserts. It then adds height, project and title blocks, purges, arranges sheets,
' saves and optionally plots, stopping early whenever Bloccoesistente or CreaSelezione1 sets
' Interrompi.
Imports soltaRa

Namespace NordeZo
Partial Friend Class Frm_BT

    ''' <summary>
    ''' Ties a List1 entry to a relative offset. PLNT1 stores the file's x= and y= values divided by
    ''' 1000, and Aggiungi_bloccoMODULARE adds x to lastPiastraX and subtracts y from lastPiastraY
    ''' to place that entry's block.
    ''' </summary>
    Private Class newExport
        Public List1Index As Integer 'indice in lista1 della porzione di colonnina o quadro da inserire
        Public x As Double
        Public y As Double 'posizione relativa
        Public Sub New(ByVal id As Integer, ByVal xx As Double, ByVal yy As Double)
            x = xx
            y = yy
            List1Index = id
        End Sub
    End Class

    ''' <summary>
    ''' Filled by PLNT1 only while the file's newExport flag is "1", cleared at the start of each
    ''' Premoelabora run and searched by findNewExportData.
    ''' </summary>
    Dim newExportData As New List(Of newExport) 'contiene le coordinate degli oggetti da creare
    ''' <summary>
    ''' Insertion point of the most recent block placed by Aggiungi_bloccoGEN. Modular blocks that
    ''' have a newExportData record are positioned relative to it instead of to X2bt/Y2bt.
    ''' </summary>
    Dim lastPiastraX As Double
    Dim lastPiastraY As Double

    ''' <summary>
    ''' Linear scan that returns the position in newExportData of the first record whose List1Index
    ''' equals idList1, or -1 if none does. With records for indices 4 and 9, asking for 9 returns 1
    ''' and asking for 5 returns -1.
    ''' </summary>
    Public Function findNewExportData(ByVal idList1 As Integer) As Integer
        'cerca le coordinate del pezzo x/lista1 idList1
        Dim idx As Integer = -1
        Dim ndata As Frm_BT.newExport
        Dim c As Integer = 0
        For Each ndata In newExportData
            If ndata.List1Index = idList1 Then
                idx = c : Exit For
            End If
            c += 1
        Next
        Return idx

    End Function
    Dim LivelloUsato(6) As Boolean
    ''' <summary>
    ''' Handles header lines before the first "..endpln" marker. Each key is found with InStr
    ''' anywhere in the line, and the value is everything after the first "=". ref and desc become
    ''' value|tag entries in list that later fill attributes tagged NOME-QUADRO1 and NOME-QUADRO2.
    ''' The QUADRO_ sizes feed insertAttDimBox in INSERISCI_BLOCCOPROG. A line that matches several
    ''' keys is handled by each of them.
    ''' </summary>
    Public Sub PRJD1(ByRef LineaInput As String)
        Dim IstruzioneOK As Boolean = True

        If InStr(LineaInput, "ref=") <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO1")
        End If
        If InStr(LineaInput, "desc=") <> 0 Then
            list.Items.Add(Mid(LineaInput, InStr(LineaInput, "=") + 1) & "|NOME-QUADRO2")
        End If
        If InStr(LineaInput, "QUADRO_H=") <> 0 Then
            g_AttDimBox_H = Mid(LineaInput, InStr(LineaInput, "=") + 1)
        End If
        If InStr(LineaInput, "QUADRO_L=") <> 0 Then
            g_AttDimBox_W = Mid(LineaInput, InStr(LineaInput, "=") + 1)
        End If
        If InStr(LineaInput, "QUADRO_P=") <> 0 Then
            g_AttDimBox_D = Mid(LineaInput, InStr(LineaInput, "=") + 1)
        End If
    End Sub

    ''' <summary>
    ''' Handles each line from the first "..endpln" marker on, turning it into encoded List1
    ''' entries, attribute records and newExportData records. The checks are independent, so one
    ''' line can trigger several of them. Most use InStr, so a key matches anywhere in the line. The
    ''' Static locals keep the last x=, y= and newExport values from one line to the next.
    ''' </summary>
    Public Sub PLNT1(ByRef LineaInput As String)

        'Attributi HVA  10/07/12
        Static ValoreY1 As Double
        Static ValoreX As Double
        Static newExport As String = "0"
        ' A ".car" line opens a new carpentry. It clears the module counter and the width latch so
        ' that the next l= value is recorded for it.
        If InStr(LineaInput, ".car") <> 0 Then
            CARPENTERIA = CARPENTERIA + 1
            BLOCCOMOD = 0
            LARG_CARP = 0
            Progressione_barra = Progressione_barra + 1
        End If

        ' Noh is 1 between ".for" and "..endfor", and the module-height branch below requires it
        ' to be 0.
        If InStr(LineaInput, ".for") <> 0 Then Noh = 1
        If InStr(LineaInput, "..endfor") <> 0 Then Noh = 0

        ' ProgressivoY counts y steps, and a value one above it sets PosizioneY so the next h=
        ' line inserts an h1 entry. Example: with ProgressivoY 1, "y=2" gives valoreYsot 1,
        ' ProgressivoY 2 and PosizioneY 1, while a later "y=4" changes nothing.
        If InStr(LineaInput, "y=") <> 0 Then
            valoreY = CDbl(Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
            If valoreY = 1 And Not (ProgressivoY = 1) Then ' SE è il primo step che fa
                ProgressivoY = 1
                PosizioneY = 1
            Else
                valoreYsot = valoreY - ProgressivoY
                If valoreYsot = 1 Then 'Se è il successivo per forza il messaggio è cambiato e si riparte da 1
                    ProgressivoY = ProgressivoY + 1
                    PosizioneY = 1
                End If
            End If
        End If

        ' Unlike the InStr check above, these two checks need the key at the start of the line.
        ' The raw values are divided by 1000 only when a newExportData record is made.
        If LineaInput.StartsWith("x=", StringComparison.Ordinal) Then
            ValoreX = CDbl(Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
        End If
        If LineaInput.StartsWith("y=", StringComparison.Ordinal) Then
            ValoreY1 = CDbl(Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
        End If

        If InStr(LineaInput, "newExport=") <> 0 Then newExport = Mid(LineaInput, (InStr(LineaInput, "=")) + 1)

        ' A ".ufu" line opens the next module, so the entries that follow carry the incremented
        ' BLOCCOMOD.
        If InStr(LineaInput, ".ufu") <> 0 Then
            BLOCCOMOD = BLOCCOMOD + 1
            ALT_BLOCCO = 0
        End If

        ' A single drawing becomes "C%M$dwg=name". With CARPENTERIA 2, BLOCCOMOD 3 and "dwg=ABC"
        ' the entry is "2%3$dwg=ABC", and LastValidDwg keeps its index for the *_DWG attribute
        ' lines that follow. A value containing "$" names several drawings and is split by
        ' ScomponiDWG.
        If InStr(LineaInput, "dwg=") <> 0 And Not (LineaInput = "dwg=") Then
            If InStr(LineaInput, "$") = 0 Then
                List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$dwg=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
                Progressione_barra = Progressione_barra + 1
                LastValidDwg = List1.Items.Count - 1   '13-12-2011
            Else
                Ignora_passi = 1
                ScomponiDWG(LineaInput)
            End If ' InStr(LineaInput, "$") = 0

        End If

        ' cpm= and cpv= values are stored under the dwg= key, so ELABORA_Dati1 inserts them like
        ' drawings, but they do not move LastValidDwg.
        If InStr(LineaInput, "cpm=") <> 0 And Not (LineaInput = "cpm=") Then
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$dwg=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
            Progressione_barra = Progressione_barra + 1
        End If
        If InStr(LineaInput, "cpv=") <> 0 And Not (LineaInput = "cpv=") Then
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$dwg=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
            Progressione_barra = Progressione_barra + 1
        End If
        ' LARG_CARP latches after the first width, so only one l= entry is stored per carpentry
        ' until the next .car line clears it.
        If InStr(LineaInput, "l=") <> 0 And LARG_CARP = 0 Then

            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$l=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
            LARG_CARP = 1
        End If

        ' A module height is stored only when the line starts with h=, a width has been recorded,
        ' a module is open and the line is outside a .for section.
        If InStr(LineaInput, "h=") = 1 And (LARG_CARP = 1) And (BLOCCOMOD <> 0) And Noh = 0 Then
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$h=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))

        End If


        ' With List1 holding 10 items, the h1 entry goes to index 8, ahead of the last two items.
        ' Its module field is always 0, and ELABORA_Dati1 uses it to start a new row of
        ' carpentries.
        If InStr(LineaInput, "h=") = 1 And (LARG_CARP = 1) And (PosizioneY = 1) Then

            List1.Items.Insert(List1.Items.Count - 2, CARPENTERIA & "%" & "0" & "$h1=" & Mid(LineaInput, (InStr(LineaInput, "=")) + 1))
            PosizioneY = 0
        End If

        ' Prev_Y0bt at -1 means the first row's bottom is not yet known. The h1 step just above
        ' clears PosizioneY, so the same h= line can set it here: h=40000 gives 270 - 40 = 230.
        ' The string is converted implicitly before the division.
        If Prev_Y0bt = -1 Then
            If InStr(LineaInput, "h=") = 1 And (LARG_CARP = 1) And (PosizioneY = 0) Then
                Prev_Y0bt = 270 - (Mid(LineaInput, (InStr(LineaInput, "=")) + 1)) / 1000
            End If
        End If


        If InStr(LineaInput, "emf=") <> 0 Then
            Me.LastValidDwgX = New List(Of Integer)

            ' LineaInput is ByRef, so dropping the first four characters ("emf=" when the line
            ' starts with it) affects both the checks below and the caller's variable.
            LineaInput = Mid(LineaInput, 5)

            If InStr(LineaInput, "$") = 0 Then
                For Indice = 1 To Righe_file

                    ' With the prefix gone, InStr for "=" returns 0 when the name has no "=", and
                    ' Mid from position 1 then yields the whole name. The name is compared
                    ' case-insensitively with column 0 of rows 1 to Righe_file. Only the first
                    ' matching row is used, and an unmatched name adds nothing.
                    If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Mid(LineaInput, (InStr(LineaInput, "=")) + 1)) Then

                        Dim ins As String = CARPENTERIA & "%" & BLOCCOMOD & "$dwX=" & Trim(FILE_emf_dwg(Indice, 1))
                        List1.Items.Add(ins)

                        ' Example: x=1500 and y=300 earlier in the file give a record of (1.5,
                        ' 0.3) for the index of the dwX entry just added.
                        If newExport = "1" Then
                            newExportData.Add(New newExport(List1.Items.Count - 1, ValoreX / 1000, ValoreY1 / 1000))
                        End If

                        Progressione_barra = Progressione_barra + 1
                        Exit For
                    End If
                Next
            Else
                Ignora_passi = 1
                Me.LastValidDwgX = New List(Of Integer)
                ScomponiEmf(LineaInput)
            End If
        End If


        ' A split dwg= or emf= line sets Ignora_passi, so exactly one following passi= line is
        ' dropped and the flag is cleared. ScomponiEmf has already written passi entries taken
        ' from its lookup table.
        If InStr(LineaInput, "passi=") <> 0 Then
            If Ignora_passi = 0 Then
                List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & LineaInput)
            Else
                Ignora_passi = 0
            End If
        End If

        ' These attributes are keyed to LastValidDwg, the List1 index of the last single dwg=
        ' entry (-1 before any). Aggiungi_bloccoGEN compares it with the index of the entry it
        ' inserts. A bare key with no value, such as "TIPO_DWG=", is skipped.
        If InStr(LineaInput, "ESECUZIONE_DWG=") <> 0 And Not (LineaInput = "ESECUZIONE_DWG=") Then
            lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "ESECUZ."})
        End If
        If InStr(LineaInput, "MANOVRA_DWG=") <> 0 And Not (LineaInput = "MANOVRA_DWG=") Then
            lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "MANOVRA"})
        End If
        If InStr(LineaInput, "TIPO_DWG=") <> 0 And Not (LineaInput = "TIPO_DWG=") Then
            lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "TIPO"})
        End If
        If InStr(LineaInput, "POLI_DWG=") <> 0 And Not (LineaInput = "POLI_DWG=") Then
            lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "POLI"})
        End If
        ' SIGLA_DWG first adds one N.APP attribute for LastValidDwg. It then either copies the
        ' value to every dwX index waiting in LastValidDwgX and empties that list, so a later
        ' SIGLA_DWG cannot reuse them, or adds a second N.APP entry for LastValidDwg.
        If InStr(LineaInput, "SIGLA_DWG=") <> 0 And Not (LineaInput = "SIGLA_DWG=") Then
            lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "N.APP"})
            If InStr(LineaInput, "SIGLA_DWG=") <> 0 And Not (LineaInput = "SIGLA_DWG=") Then
                If Me.LastValidDwgX.Count > 0 Then
                    For Each val As Integer In Me.LastValidDwgX
                        lstAttributesX.Add(New clAttribute With {.IdDwg = val, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "N.APP"})
                    Next
                    Me.LastValidDwgX = New List(Of Integer)
                Else
                    lstAttributes.Add(New clAttribute With {.IdDwg = LastValidDwg, .AttValue = Mid(LineaInput, (InStr(LineaInput, "=")) + 1), .AttName = "N.APP"})

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits a "$"-separated list of names recursively: the part before the first "$" is handled,
    ''' and the rest goes to a new call, until a part without "$" reaches the Else branch. Each name
    ''' is looked up in column 0 of FILE_emf_dwg. Column 1 of the matching row must itself hold
    ''' drawing$steps, because Mid with a length of -1 raises an error when it has no "$". A match
    ''' emits a dwX= entry, records its index in LastValidDwgX and then emits a passi= entry.
    ''' </summary>
    Public Sub ScomponiEmf(ByRef EMFline As String)

        If InStr(EMFline, "$") <> 0 Then
            Stringa_emf = Mid(EMFline, 1, InStr(EMFline, "$") - 1)
            Stringa_emftot = Mid(EMFline, InStr(EMFline, "$") + 1)
            For Indice = 1 To Righe_file
                If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
                    List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$dwX=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
                    Me.LastValidDwgX.Add(List1.Items.Count - 1)
                    List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$passi=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
                    Progressione_barra = Progressione_barra + 1
                    Exit For
                End If
            Next
            ' Stringa_emf and Stringa_emftot are shared fields that the nested call overwrites, so
            ' the lookup finishes before recursing. Example: "A$B" handles A here, then the nested
            ' call handles B.
            ScomponiEmf(Stringa_emftot)
        Else
            Stringa_emf = EMFline
            For Indice = 1 To Righe_file
                If UCase(FILE_emf_dwg(Indice, 0)) = UCase(Stringa_emf) Then
                    List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$dwX=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), 1, InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") - 1))
                    Me.LastValidDwgX.Add(List1.Items.Count - 1)
                    List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$passi=" & Mid(Trim(FILE_emf_dwg(Indice, 1)), InStr(Trim(FILE_emf_dwg(Indice, 1)), "$") + 1))
                    Progressione_barra = Progressione_barra + 1
                    Exit For
                End If
            Next
        End If
        Ignora_passi = 1
    End Sub

    ''' <summary>
    ''' Appends every part of a "$"-separated line that is followed by a "$", recursing on the
    ''' remainder; a final part with nothing after it adds nothing. Parts are appended as they
    ''' stand, so only the first keeps the original "dwg=" key. "dwg=A$B$" yields "dwg=A" and "B",
    ''' while "dwg=A$B" yields only "dwg=A".
    ''' </summary>
    Public Sub ScomponiDWG(ByRef DWGline As String)

        If InStr(DWGline, "$") <> 0 Then
            Stringa_DWG = Mid(DWGline, 1, InStr(DWGline, "$") - 1)
            Stringa_DWGtot = Mid(DWGline, InStr(DWGline, "$") + 1)
            List1.Items.Add(CARPENTERIA & "%" & BLOCCOMOD & "$" & Stringa_DWG)
            Progressione_barra = Progressione_barra + 1
            If Not (Stringa_DWGtot = "") Then
                ScomponiDWG(Stringa_DWGtot)
            End If
        End If
        Ignora_passi = 1
    End Sub

    ''' <summary>
    ''' Writes valore into the first attribute of Blocco whose tag equals Etichetta, then updates
    ''' it; an empty Etichetta never matches. Blocco is late-bound, and any exception is logged and
    ''' swallowed, so one failed write does not stop the caller's loop over list. Quanti_att is not
    ''' read.
    ''' </summary>
    Public Sub ImpostaAttributi1(ByRef valore As String, ByRef Etichetta As String, ByRef Blocco As Object, ByRef Quanti_att As Short)

        '14-08-12 Compatibile 3D Non compatibile 
        'Gestisce le liste

        clUtility.AddLogLine("ImpostaAttributi1 - init...", False)

        Dim Dimenticoio As SeldeVia.Attributes

        ' The same point is used for both ends of Move, so the displacement applied after the text
        ' change has zero length.
        Dim myPoint As SeldeVia.Point = ObjIntellicad.Library.CreatePoint(0, 0)
        myPoint.x = 0
        myPoint.y = 0
        myPoint.z = 0

        Try
            If Blocco.HasAttributes Then
                clUtility.AddLogLine("ImpostaAttributi1 - hasAtt...", False)
                If Blocco.GetAttributes.Count > 0 Then
                    clUtility.AddLogLine("ImpostaAttributi1 - getatt...", False)
                    For Indice1 As Short = 1 To Blocco.GetAttributes.Count

                        clUtility.AddLogLine("ImpostaAttributi1 - for...", False)

                        ' Attribute collections are indexed here from 1 up to Count.
                        If (Blocco.GetAttributes(Indice1).TagString = Etichetta) And Not (Etichetta = "") Then
                            clUtility.AddLogLine("ImpostaAttributi1 - tagstring...", False)
                            Blocco.GetAttributes(Indice1).TextString = valore
                            clUtility.AddLogLine("ImpostaAttributi1 - value...", False)
                            Blocco.GetAttributes(Indice1).Update()
                            clUtility.AddLogLine("ImpostaAttributi1 - update...", False)
                            Blocco.GetAttributes(Indice1).Move(myPoint, myPoint)

                            clUtility.AddLogLine("ImpostaAttributi1 - getatt move...", False)
                            Exit For
                        End If
                    Next
                End If
                Dimenticoio = Nothing


            End If


        Catch ex As Exception

            clUtility.AddLogLine("ImpostaAttributi1 - error:" & ex.Message, False)

        End Try

        clUtility.AddLogLine("ImpostaAttributi1 - end...", False)

    End Sub

    ''' <summary>
    ''' Dir returns an empty string when no file matches BlkName. Interrompi is cleared first so
    ''' that it reflects only this check, and every caller tests it immediately afterwards. A
    ''' missing file is also shown to the user, flagged in erroririscontrati and written to the
    ''' error log with the input file name.
    ''' </summary>
    Public Sub Bloccoesistente(ByRef BlkName As String)
        'Elimina errori durante l'inserimento di un blocco non esistente
        Dim BL As String, objUtil As New clUtility
        BL = Dir(BlkName)

        clUtility.AddLogLine("Bloccoesistente - verifica file...", False)

        Interrompi = 0
        If BL = "" Then
            clUtility.AddLogLine("Bloccoesistente - non trovato...", False)
            MsgBox(objUtil.GetResourceString("MissingBlockExit", BlkName))
            Interrompi = 1
            erroririscontrati = 1 '17-08-2011
            scrivologerrrorielab("Manca blocco " & BlkName & " rielaborare file:" & nomef) '09-03-2012
        End If

        clUtility.AddLogLine("Bloccoesistente - fine...", False)

    End Sub


    Public Sub ELABORA_Dati1(ByRef objPdf As clPdf) ' Elaborazione nome file

        Dim LINEA1 As String
        Dim x1 As String
        Dim valore As String

        Dim objUtil As New clUtility


        X = 0
        Y = 0


        If FrmInizio.CheckCarpAlt.Checked Then
            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\EmptyModel.dwg")
        Else
            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\Frqbt.dwg")
        End If
        Bloccoesistente(BlkName)

        If Interrompi = 1 Then Exit Sub

        clUtility.AddLogLine("elabora_dati - open...", False)

        ObjIntellicad.Documents.Open((BlkName))

        clUtility.AddLogLine("elabora_dati - open end...", False)
        ' Pages sit side by side in 450-unit columns: page n starts at X00 = 450 * (n - 1), so
        ' page 3 starts at 900.
        Pag_corrente = 1
        ColX = Pag_corrente - 1
        X00 = 450 * Val(ColX)
        CARPENTERIA = 0
        BLOCCOMOD = 0


        Dim I As Short
        Dim CarpCorr As Short
        Dim BloccoModCorr As Short
        Dim b As Short = 0
        IncrementaY = 0
        Cambia_pag = 0

        clUtility.AddLogLine("elabora_dati - for...", False)

        ' Trace of the branches below: "1%0$dwg=..." differs from CARPENTERIA 0, so the carpentry
        ' branch inserts it and sets CARPENTERIA to 1. "1%1$dwg=..." then differs only in module
        ' and goes to Aggiungi_bloccoGEN. A further "1%1$dwg=..." matches both and, outside
        ' modular mode, is placed by Aggiungi_bloccoMODULARE.
        For I = 0 To List1.Items.Count - 1

            If InStr(List1.Items(I), "dwg=") <> 0 Then
                LINEA1 = List1.Items(I)

                ' Example "2%3$dwg=ABC": CarpCorr 2, BloccoModCorr 3, x1 "dwg=ABC", and the block
                ' path ends in \BLOCCHI\ABC.DWG. The numeric fields are converted implicitly to
                ' Short.
                CarpCorr = Mid(List1.Items(I), 1, InStr(List1.Items(I), "%") - 1)
                x1 = Mid(List1.Items(I), InStr(List1.Items(I), "%") + 1)
                BloccoModCorr = Mid(x1, 1, InStr(x1, "$") - 1)

                x1 = Mid(List1.Items(I), InStr(List1.Items(I), "$") + 1)

                If BloccoModCorr = BLOCCOMOD And CarpCorr = CARPENTERIA And (INSERIMENTO_MODULARE = 0) Then
                    Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(x1, InStr(x1, "=") + 1) & ".DWG")
                    Bloccoesistente(Blocco)
                    If Interrompi = 1 Then Exit Sub
                    Aggiungi_bloccoMODULARE(I)
                End If


                If Not (CarpCorr = CARPENTERIA) Then
                    If FrmInizio.CheckCarpAlt.Checked Then
                        Cambia_pag = 0
                    Else
                        ' Cambia_pag is set by a width entry after its carpentry was placed. So
                        ' the carpentry that overflowed stays on its page, and the next one starts
                        ' at 105, 270 in the next column. In alternate mode no page break is ever
                        ' made.
                        If Cambia_pag = 1 Then
                            Pag_corrente = Pag_corrente + 1
                            ColX = Pag_corrente - 1
                            X00 = 450 * Val(ColX)
                            X0bt = X00 + 105
                            Y0bt = 270
                            X1bt = X00 + 105
                            Y1bt = 270
                            X2bt = X00 + 105
                            Y2bt = 270
                            Cambia_pag = 0
                        End If
                    End If
                    b = 1
                    ' The last carpentry whose text contains one of these markers decides which
                    ' single height block is added after the loop.
                    If InStr(UCase(x1), "PDX") <> 0 Then
                        Bloccoaltezza = 1
                        tipoBloccoaltezza = 1
                    ElseIf InStr(UCase(x1), "PBP") <> 0 Then
                        Bloccoaltezza = 1
                        tipoBloccoaltezza = 2
                    ElseIf InStr(UCase(x1), "GK27") <> 0 Then
                        Bloccoaltezza = 1
                        tipoBloccoaltezza = 3
                    ElseIf InStr(UCase(x1), "GK33") <> 0 Then
                        Bloccoaltezza = 1
                        tipoBloccoaltezza = 4
                    End If

                    ' The block goes in at the current X0bt/Y0bt before CARPENTERIA is updated.
                    ' Resetting INSERIMENTO_MODULARE lets later same-module dwg= entries pass the
                    ' modular test above again.
                    Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(x1, InStr(x1, "=") + 1) & ".DWG")
                    Bloccoesistente(Blocco)
                    If Interrompi = 1 Then Exit Sub
                    Aggiungi_bloccocarp()
                    CARPENTERIA = CarpCorr
                    BLOCCOMOD = 0
                    INSERIMENTO_MODULARE = 0
                End If

                ' A new module within the current carpentry: its block goes at X1bt/Y1bt with its
                ' file attributes, and CercaAttributiMOD then sets X2bt/Y2bt and may turn modular
                ' mode on.
                If Not (BloccoModCorr = BLOCCOMOD) And CarpCorr = CARPENTERIA Then
                    IncrementaY = 1 'Aggiorna le Y 20-10-2011
                    Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(x1, InStr(x1, "=") + 1) & ".DWG")
                    Bloccoesistente(Blocco)
                    If Interrompi = 1 Then Exit Sub
                    Aggiungi_bloccoGEN(I)
                    BLOCCOMOD = BloccoModCorr
                End If

            ElseIf InStr(List1.Items(I), "l=") <> 0 And (INSERIMENTO_MODULARE = 0) Then 'Calcola le Y0bt per i moduali modulari 30-11-2011
                ' A carpentry width moves X0bt right by value/1000, and once X0bt is more than 319
                ' past the page start a break is requested. On page 1, 105 + 200 = 305 stays; a
                ' further l=20000 gives 325 and sets Cambia_pag.
                X0bt = X0bt + Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) / 1000
                If X0bt - X00 > 319 Then
                    Cambia_pag = 1
                End If
                b = 0
            ElseIf InStr(List1.Items(I), "l=") <> 0 And (INSERIMENTO_MODULARE = 1) Then ' Le X per i mdoluli modulari
                ' In modular mode, widths advance only the modular origin X2bt.
                X2bt = X2bt + Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) / 1000
            ElseIf InStr(List1.Items(I), "h=") <> 0 Then 'Calcola le X per tutto il resto
                ' "h1=" entries do not contain "h=", so they reach their own branch below. Heights
                ' move the general origin down: Y1bt 250 with h=30000 becomes 220. hxx is an
                ' Integer, so its value is rounded when stored.
                Y1bt = Y1bt - Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) / 1000

                'Attributi HVA  10/07/2012
                hxx = Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) / 1000

                IncrementaY = 0
            ElseIf InStr(List1.Items(I), "h1=") <> 0 Then
                ' Starts a new row of carpentries: Y0bt takes the bottom saved so far, Prev_Y0bt
                ' drops by this row's height, and X0bt returns to the page's left margin.
                ' Prev_Y0bt 230 with h1=50000 gives Y0bt 230 and Prev_Y0bt 180.
                Y0bt = Prev_Y0bt
                Prev_Y0bt = Y0bt - Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) / 1000
                X0bt = X00 + 105
            ElseIf InStr(List1.Items(I), "passi=") <> 0 Then
                ' Each step moves the modular origin by 0.9, so passi=4 adds 3.6 to X2bt.
                X2bt = X2bt + Mid(List1.Items(I), InStr(List1.Items(I), "=") + 1) * 0.9
            ElseIf InStr(List1.Items(I), "dwX=") <> 0 Then
                LINEA1 = List1.Items(I)
                CarpCorr = Mid(List1.Items(I), 1, InStr(List1.Items(I), "%") - 1)
                x1 = Mid(List1.Items(I), InStr(List1.Items(I), "%") + 1)
                BloccoModCorr = Mid(x1, 1, InStr(x1, "$") - 1)
                x1 = Mid(List1.Items(I), InStr(List1.Items(I), "$") + 1)
                Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\BLOCCHI\" & Mid(x1, InStr(x1, "=") + 1) & ".DWG")
                Bloccoesistente(Blocco)
                If Interrompi = 1 Then Exit Sub
                Aggiungi_bloccoMODULARE(I)
            End If
        Next

        clUtility.AddLogLine("elabora_dati - for end...", False)

        ' Only one kind of height block is added, and Aggiungi_bloccoAltezza repeats it on every
        ' page up to Pag_corrente. The flag is cleared afterwards.
        If Bloccoaltezza = 1 Then
            If tipoBloccoaltezza = 1 Then
                Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\paltez.dwg")
            ElseIf tipoBloccoaltezza = 2 Then
                Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\pbalt.dwg")

            ElseIf tipoBloccoaltezza = 3 Then
                Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\hgk27.dwg")
            ElseIf tipoBloccoaltezza = 4 Then
                Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\hgk33.dwg")
            End If
            Bloccoesistente(Blocco)

            clUtility.AddLogLine("elabora_dati - check blocco...", False)

            If Interrompi = 1 Then Exit Sub

            clUtility.AddLogLine("elabora_dati - blocco altezza...", False)
            Aggiungi_bloccoAltezza()
            Bloccoaltezza = 0
        End If

        'Visualizza numero di pagina corrente

        clUtility.AddLogLine("elabora_dati - add page_corrente...", False)
        ' The page count and the saved file name are added to list as value|tag pairs before the
        ' project and title blocks below read list to fill their attributes.
        list.Items.Add(Pag_corrente & "|DI")
        list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|FILE") '06-10-2011

        valore = "0"

        ' Resets to the first column, so the project block goes at X00 = 0, Y00 = 330.
        I = -1
        ColX = 0
        X00 = 450 * Val(ColX)
        Y00 = 417 - 87

        clUtility.AddLogLine("elabora_dati - INSERISCI_BLOCCOPROG...", False)
        INSERISCI_BLOCCOPROG()
        If Interrompi = 1 Then Exit Sub
        ColX = 0
        X00 = 450 * Val(ColX)

        clUtility.AddLogLine("elabora_dati - INSERISCI_BLOCCOtav_bt...", False)
        ' In alternate mode no title block is inserted, but the drawing language is still set.
        If FrmInizio.CheckCarpAlt.Checked = False Then
            INSERISCI_BLOCCOtav_bt()
        Else
            clUtility.setLanguage(ObjIntellicad.ActiveDocument, g_dwgLanguage)
        End If
        If Interrompi = 1 Then Exit Sub

        clUtility.AddLogLine("elabora_dati - purge...", False)
        ' PurgeAll removes definitions left unused after all the inserts, and ATTDIA is then set
        ' to 1 in the drawing that will be saved.
        ObjIntellicad.ActiveDocument.PurgeAll()
        clUtility.AddLogLine("elabora_dati - purge end...", False)
        ObjIntellicad.ActiveDocument.SetVariable("ATTDIA", 1)

        Dim intialFileNamePattern As SheetManagerType

        Dim isLastPage As Boolean

        If Fine_elaborazione = 1 Then
            isLastPage = True
        Else
            isLastPage = False
        End If

        If FrmInizio.CheckCarpAlt.Checked Then
            intialFileNamePattern = SheetManagerType.BtAlt
        Else
            intialFileNamePattern = SheetManagerType.Bt
        End If

        clUtility.AddLogLine("elabora_dati - sheetsmanager...", False)

        ' The sheets manager receives the selection of inserted blocks from FrmInizio, and
        ' isLastPage follows Fine_elaborazione.
        Dim objSheetsMan As New clSheetsManager(ObjIntellicad, FrmInizio.CreaGruppoSelezioneBlocchi(), intialFileNamePattern, g_currentDwgIsSubProject, isLastPage, 0)

        ' Only when getAlriTixMajorVersion reports 5 are empty sheets erased, the rest compacted
        ' and numbered from g_dwgLastSheetNumber + 1. The last number is kept so the next file
        ' continues the sequence, and a False result shows a message instead.
        If objUtil.getAlriTixMajorVersion(PercorsoPath) = 5 Then 'PelvoDex
            objSheetsMan.eraseEmptySheets()
            objSheetsMan.compactSheets()
            If objSheetsMan.numberingSheets(g_dwgLastSheetNumber + 1) = False Then
                MsgBox("ATTFOG is missing!")
            Else
                g_dwgLastSheetNumber = objSheetsMan.lastSheetNumber
            End If
        End If

        clUtility.AddLogLine("elabora_dati - sheetsmanager end...", False)

        ' Saving comes before any PDF output, and Salvafile1 may delete the input file nomef once
        ' the drawing is saved.
        Salvafile1()

        clUtility.AddLogLine("elabora_dati - saved...", False)

        'PelvoDex and IntelliCAD : PDF
        If FrmInizio.RadioPdf.Checked Or
         FrmInizio.RadioPdf1.Checked Or
         FrmInizio.RadioPdf2.Checked Or
         FrmInizio.RadioPdf3.Checked Then

            ' PDF output uses objSheetsMan, so it is produced only when the same version check as
            ' above holds.
            clUtility.AddLogLine("elabora_dati - pdf...", False)

            'PelvoDex
            If objUtil.getAlriTixMajorVersion(PercorsoPath) = 5 Then Stampa_pdfreale_bt_V2(objPdf, objSheetsMan)

        End If

        clUtility.AddLogLine("elabora_dati - end...", False)

    End Sub

    ''' <summary>
    ''' pt is True for the RadioPdf2 and RadioPdf3 choices and is passed to plotSheets_Callback with
    ''' PCAD_SetWindowToPlot as the callback. The cross-pointer layers follow g_dwgCrossPointer only
    ''' while plotting and are switched off afterwards. The two DoEvents calls let the form process
    ''' pending messages.
    ''' </summary>
    Public Sub Stampa_pdfreale_bt_V2(ByRef objPdf As clPdf, ByRef objSheetsMan As clSheetsManager)
        Dim pt As Boolean = False

        If FrmInizio.RadioPdf3.Checked Or
      FrmInizio.RadioPdf2.Checked Then pt = True

        SetCrossPointerLayers(g_dwgCrossPointer)
        objSheetsMan.plotSheets_Callback(objPdf, pt, AddressOf PCAD_SetWindowToPlot)
        SetCrossPointerLayers(False)

        Application.DoEvents()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' In normal mode, inserts ATT_PROG_BT at (X00, Y00) and fills its attributes from list; in
    ''' alternate mode, only prepares the point (75, 15). Both modes then pass the three sizes read
    ''' by PRJD1 to insertAttDimBox, with pt still Nothing in normal mode. A missing ATT_PROG_BT
    ''' file returns before the dimension box is inserted.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOPROG()
        Dim objDimBox = New soltaRa.cleXteemDimBox(ObjIntellicad, PercorsoPath)
        Dim pt As SeldeVia.Point = Nothing

        If FrmInizio.CheckCarpAlt.Checked = False Then 'Tecnologia

            X = X00
            Y = Y00

            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - init...", False)

            insPt = ObjIntellicad.Library.CreatePoint(X, Y)

            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - createpoint...", False)

            BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_PROG_BT.dwg")
            Bloccoesistente(BlkName)

            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - interrompi?...", False)

            If Interrompi = 1 Then Exit Sub

            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - activeDoc...", False)

            Documento = ObjIntellicad.ActiveDocument


            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - isnert...", False)

            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - for...", False)

            ' Each list entry is split at "|" into the value and tag arrays by position, and an
            ' entry without "|" reuses whatever those arrays already hold at that index. When a
            ' tag appears twice, the later write wins, because ImpostaAttributi1 always targets
            ' the first attribute with that tag.
            For Indice = 0 To list.Items.Count - 1
                If InStr(list.Items(Indice), "|") <> 0 Then
                    valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                    Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
                End If
                valx = valore(Indice)
                eticx = Etichetta(Indice)

                clUtility.AddLogLine("INSERISCI_BLOCCOPROG - imposta...", False)

                ImpostaAttributi1(valx, eticx, blockRefObj, Indice)

                clUtility.AddLogLine("INSERISCI_BLOCCOPROG - endfor...", False)

            Next


            clUtility.AddLogLine("INSERISCI_BLOCCOPROG - end...", False)
        Else
            'SOLO 3D
            pt = New SeldeVia.Point
            pt.x = 75
            pt.y = 14 + 1
        End If
        objDimBox.insertAttDimBox(pt, g_AttDimBox_H, g_AttDimBox_W, g_AttDimBox_D)


    End Sub
    ''' <summary>
    ''' Inserts the ATT_tav_bt title block at (X00, 0), fills it from list as INSERISCI_BLOCCOPROG
    ''' does, adds the optional logo and sets the drawing language. A missing block file returns
    ''' before the language is set.
    ''' </summary>
    Public Sub INSERISCI_BLOCCOtav_bt()
        X = X00
        Y = 0
        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- init...", False)

        insPt = ObjIntellicad.Library.CreatePoint(X, Y)

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- createPoint...", False)

        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\ATT_tav_bt.dwg")


        Bloccoesistente(BlkName)

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- bloccoesistente...", False)

        If Interrompi = 1 Then Exit Sub

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- activedo...", False)

        Documento = ObjIntellicad.ActiveDocument


        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- isnert...", False)

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- for...", False)

        For Indice = 0 To list.Items.Count - 1
            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- for in...", False)
            If InStr(list.Items(Indice), "|") <> 0 Then
                valore(Indice) = Mid(list.Items(Indice), 1, InStr(list.Items(Indice), "|") - 1)
                Etichetta(Indice) = Mid(list.Items(Indice), InStr(list.Items(Indice), "|") + 1)
            End If
            valx = valore(Indice)
            eticx = Etichetta(Indice)

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- impostaAtt...", False)

            ImpostaAttributi1(valx, eticx, blockRefObj, Indice)

        Next

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- out for...", False)
        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- arrayrect...", False)

        ' Makes one row of five copies 450 units apart, matching the page column width, so pages 1
        ' to 5 each get a title block.
        blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- update...", False)


        ' The logo sits 11 right of the page start and 13 up. Its file is checked even when
        ' ChkLogo is off, so a missing logo file stops the run either way.
        X = X00 + 11
        Y = 19 - 6

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- createPoint2...", False)

        insPt = ObjIntellicad.Library.CreatePoint(X, Y)

        BlkName = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\blocchi\__LOGO_PERS__.dwg")
        Bloccoesistente(BlkName)

        If Interrompi = 1 Then Exit Sub

        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- activedoc...", False)

        Documento = ObjIntellicad.ActiveDocument
        If FrmInizio.ChkLogo.Checked Then

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- in if...", False)

            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- isnert...", False)

            blockRefObj.ArrayRectangular(1, 5, 1, 0, 450, 2)

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- arr1...", False)

            ' This second array applies to the original reference only. It adds one copy 330 units
            ' away in Y, not one for each of the four copies made just before.
            blockRefObj.ArrayRectangular(2, 1, 1, 330, 0, 2)

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- arr2...", False)

            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- update...", False)
            SpegniLayer("CARTIGLIO_LOGO", False) ' 25/05/12 Funzione che spegne leayer indesiderati
            clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- spegnilayer...", False)
        End If


        clUtility.AddLogLine("INSERISCI_BLOCCOtav_bt- end...", False)
        clUtility.setLanguage(Documento, g_dwgLanguage)
    End Sub

    ''' <summary>
    ''' Closes the active drawing without saving and quits ObjIntellicad.
    ''' </summary>
    Public Sub Disabilita_IntelliCAD3()
        ObjIntellicad.ActiveDocument.Close(False)
        ObjIntellicad.Quit()
    End Sub

    ''' <summary>
    ''' Selects block references on layer TESTATA that carry attributes, using DXF group codes 0
    ''' (entity type), 8 (layer) and 66 (attributes-follow flag). Exactly one match is returned.
    ''' None or several show a message, set Interrompi and erroririscontrati, log the input file and
    ''' return Nothing. The selection set is added under the name "test" on every call.
    ''' </summary>
    Public Function CreaSelezione1()
        Dim SS As SeldeVia.SelectionSet

        Dim FiltroDxfType() As Integer
        Dim filtroDxfValue() As Object

        Dim objUtil As New clUtility

        SS = ObjIntellicad.ActiveDocument.SelectionSets.Add("test")
        ReDim FiltroDxfType(2)
        ReDim filtroDxfValue(2)
        FiltroDxfType(0) = 0
        filtroDxfValue(0) = "INSERT"

        FiltroDxfType(1) = 8
        filtroDxfValue(1) = "TESTATA"

        FiltroDxfType(2) = 66
        filtroDxfValue(2) = 1

        SS.Select(Nothing, Nothing, Nothing, FiltroDxfType, filtroDxfValue)
        If SS.Count = 1 Then
            CreaSelezione1 = SS.Item(1)
        ElseIf SS.Count = 0 Then
            MsgBox(objUtil.GetResourceString("MissingBlock"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1 '17-08-2011
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef) '09-03-2012
        Else
            MsgBox(objUtil.GetResourceString("WarningLayerTes"))
            CreaSelezione1 = Nothing
            Interrompi = 1
            erroririscontrati = 1 ' 17-08-2011
            scrivologerrrorielab("Errore generico rielaborare file:" & nomef) ' 09-03-2012
        End If

    End Function
    ''' <summary>
    ''' After a regen, saves to NomefileSALVA in format VERSIONE, then deletes the input nomef only
    ''' when the run was not interrupted, ignoring a failed delete. An earlier error jumps to L0,
    ''' which tries SaveAs once more. The block after Exit Sub is entered only through that label.
    ''' </summary>
    Public Sub Salvafile1()
        On Error GoTo L0
        If Not (NomefileSALVA = "") Then
            ObjIntellicad.ActiveDocument.Regen()
            ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Dim Elim As Boolean
            Elim = My.Computer.FileSystem.FileExists(nomef)
            If Elim = True And Interrompi = 0 Then
                On Error Resume Next
                Kill(nomef)
            End If
        End If
        Exit Sub
        If NomefileSALVA = "" Then ' un " viene inserito manualmente
L0:         ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
            Exit Sub
        End If
        INTELLICAD_ATTIVO = False
    End Sub

    ''' <summary>
    ''' Places the current carpentry block at X0bt/Y0bt, and CercaAttributi derives X1bt/Y1bt from
    ''' its PUNTO0 attribute. Errors, including those raised inside CercaAttributi, go to L0 and
    ''' only show a message, so ELABORA_Dati1 keeps going.
    ''' </summary>
    Public Sub Aggiungi_bloccocarp()
        Dim objUtil As New clUtility
        On Error GoTo L0

        X = X0bt                      'da modificare 16-08-2011
        Y = Y0bt

        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = Blocco

        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        CercaAttributi(blockRefObj)

        ProgressBarbt_Click(ProgressBarBT, New System.EventArgs())
        Exit Sub

L0:     MsgBox(objUtil.GetResourceString("ErrorInsertIn", BlkName))
    End Sub
    ''' <summary>
    ''' Places a module block at X1bt/Y1bt and remembers that point for offset-placed modular
    ''' blocks. Attributes from PLNT1 are matched by idx, the List1 index of this dwg= entry, and
    ''' copied into every tag of the same name. CercaAttributiMOD then sets X2bt/Y2bt and may switch
    ''' modular mode on.
    ''' </summary>
    Public Sub Aggiungi_bloccoGEN(ByVal idx As Integer)

        Dim objUtil As New clUtility
        On Error GoTo L0

        X = X1bt               'da modificare 16-08-2011
        Y = Y1bt
        BlkName = Blocco
        insPt = ObjIntellicad.Library.CreatePoint(X, Y)

        'SAVE LAST COORDS
        lastPiastraX = X
        lastPiastraY = Y

        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        Dim I As Integer
        Dim att As String
        For Each coordAtt As clAttribute In lstAttributes
            If coordAtt.IdDwg = idx Then
                If blockRefObj.HasAttributes Then
                    If blockRefObj.GetAttributes.Count > 0 Then
                        For I = 1 To blockRefObj.GetAttributes.Count
                            att = blockRefObj.GetAttributes(I).TagString
                            If att = coordAtt.AttName And coordAtt.AttName <> "" Then
                                blockRefObj.GetAttributes(I).TextString = coordAtt.AttValue
                            End If
                        Next
                    End If
                End If
            End If
        Next


        CercaAttributiMOD(blockRefObj)
        ProgressBarbt_Click(ProgressBarBT, New System.EventArgs())
        Exit Sub

L0:     MsgBox(objUtil.GetResourceString("ErrorInsertIn", BlkName))
    End Sub
    ''' <summary>
    ''' Inserts the chosen height block once per page: Pag_corrente 2 gives points at x 105 and 555.
    ''' Types 1 and 2 sit at y 270, types 3 and 4 at 266.3.
    ''' </summary>
    Public Sub Aggiungi_bloccoAltezza()
        Dim objUtil As New clUtility
        On Error GoTo L0

        BlkName = Blocco
        clUtility.AddLogLine("Aggiungi_bloccoAltezza - blocco altezza ...", False)
        Dim I As Short
        For I = 0 To Val(Pag_corrente - 1)
            If tipoBloccoaltezza = 2 Or (tipoBloccoaltezza = 1) Then

                X = 105 + 450 * I
                Y = 270
            Else
                X = 105 + 450 * I
                Y = 266.3

            End If
            clUtility.AddLogLine("Aggiungi_bloccoAltezza - createPoint ...", False)

            insPt = ObjIntellicad.Library.CreatePoint(X, Y)


            clUtility.AddLogLine("Aggiungi_bloccoAltezza - ActiveDoc ...", False)
            Documento = ObjIntellicad.ActiveDocument

            clUtility.AddLogLine("Aggiungi_bloccoAltezza - Insert ...", False)
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        Next

        clUtility.AddLogLine("Aggiungi_bloccoAltezza - End ...", False)
        Exit Sub

L0:     MsgBox(objUtil.GetResourceString("ErrorInsertIn", BlkName))
        clUtility.AddLogLine("Aggiungi_bloccoAltezza - Error ...", False)
    End Sub

    ''' <summary>
    ''' Inserts Blocco at the carpentry origin with no attribute handling and no progress step;
    ''' errors only show a message.
    ''' </summary>
    Public Sub Aggiungi_bloccofine()
        Dim objUtil As New clUtility

        On Error GoTo L0

        X = X0bt                                       'da modificare 16-08-2011
        Y = Y0bt


        insPt = ObjIntellicad.Library.CreatePoint(X, Y)
        BlkName = Blocco

        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        Exit Sub

L0:     MsgBox(objUtil.GetResourceString("ErrorInsertIn", BlkName))
    End Sub
    ''' <summary>
    ''' Holds the List1 indices of dwX entries from the current split emf= line while they wait for
    ''' a SIGLA_DWG value. It is emptied at each emf= line, after SIGLA_DWG uses it and at the start
    ''' of a run.
    ''' </summary>
    Private LastValidDwgX As List(Of Integer)
    ''' <summary>
    ''' The default position is the modular origin X2bt/Y2bt. If PLNT1 stored an offset for this
    ''' List1 index, the block goes relative to the last general block instead: (200, 250) with
    ''' offset (1.5, 0.3) gives (201.5, 249.7). Frm_mod.AnalyzeList1 gets the whole List1 on every
    ''' insert. Attributes come from lstAttributesX, whose indices all come from split emf= lines.
    ''' </summary>
    Public Sub Aggiungi_bloccoMODULARE(ByVal indexList1 As Integer) '11/05/12 Aggiunge il blocco Modulare

        Dim objUtil As New clUtility
        Dim XX As Double = X0bt
        Dim YY As Double = Y0bt
        On Error GoTo L0

        X = X2bt           't59 da salvare per successivo posizionamento
        Y = Y2bt
        Dim lastx As Double = lastPiastraX
        Dim lasty As Double = lastPiastraY


        'find newExportData record relative to indexList1
        'and get offset
        Dim idx As Integer = Me.findNewExportData(indexList1)
        Dim Ndata As newExport
        If idx > -1 Then
            Ndata = newExportData.Item(idx)
            X = lastx + Ndata.x
            Y = lasty - Ndata.y
        End If

        insPt = ObjIntellicad.Library.CreatePoint(X, Y)

        BlkName = Blocco

        Documento = ObjIntellicad.ActiveDocument

        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

        Frm_mod.AnalyzeList1(List1)

        Dim I As Integer
        Dim att As String
        For Each coordAtt As clAttribute In lstAttributesX
            If coordAtt.IdDwg = indexList1 Then
                If blockRefObj.HasAttributes Then
                    If blockRefObj.GetAttributes.Count > 0 Then
                        For I = 1 To blockRefObj.GetAttributes.Count
                            att = blockRefObj.GetAttributes(I).TagString
                            If att = coordAtt.AttName And coordAtt.AttName <> "" Then
                                blockRefObj.GetAttributes(I).TextString = coordAtt.AttValue
                            End If
                        Next
                    End If
                End If
            End If
        Next

        ProgressBarbt_Click(ProgressBarBT, New System.EventArgs())

        Exit Sub
L0:     MsgBox(objUtil.GetResourceString("ErrorInsertIn", BlkName))
    End Sub
    ''' <summary>
    ''' Reads the PUNTO0 text as "x:y", accepting a comma as decimal separator, and sets X1bt/Y1bt
    ''' relative to the carpentry origin. "12,5:-30" with X0bt 105 and Y0bt 270 gives 117.5 and 240.
    ''' Without PUNTO0 the values stay as they were; text without ":" raises an error that reaches
    ''' the caller's handler.
    ''' </summary>
    Public Sub CercaAttributi(ByRef Blocco As Object)

        If Blocco.HasAttributes Then
            Dim Dimenticoio As SeldeVia.Attributes
            If Blocco.GetAttributes.Count > 0 Then
                For I As Short = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(I).TagString = "PUNTO0" Then
                        Dim Tx As String = Blocco.GetAttributes(I).TextString
                        Dim tx1 As String = Mid(Tx, 1, InStr(Tx, ":") - 1)
                        Dim tx2 As String = Mid(Tx, InStr(Tx, ":") + 1)
                        tx1 = tx1.Replace(",", ".")
                        tx2 = tx2.Replace(",", ".")
                        Dim X1 As Double = Double.Parse(tx1, System.Globalization.CultureInfo.InvariantCulture)
                        Dim Y1 As Double = Double.Parse(tx2, System.Globalization.CultureInfo.InvariantCulture)
                        X1bt = X0bt + X1
                        Y1bt = Y0bt + Y1
                        Exit For
                    End If
                Next
            End If

            ObjIntellicad.ActiveDocument.Regen()

            Dimenticoio = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Parses PUNTO0 the same way, but relative to X1bt/Y1bt, giving X2bt/Y2bt. The loop does not
    ''' stop at PUNTO0, because a MODULARE tag must also be seen. It only ever sets
    ''' INSERIMENTO_MODULARE to 1; the carpentry branch of ELABORA_Dati1 sets it back to 0.
    ''' </summary>
    Public Sub CercaAttributiMOD(ByRef Blocco As Object) 'Calcola le nuove coordinate del blocco modulare

        If Blocco.HasAttributes Then
            Dim Dimenticoio As SeldeVia.Attributes
            If Blocco.GetAttributes.Count > 0 Then
                For I As Short = 1 To Blocco.GetAttributes.Count
                    If Blocco.GetAttributes(I).TagString = "PUNTO0" Then
                        Dim Tx As String = Blocco.GetAttributes(I).TextString
                        Dim tx1 As String = Mid(Tx, 1, InStr(Tx, ":") - 1)
                        Dim tx2 As String = Mid(Tx, InStr(Tx, ":") + 1)
                        tx1 = tx1.Replace(",", ".")
                        tx2 = tx2.Replace(",", ".")
                        Dim X1 As Double = Double.Parse(tx1, System.Globalization.CultureInfo.InvariantCulture)
                        Dim Y1 As Double = Double.Parse(tx2, System.Globalization.CultureInfo.InvariantCulture)
                        X2bt = X1bt + X1
                        Y2bt = Y1bt + Y1
                    End If
                    If Blocco.GetAttributes(I).TagString = "MODULARE" Then INSERIMENTO_MODULARE = 1
                Next
            End If

            ObjIntellicad.ActiveDocument.Regen()

            Dimenticoio = Nothing
        End If

    End Sub

    Dim Righelista1 As Integer = 1000
    Dim Colonnelista1 As Integer = 20

    ''' <summary>
    ''' The bounds come from the two fields above at construction: rows 0 to 1000 and columns 0 to
    ''' 20. Elabora_lista4 fills it from column 1.
    ''' </summary>
    Dim ListacolMod(Righelista1, Colonnelista1) As String
    Dim numerorigaMod As Integer = 0

    ''' <summary>
    ''' Sets ANNULL and closes the CAD session if INTELLICAD_ATTIVO. With Chk_opne checked, it opens
    ''' Explorer on FrmInizio.Text1 with window style 2 (minimized with focus). With Non_elaborare
    ''' at 0, it reports logged errors, closes the form and ends the whole application; otherwise it
    ''' only clears Non_elaborare.
    ''' </summary>
    Private Sub Premoannulla()
        Dim strCmd As String

        Dim AppShell As Object
        Dim objUtil As New clUtility
        ANNULL = True

        If INTELLICAD_ATTIVO = True Then Disabilita_IntelliCAD3()

        If FrmInizio.Chk_opne.CheckState = System.Windows.Forms.CheckState.Checked Then
            strCmd = "explorer.exe " & FrmInizio.Text1.Text 'Text1.Text Path
            AppShell = Shell(strCmd, 2)
        End If
        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then MsgBox(objUtil.GetResourceString("ErrorLog", Percorso_text1))
            Me.Close()
            Application.Exit()
        Else
            Non_elaborare = 0 'Deve dare fastidio, NON ESISTE SU E.X.E. 08/06/11
        End If

    End Sub

    ''' <summary>
    ''' Groups List1 into Modulo records. Each ".PLNT" line opens a record numbered by Progressivo
    ''' with nesting depth Montante, each value|tag line adds a pair to the open record, and ".END
    ''' PLNT" lowers the depth. The lines .PLNT, A|1, .PLNT, B|2, .END PLNT, .END PLNT give
    ''' ListacolMod rows BLOC1, 1, 1, A=1 and BLOC2, 2, 2, B=2. Arrays start at 1, so a ".PLNT" must
    ''' precede the first "|" line.
    ''' </summary>
    Public Sub Elabora_lista4()
        Progressivo = 0
        Montante = 0
        Righe = 2

        Dim Pluto As Short = 0
        Dim Parziale As String = ""

        Dim Modulo() As Apparecchio1
        Dim Indicem As Short
        Dim Indicem1 As Short
        Dim IndiceMod As Short
        Dim Indice1 As Short

        For Indice = 0 To Me.List1.Items.Count - 1
            If InStr(List1.Items(Indice), ".PLNT") <> 0 Then
                Progressivo = Progressivo + 1
                Montante = Montante + 1

                Indicem = Indicem + 1
                ReDim Preserve Modulo(Indicem)
                Modulo(Indicem).Progressivo = Progressivo
                Modulo(Indicem).Montante = Montante
                Indicem1 = 0
            End If
            If InStr(List1.Items(Indice), "|") <> 0 Then
                Indicem1 = Indicem1 + 1
                ReDim Preserve Modulo(Indicem).NomeAttributo(Indicem1)
                ReDim Preserve Modulo(Indicem).ValoreAttributo(Indicem1)
                Modulo(Indicem).NomeAttributo(Indicem1) = Mid(List1.Items(Indice), 1, InStr(List1.Items(Indice), "|") - 1)
                Modulo(Indicem).ValoreAttributo(Indicem1) = Mid(List1.Items(Indice), InStr(List1.Items(Indice), "|") + 1)
            End If
            If InStr(List1.Items(Indice), ".END PLNT") <> 0 Then Montante = Montante - 1
        Next

        Parziale = ""

        For IndiceMod = 1 To UBound(Modulo)
            Blocco = ""
            If Modulo(IndiceMod).Montante <> 0 Then
                Blocco = "BLOC" & Modulo(IndiceMod).Montante
            End If
            If Blocco <> "" Then

                ' Premoelabora sets numerorigaMod to 1, so the first row written is row 1.
                numerorigaMod = numerorigaMod + 1
                rigaCorrenteMod = numerorigaMod - 1
                ListacolMod(rigaCorrenteMod, 1) = Blocco
                ListacolMod(rigaCorrenteMod, 2) = Modulo(IndiceMod).Montante
                colonnaCorrenteMod = 3
                ListacolMod(rigaCorrenteMod, 3) = Modulo(IndiceMod).Progressivo


                For Indice1 = 1 To UBound(Modulo(IndiceMod).NomeAttributo)

                    colonnaCorrenteMod = colonnaCorrenteMod + 1
                    ListacolMod(rigaCorrenteMod, colonnaCorrenteMod) = Modulo(IndiceMod).NomeAttributo(Indice1) & "=" & Modulo(IndiceMod).ValoreAttributo(Indice1)
                Next

            End If
        Next
    End Sub

    Dim rigaCorrenteMod As Integer = 0
    Dim colonnaCorrenteMod As Integer = 0
    Dim hxx As Integer = 0
    ''' <summary>
    ''' Set to -1 here at construction and moved by PLNT1 to each single dwg= entry.
    ''' </summary>
    Dim LastValidDwg As Integer = -1
    ''' <summary>
    ''' Runs one input file: clears the lists and parse counters, reads nomef as UTF-8, then builds
    ''' the drawing with ELABORA_Dati1 unless Non_elaborare is set. An empty nomef only closes the
    ''' CAD session. The Static locals inside PLNT1 are not reset here.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As clPdf)


        Dim LINEA As String

        Dim objUtil As New clUtility

        Progressione_barra = 0
        newExportData.Clear()
        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()   '06-10-2011
        List3.Items.Clear()
        List4.Items.Clear()
        numerorigaMod = 1


        If InStr(Label1.Text, ObjIntellicad.Version) = 0 Then
            Label1.Text = Label1.Text & " Stai usando le librerie " & ObjIntellicad.Version
        End If


        If nomef = "" Then
        End If

        If nomef = "" Then
            Disabilita_IntelliCAD3()
            Exit Sub
        End If


        Dim Gestione As Short
        Gestione = 0

        CARPENTERIA = 0
        BLOCCOMOD = 0
        LARG_CARP = 0
        ALT_BLOCCO = 0
        PosizioneY = 0
        Noh = 0
        LastValidDwgX = New List(Of Integer)
        clUtility.AddLogLine("elabora - 1...", False)
        ' The Finally block closes the reader even when a handler throws partway through the file.
        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)
        Try
            Do While True
                LINEA = xxfile.ReadLine()
                If LINEA Is Nothing Then Exit Do
                ' The marker line is counted before routing, so it goes to PLNT1. Lines after a
                ' second marker reach neither handler.
                If LINEA = "..endpln" Then
                    Gestione = Gestione + 1
                End If
                If Gestione = 0 Then PRJD1(LINEA)
                If Gestione = 1 Then PLNT1(LINEA)
            Loop
        Finally
            xxfile.Close()
        End Try

        ' This is the initial carpentry origin on page 1, the same margin a page break resets to.
        ' X1bt and X2bt come from PUNTO0 attributes once blocks are inserted.
        X0bt = 105
        Y0bt = 270
        clUtility.AddLogLine("elabora - 2...", False)

        Text = Text & " file: " & nomef1

        ProgressBarBT.Visible = True
        ' Sizing is skipped when PLNT1 counted no steps, which avoids a division by zero. With 25
        ' steps, Valore_toolbar is 25.
        If Progressione_barra <> 0 Then
            Valore_toolbar = Math.Abs(625 / Progressione_barra)
            ProgressBarBT.Maximum = Progressione_barra
        End If

        clUtility.AddLogLine("elabora - 3...", False)
        If Non_elaborare = 0 Then
            ELABORA_Dati1(objPdf)
        End If
        clUtility.AddLogLine("elabora - 4...", False)
        ' The partial drawing is saved while Interrompi is still 1, so Salvafile1 keeps the input
        ' file. Uscita0 handles an active CAD session; Uscita1 goes straight to Premoannulla.
        If Interrompi = 1 Then
            Salvafile1()
            Interrompi = 0

            If INTELLICAD_ATTIVO Then

                GoTo Uscita0
            Else
                GoTo Uscita1
            End If
        End If
Uscita0:


        ' On the last file, each execute_par entry is passed to Proces when CheckEleCAE is on, and
        ' the session is ended. Otherwise only the drawing is closed. In both cases the .vbi file
        ' beside the input is deleted, its name made by replacing the last four characters:
        ' job.txt gives job.vbi.
        If Fine_elaborazione = 1 Then

            If FrmInizio.CheckEleCAE.Checked = True Then
                For Each sh As String In execute_par
                    Proces(sh)
                Next
            End If
            Disabilita_IntelliCAD3()

            INTELLICAD_ATTIVO = False
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If

        Else
            ObjIntellicad.ActiveDocument.Close(False)
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi") <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If
        End If

        ' On the last file Premoannulla runs, which ends the application when Non_elaborare is 0.
        If Fine_elaborazione = 1 Then Premoannulla()
        Me.Hide()
        Elaborazione_FALLITA = 0
        Exit Sub

Uscita1:

        Premoannulla()
        Me.Hide()
    End Sub


    ''' <summary>
    ''' Shows the form before filling its captions from resource strings, including the library
    ''' version in Label1.
    ''' </summary>
    Private Sub Frm_bt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim objUtil As New clUtility


        Me.Show()
        Me.Text = objUtil.GetResourceString("MakeBT")
        Me.Label1.Text = objUtil.GetResourceString("SearchFile") & " " & objUtil.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version
        Me.Annulla1.Text = objUtil.GetResourceString("CancelButton")
    End Sub

    ''' <summary>
    ''' The insert routines call this directly as their progress step. Each call adds 1 and pumps
    ''' messages so the bar repaints, and the bar hides when Value reaches Maximum. A ProgressBar
    ''' raises an exception when Value is set above Maximum, so the number of steps must stay within
    ''' the count that PLNT1 made.
    ''' </summary>
    Private Sub ProgressBarbt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBarBT.Click
        ProgressBarBT.Value = ProgressBarBT.Value + 1
        Application.DoEvents()
        If ProgressBarBT.Value = ProgressBarBT.Maximum Then
            ProgressBarBT.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Cancelling runs Premoannulla, which may close the CAD session and exit the application.
    ''' </summary>
    Private Sub Annulla1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla1.Click
        Premoannulla()
    End Sub

    Private Sub CmdPCP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP1.Click
    End Sub
End Class
End Namespace

' Places electrical diagram blocks into the active IntelliCAD drawing and runs the import of an
' export file that drives the placement. Each placement routine works out a grid position: X =
' 450·COLx + 120 + 36·Colonna and Y = 330·RIG + 280. It builds a block file name, often from
' Montante repeated letters "i". It then follows one fixed sequence: create the point, call
' Bloccoesistente, stop if Interrompi is 1, insert the block and move it to layer INTERRUTTORI.
' The routines share state through module-level members (x, y, X1, Blocco, BlkName, blockRefObj).
' Premoelabora resets that state, checks and parses the file section by section, calls
' ELABORA_Dati, and then closes the document and cleans up.
Option Compare Text
Imports System.Data.OleDb
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Math
Imports SeldeVia
Imports soltaRa
Imports Microsoft.Office.Interop
Namespace CALVELIX
Partial Class frm_unifilare_bt
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper bounds for the three shared tables. New sets them to the sizes passed to ReDim, and
    ''' Premoelabora's clearing loops reuse them, so they must match those ReDim sizes.
    ''' </summary>
    Dim Righelista0 As Integer
    Dim Colonnelista01 As Integer
    Dim Righelista02 As Integer
    ''' <summary>
    ''' Set to 1 by Inserisci_TAPUNIT when Colonna is 0 and COLx is above 0. It then shifts the unit
    ''' one column right and lets the next search accept the column just before 9·COLx.
    ''' </summary>
    Public colonnaIncTapUnit As Integer

    Public WithEvents List9 As System.Windows.Forms.ListBox
    Public WithEvents List4 As System.Windows.Forms.ListBox
    Public WithEvents List3 As System.Windows.Forms.ListBox
    Public WithEvents lIST2 As System.Windows.Forms.ListBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Annulla As System.Windows.Forms.Button
    Friend WithEvents Txt1 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Inserts the block file named by inxblk at (locX, locY). It writes circ_num into both
    ''' CIRC_NUM and DESCRIZIONE1, and distr into DISTR. The parameters are untyped, so any value
    ''' reaches ImpostaAttributi unconverted.
    ''' </summary>
    Public Sub Aggiungi_primo_blocco_inx(ByVal locX, ByVal locY, ByVal inxblk, ByVal circ_num, ByVal distr)
        Module1.insPt = ObjIntellicad.Library.CreatePoint(locX, locY)
        Module1.Documento = ObjIntellicad.ActiveDocument
        Dim nomeblocco As String = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & inxblk)
        ' Bloccoesistente must run before InsertBlock. If it sets Interrompi to 1, nothing is
        ' inserted and no attribute is written.
        Bloccoesistente(nomeblocco)
        If Interrompi = 1 Then Exit Sub
        Module1.blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, nomeblocco, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
        ImpostaAttributi(circ_num, "CIRC_NUM", Module1.blockRefObj, 1)
        ImpostaAttributi(distr, "DISTR", Module1.blockRefObj, 1)
        ImpostaAttributi(circ_num, "DESCRIZIONE1", Module1.blockRefObj, 1)
    End Sub
    ''' <summary>
    ''' Scans List3, remembering the column from the latest ".ECOL " header. It stops at the first
    ''' ".ECOM TAPUNIT" line whose column matches, inserts TAPUNIT.DWG, and copies the "value|TAG"
    ''' lines that follow into block attributes until a line containing ".END ".
    ''' </summary>
    Public Sub Inserisci_TAPUNIT()
        Dim COL As Double
        Dim RIGA As Double
        Dim YF2 As Double
        Dim XF2 As Double
        Dim XP As Double
        Dim YP As Double
        Dim indexRicerca1 As Integer = -1
        Dim nomeblocco1 As String
        Dim i As Integer
        Dim colonna1 As Integer
        Dim flag2 As Boolean
        Dim Posizione_Pipe As Integer
        Dim Etichetta As String
        Dim valore As String
        For i = 0 To List3.Items.Count - 1
            Dim tst11 As String = (List3.Items.Item(i))
            If InStr(tst11, ".ECOL ", CompareMethod.Text) <> 0 Then
                ' Substring(5) keeps the space after ".ECOL", which Convert.ToInt32 tolerates. For
                ' example, ".ECOL 12" gives " 12", which gives 12.
                colonna1 = Convert.ToInt32((tst11.Substring(5)))
            End If
            If (tst11 = ".ECOM TAPUNIT") Then
                ' The target column is Colonna + 9·COLx, so COLx 1 with Colonna 3 matches column
                ' 12. The fallback accepts column 8 (9·1 − 1) when Colonna is 0 and
                ' colonnaIncTapUnit is already 1 from an earlier call.
                If colonna1 = Colonna + (9 * COLx) Then
                    indexRicerca1 = i
                    Exit For
                Else
                    If colonnaIncTapUnit = 1 And Colonna = 0 And colonna1 = (9 * COLx) - 1 Then
                        indexRicerca1 = i
                        Exit For
                    End If
                End If
            End If
        Next i
        ' When no matching block is found, the method returns without drawing anything.
        If indexRicerca1 > -1 Then
            If Colonna = 0 And COLx > 0 Then colonnaIncTapUnit = 1
            XF2 = 120
            ' Example: Colonna 0, COLx 1 and RIG 0 give colonnaIncTapUnit 1, so XF2 = 120 + 36 =
            ' 156, XP = 450 + 156 = 606 and YP = 280.
            XF2 = XF2 + (9 * 4) * (Colonna + colonnaIncTapUnit)
            YF2 = 280
            COL = 450 * Val(COLx)
            RIGA = 330 * Val(RIG)
            XP = COL + XF2
            YP = RIGA + YF2
            nomeblocco1 = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\TAPUNIT.DWG")

            'inserimento tapparelle
            insPt = ObjIntellicad.Library.CreatePoint(XP, YP)
            Module1.Documento = ObjIntellicad.ActiveDocument
            Bloccoesistente(nomeblocco1)
            If Interrompi = 1 Then Exit Sub
            Module1.blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, nomeblocco1, 1, 1, 1, 0)
            blockRefObj.Layer = "INTERRUTTORI"

            'inserimento attributi
            flag2 = True
            Posizione_Pipe = 0
            ' The scan starts on the ".ECOM TAPUNIT" line itself, which has no pipe and no ".END
            ' ", so it is passed over. The only exit is a line containing ".END ".
            i = indexRicerca1
            While flag2
                Dim tst13 As String = (List3.Items.Item(i))
                Posizione_Pipe = InStr(tst13, "|")
                If Posizione_Pipe <> 0 Then
                    ' Splits "value|TAG" at the first pipe into the value and the tag. Any further
                    ' pipes stay in the tag.
                    valore = tst13.Substring(0, Posizione_Pipe - 1)
                    ' InStr is 1-based, so for "230|V1" it returns 4. Substring(0, 3) then gives
                    ' "230" and Substring(4) gives "V1".
                    Etichetta = tst13.Substring(Posizione_Pipe)
                    ImpostaAttributi(valore, Etichetta, Module1.blockRefObj, 1)
                Else
                    If InStr(tst13, ".END ", CompareMethod.Text) <> 0 Then
                        flag2 = False
                        Exit While
                    End If
                End If
                i = i + 1
            End While
        End If
    End Sub
    ''' <summary>
    ''' Inserts "SB_" + Montante × "i" + "-IGEN.DWG" at the current column. Montante 3 gives
    ''' "SB_iii-IGEN.DWG", and Montante 0 gives "SB_-IGEN.DWG". The computed position is left in
    ''' Module1.x and Module1.y for later callers.
    ''' </summary>
    Public Sub Inserisci_risalita()
        X1 = 120
        X1 = X1 + (9 * 4) * Colonna
        Y1 = 280
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        Module1.x = x0 + X1
        Module1.y = y0 + Y1
        Dim r As Short
        Dim qwr As String = ""
        For r = 1 To Montante
            qwr = qwr & "i"
        Next
        Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-IGEN.DWG")
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Same placement as Inserisci_risalita. The block suffix is "-ipdsem", or "-ipdsem2" when
    ''' FFM_Is_Canalis is True.
    ''' </summary>
    Public Sub Gestione_montanti_iniziopag()
        X1 = 120
        X1 = X1 + (9 * 4) * Colonna
        Y1 = 280
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        x = x0 + X1
        y = y0 + Y1
        Dim r As Short
        Dim qwr As String = ""
        For r = 1 To Montante
            qwr = qwr & "i"
        Next
        If FFM_Is_Canalis = False Then
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-ipdsem.DWG")
        Else
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-ipdsem2.DWG")
        End If

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Same placement with the "-ipdter" block. This variant has no FFM_Is_Canalis alternative.
    ''' </summary>
    Public Sub Gestione_montanti_iniziopaginiziodisegno()
        X1 = 120
        X1 = X1 + (9 * 4) * Colonna
        Y1 = 280
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        x = x0 + X1
        y = y0 + Y1
        Dim r As Short
        Dim qwr As String = ""
        For r = 1 To Montante
            qwr = qwr & "i"
        Next
        Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-ipdter.DWG")
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Draws the end-of-page block one column back (Colonna − 1). The exception is when
    ''' Nuovo_foglio_forzato is nonzero and Montante2 &lt; Montante: then it stays at Colonna. With
    ''' Colonna 5 that means X1 = 264 in the first case and 300 in the second.
    ''' </summary>
    Public Sub Gestione_montanti_finepag()
        X1 = 120
        If Nuovo_foglio_forzato = 0 Then
            X1 = X1 + (9 * 4) * (Colonna - 1)
        Else
            If Montante2 < Montante Then
                X1 = X1 + (9 * 4) * Colonna
            Else
                X1 = X1 + (9 * 4) * (Colonna - 1)
            End If
        End If
        Y1 = 280
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        x = x0 + X1
        y = y0 + Y1
        Dim r As Short
        Dim qwr As String = ""
        ' The letter count is the smaller of Montante1 and Montante. Montante1 2 with Montante 4
        ' gives "SB_ii-PGSUT.DWG".
        If Montante1 < Montante Then
            For r = 1 To Montante1
                qwr = qwr & "i"
            Next
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-PGSUT.DWG")
        Else
            For r = 1 To Montante
                qwr = qwr & "i"
            Next
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-PGSUT.DWG")
        End If
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
    End Sub
    ''' <summary>
    ''' Inserts the "-DSEM" block, or "-DSEM2" when FFM_Is_Canalis is True, at the current column,
    ''' with Montante letters "i" in its name.
    ''' </summary>
    Public Sub Gestione_montanti(ByVal bloc1 As String())
        X1 = 120
        X1 = X1 + (9 * 4) * Colonna
        Y1 = 280
        Dim i As Integer
        x0 = 450 * Val(COLx)
        y0 = 330 * Val(RIG)
        x = x0 + X1
        y = y0 + Y1

        Dim r As Short
        Dim qwr As String = ""
        For r = 1 To Montante
            qwr = qwr & "i"
        Next

        For Each riga1 As String In bloc1
            If riga1 = "" Then
            Else
                i = i + 1
            End If
        Next
        If FFM_Is_Canalis = False Then
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-DSEM.DWG")
        Else

            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "SB_" & qwr & "-DSEM2.DWG")
        End If

        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)
        blockRefObj.Layer = "INTERRUTTORI"
    End Sub
    'inserimento dei blocchi PUNTO#.dwg
    Public Sub Gestione_punti()

        ' Two skip cases both clear Nopunto and return without drawing. The first is COLx 0, RIG 4
        ' and the column just after COLONNAInizio. The second is any call while Nopunto is 1,
        ' which makes Nopunto a one-shot suppression.
        If COLx = 0 And Colonna - 1 = COLONNAInizio And RIG = 4 Then
            Nopunto = 0
            Exit Sub
        Else
            If Nopunto = 1 Then
                Nopunto = 0
                Exit Sub
            End If
        End If

        ' No point block is drawn when Montante1 exceeds Montante.
        If Montante1 > Montante Then

            Exit Sub
        End If
        X1 = 120
        ' Points go one column back. When Colonna is 0, they go to the last column of the previous
        ' grid cell instead (COLx − 1, column 8, or column 7 when the sheet was forced). Example:
        ' COLx 2, Colonna 0, not forced gives x = 450 + 120 + 288 = 858.
        If Colonna > 0 Then
            X1 = X1 + (9 * 4) * (Colonna - 1)
            Y1 = 280
            x0 = 450 * Val(COLx)
            y0 = 330 * Val(RIG)
            x = x0 + X1
            y = y0 + Y1

        Else
            If Nuovo_foglio_forzato = 0 Then
                X1 = X1 + (9 * 4) * 8
            Else
                X1 = X1 + (9 * 4) * 7
            End If
            Y1 = 280
            x0 = 450 * (Val(COLx) - 1)
            y0 = 330 * Val(RIG)
            x = x0 + X1
            y = y0 + Y1
        End If
        ' A pending Montante2 between 1 and Montante − 1 picks PUNTO<Montante2> once and is then
        ' zeroed, so the next call falls back to PUNTO<Montante1>.
        If Montante2 < Montante And Montante2 <> 0 Then
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "PUNTO" & Montante2 & ".dwg")
            Montante2 = 0

        Else
            Blocco = clUtility.Conver_BlocchiToCAD(PercorsoPath & "\Blocchi\" & "PUNTO" & Montante1 & ".dwg")
        End If
        insPt = ObjIntellicad.Library.CreatePoint(x, y)
        BlkName = Blocco
        Documento = ObjIntellicad.ActiveDocument
        Bloccoesistente(BlkName)
        If Interrompi = 1 Then Exit Sub
        ' With FFM_Is_Canalis True, the block is still prepared by Bloccoesistente but not
        ' inserted, so blockRefObj keeps the previous reference.
        If FFM_Is_Canalis = False Then
            blockRefObj = ObjIntellicad.ActiveDocument.ModelSpace.InsertBlock(insPt, BlkName, 1, 1, 1, 0)

            blockRefObj.Layer = "INTERRUTTORI"
        End If

    End Sub

    ''' <summary>
    ''' Empties List1, the list that GiaInLista searches.
    ''' </summary>
    Private Sub Elimina_Click()
        If List1.Items.Count <> -1 Then
            List1.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Option Compare Text makes this equality case-insensitive, so "A.DWG" matches "a.dwg". The
    ''' parameter nomef shadows the shared nomef inside this function.
    ''' </summary>
    Private Function GiaInLista(ByRef nomef As String) As Boolean
        Dim i As Short
        GiaInLista = False
        For i = 0 To List1.Items.Count - 1
            If nomef = List1.Items.Item(i).ToString Then
                GiaInLista = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Sets the caption, label and button texts from resources. An exception stops at the failing
    ''' assignment and leaves the remaining texts unchanged.
    ''' </summary>
    Private Sub LocalizeForm()
        Dim util As New soltaRa.clUtility
        Try
            Me.Text = util.GetResourceString("Make1Drawing")
            Me.Label1.Text = util.GetResourceString("SearchFile")
            Me.Annulla.Text = util.GetResourceString("CancelButton")

        Catch ex As Exception
            MessageBox.Show("File .XLSX already opened. Close file .XLSX and retry!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The form is shown before the texts are set. Label1 is then overwritten with the search text,
    ''' the libraries text and the IntelliCAD version, replacing what LocalizeForm put there.
    ''' </summary>
    Private Sub me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim util As New soltaRa.clUtility
        Me.Show()
        LocalizeForm()

        Me.Label1.Text = util.GetResourceString("SearchFile") & " " & util.GetResourceString("UsedLibreries") & " " & ObjIntellicad.Version

        Me.Annulla.Text = util.GetResourceString("CancelButton")

    End Sub
    ''' <summary>
    ''' With no column count, each click advances the bar by one. Otherwise the bar jumps to
    ''' Numero_di_colonne_da_elaborare, but only while that count is below Maximum. DoEvents lets
    ''' the bar repaint during long runs.
    ''' </summary>
    Private Sub ProgressBar1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProgressBar1.Click
        If Numero_di_colonne_da_elaborare = 0 Then
            If ProgressBar1.Value < ProgressBar1.Maximum Then ProgressBar1.Value = ProgressBar1.Value + 1
            System.Windows.Forms.Application.DoEvents()
            If ProgressBar1.Value = ProgressBar1.Maximum Then
                ProgressBar1.Visible = False
            End If
            If ANNULL Then
                Disabilita_IntelliCAD1()
            End If
        Else
            If Numero_di_colonne_da_elaborare < ProgressBar1.Maximum Then ProgressBar1.Value = Numero_di_colonne_da_elaborare
            System.Windows.Forms.Application.DoEvents()
            If ProgressBar1.Value = ProgressBar1.Maximum Then
                ProgressBar1.Visible = False
            End If

            If ANNULL Then
                Disabilita_IntelliCAD1()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Main import path. It resets the shared lists, tables and electrical values, opens the
    ''' working document, rejects an export without ".END PRJD", and parses the file. It then
    ''' processes the data and cleans up according to Interrompi and Fine_elaborazione.
    ''' </summary>
    Public Sub Premoelabora(ByRef objPdf As clPdf)
        Dim i As Short
        Dim r As Short
        Dim h As Integer
        Dim indRiga As Integer
        Dim indCol As Integer
        Dim objutility As New clUtility

        list.Items.Clear()
        List1.Items.Clear()
        lIST2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        List9.Items.Clear()
        ListTipico.Items.Clear()
        Righelista01 = 1
        RigheTotaliListCol = 0
        numerorigaUNIBTCorrente = 0
        numerocolonnaUNIBTlist01 = 0
        RighelistaTotali = 0
        x = 0
        y = 0
        x0 = 0
        X1 = 0
        y0 = 0
        y1 = 0
        FFM_Is_Canalis = False

        For indRiga = 0 To Righelista01
            For indCol = 0 To Colonnelista01
                ListacolUNIBT(indRiga, indCol) = ""
            Next indCol
        Next indRiga
        ' Blanks the final and link tables in full, using the bounds set in New.
        For indRiga = 0 To Righelista0
            For indCol = 0 To Colonnelista0
                ListacolfinaleUNIBT(indRiga, indCol) = ""
            Next indCol
        Next indRiga

        For indRiga = 0 To Righelista02
            For indCol = 0 To Colonnelista02
                Listacolegamenti1(indRiga, indCol) = ""
            Next indCol
        Next indRiga

        N_CAV_F = ""
        N_CAV_P = ""
        N_CAV_N = ""
        S_CAV_F = ""
        S_CAV_P = ""
        S_CAV_N = ""
        POT_ATTIVA = "-9999"
        ' POT_ATTIVA starts as "-9999", and POT_ATTIVA_INIZIO keeps that start value for later
        ' comparison by other code.
        POT_ATTIVA_INIZIO = POT_ATTIVA
        POT_REATTIVA = 0
        MARCAT = ""
        UTE_POT = 0
        INT_CONTAT = ""
        TENS = ""
        CORR = ""
        SIG = ""
        SIG2 = ""
        SIG3 = ""
        SIG4 = ""
        SIG5 = ""
        SIG6 = ""
        Distribution = ""

        h = 0
        ' These arrays are filled from index 1 to 300; index 0 is not touched here.
        For h = 1 To 300
            SIG40(h) = ""
            SIG50(h) = ""
            SIG60(h) = ""
            SIGDistribuzione(h) = ""
        Next h
        INT_ELAB = ""

        Taglias = 0

        ' The version is appended only when missing, so repeated runs do not stack it on the
        ' label.
        If InStr(Label1.Text, ObjIntellicad.Version, CompareMethod.Text) = 0 Then
            Label1.Text = Label1.Text + " Stai usando le librerie " & ObjIntellicad.Version
        End If

        'prepara ambienti di lavoro nuovo documento intellicad

        Codici_intellicad()
        ' Codici_intellicad is expected to leave nomef set. If it is empty, IntelliCAD is disabled
        ' and nothing is read.
        If nomef = "" Then
            Disabilita_IntelliCAD1()
            Exit Sub
        End If

        If NomefileSALVA <> "" Then
            ' The first entry of list is the save file's bare name tagged as FILE. For example,
            ' "dir\name.dwg" becomes "name.dwg|FILE".
            list.Items.Add(Mid(NomefileSALVA, InStrRev(NomefileSALVA, "\") + 1) & "|" & "FILE")
        Else
            MsgBox(objutility.GetResourceString("MissingFileName"))
            Exit Sub
        End If

        ' The whole file is read into Txt1 only to look for the end marker. Parsing below reads
        ' the file again line by line.
        Dim ftext As String = My.Computer.FileSystem.ReadAllText(nomef, System.Text.Encoding.UTF8)
        Txt1.Text = ftext

        FileClose(1)

        i = 0

        r = 0


        ' The marker may appear anywhere in the text. Without it, the export counts as incomplete
        ' and processing stops.
        If InStr(Txt1.Text, ".END PRJD", CompareMethod.Text) <> 0 Then
            r = 1
        End If

        If r = 0 Then
            MsgBox(objutility.GetResourceString("IncompleteExport"))
            Disabilita_IntelliCAD()
            Txt1.Text = ""
            Exit Sub
        End If

        xxfile = New System.IO.StreamReader(nomef, System.Text.Encoding.UTF8)

        Do While xxfile.EndOfStream = False
            LineaInput = xxfile.ReadLine
            If LineaInput Is Nothing Then Exit Do
            ' i counts section lines, meaning those starting with .EN, .EC, .PR or .PL. Each
            ' counted line goes to the handler for the new count: ".PRJD" makes i 1 and goes to
            ' PRJD, ".END PRJD" makes i 2 and goes to PLNT, and every later section goes to ECOL.
            If InStr(LineaInput, ".EN", CompareMethod.Text) = 1 Or _
                InStr(LineaInput, ".EC", CompareMethod.Text) = 1 Or _
                InStr(LineaInput, ".PR", CompareMethod.Text) = 1 Or _
                InStr(LineaInput, ".PL", CompareMethod.Text) = 1 Then
                i = i + 1
            End If
            If i = 1 Then PRJD(LineaInput)
            If i = 2 Then PLNT(LineaInput)
            If i > 2 Then ECOL(LineaInput)
        Loop

        xxfile.Close()


        Dim isFileEx As Boolean
        ' Existence is checked before ELABORA_Dati runs, and the delete below relies on that
        ' earlier result. Errors from Kill are ignored.
        isFileEx = My.Computer.FileSystem.FileExists(nomef)

        Me.Text = objutility.GetResourceString("FileGenerationIn", New String() {nomef1})
        ' A nonzero Non_elaborare skips processing but still allows the cleanup that follows.
        If Non_elaborare = 0 Then ELABORA_Dati(objPdf, nomef)


        If isFileEx = True Then
            Try
                Kill(nomef)
            Catch
            End Try
        End If
        ' After an interruption the drawing is saved and the flag reset. If IntelliCAD is no
        ' longer active, the form hides and returns before any document close or .vbi cleanup.
        If Interrompi = 1 Then
            Salvafile()
            Interrompi = 0
            If INTELLICAD_ATTIVO = False Then
                Me.Hide()
                Exit Sub
            End If

        End If

        If Fine_elaborazione = 1 Then
            If FrmInizio.CheckEleCAE.Checked = True Then

                ' The document is closed without saving before each execute_par entry is passed to
                ' Proces.
                ObjIntellicad.ActiveDocument.Close(False)


                For Each riga1 As String In execute_par
                    Proces(riga1)
                Next

            End If

            Disabilita_IntelliCAD()
            INTELLICAD_ATTIVO = False

            ' The .vbi sibling is nomef minus its last four characters plus ".vbi", so "proj.abc"
            ' gives "proj.vbi".
            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", 0) <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If


            Dim rff As String = Dir(Percorsofile & "\*.ELU")
            If rff <> "" Then


            End If
        Else

            If ObjIntellicad Is Nothing = False Then ObjIntellicad.ActiveDocument.Close(False)

            If Dir(Mid(nomef, 1, Len(nomef) - 4) & ".vbi", 0) <> "" Then
                Kill(Mid(nomef, 1, Len(nomef) - 4) & ".vbi")
            End If


        End If
        ' PremoAnnulla runs only on completion. Depending on Non_elaborare, it closes this form.
        If Fine_elaborazione = 1 Then
            PremoAnnulla()
        End If

        Me.Hide()

        ' Only this normal path resets Elaborazione_FALLITA. The early exits above leave it
        ' unchanged.
        Elaborazione_FALLITA = 0
        Exit Sub
    End Sub
    ''' <summary>
    ''' Marks the run as cancelled, which ProgressBar1_Click also reacts to. It disables IntelliCAD
    ''' if active and optionally opens Explorer on the output folder. Then it either closes the form
    ''' or, when processing was skipped, just clears Non_elaborare.
    ''' </summary>
    Sub PremoAnnulla()
        Dim cc As String
        Dim objutility As New clUtility
        ANNULL = True

        If INTELLICAD_ATTIVO = True Then
            Disabilita_IntelliCAD1()

        End If
        'apertura automatica di explorer alla fine della creazione dei pdf
        If FrmInizio.Chk_opne.CheckState = CheckState.Checked Then
            ' The path is quoted so folders with spaces reach Explorer as one argument.
            cc = "explorer.exe """ & Percorso_text1 & """"
            Shell(cc, AppWinStyle.MinimizedFocus)

        End If
        If Non_elaborare = 0 Then
            If erroririscontrati = 1 Then
                MsgBox(objutility.GetResourceString("ErrorLog", New String() {Percorso_text1}))
            End If
            Me.Close()
        Else
            Non_elaborare = 0
        End If
    End Sub
    Private Sub Annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annulla.Click
        PremoAnnulla()
    End Sub

    Private Sub CmdPCP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPCP.Click

    End Sub

    Private Sub Txt1_TextChanged(sender As System.Object, e As System.EventArgs) Handles Txt1.TextChanged

    End Sub

    Public Sub New()
        MyBase.New()
        ' Indexes run 0 to 1000 and 0 to 60, as in the sibling forms: the attribute columns end
        ' where valore and Etichetta do. The final list has one row per slot of FILEDWG.CSV, 0 to 6.
        Righelista01 = 1000
        Colonnelista01 = 60
        Righelista0 = 6
        Colonnelista0 = 60
        Righelista02 = 1000
        Colonnelista02 = 60
        ' ReDim uses these values as upper bounds, so ListacolUNIBT holds 1001 × 61 cells and
        ' ListacolfinaleUNIBT holds 7 × 61.
        ReDim ListacolUNIBT(Righelista01, Colonnelista01)
        ReDim ListacolfinaleUNIBT(Righelista0, Colonnelista0)
        ReDim Listacolegamenti1(Righelista02, Colonnelista02)
        ReDim LivelloUsato(6)
        InitializeComponent()
    End Sub
End Class
End Namespace

' The form is the start window for two jobs, switched by the two link labels. The first builds DWG
' drawings, and optionally PDFs, from the source files listed in File1. The second converts
' existing DWG files from the destination folder into PDFs. Load restores the destination folder
' from an INI file, fills and sanitizes the file list and sets the captions. ActiveSectionForm
' swaps the visible list and options, and CmdPCP1_Click picks its routine from File1's visibility.
' Run state lives in shared module variables such as ObjIntellicad, VERSIONE, nomef, NomefileSALVA
' and the processing flags, which the drawing forms read while one clPdf object gathers PDF output
' across files.
Imports SeldeVia
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace NordeZo
Partial Public Class FrmInizio

#Region "Declarations"
    ''' <summary>
    ''' Filled by LocalizeForm from GetDwgLanguages. ComboLanguage lists the same entries in the
    ''' same order, and its SelectedIndex becomes g_dwgLanguage in both routines.
    ''' </summary>
    Dim dwgLangs As New List(Of String)
    ''' <summary>
    ''' helperTip1 carries the mode-dependent hint on PictureInfo1 and helperTip2 the custom-logo
    ''' hint on PictureInfo2; LocalizeForm sets both.
    ''' </summary>
    Dim helperTip1 As New ToolTip
    Dim helperTip2 As New ToolTip

    Private Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer
    Private Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BROWSEINFO) As Integer
    Private Declare Function lstrcat Lib "Kernel32" Alias "lstrcatA" (ByVal lpString1 As String, ByVal lpString2 As String) As Integer
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)
    Private Const BIF_RETURNONLYFSDIRS As Short = 1
    Private Const BIF_DONTGOBELOWDOMAIN As Short = 2
    Private Const MAX_PATH As Short = 260
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Int32, _
    ByVal wParam As Int32, ByVal lParam As IntPtr) As IntPtr
    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    ''' <summary>
    ''' Used by FrmInizio_MouseDown. A non-client left-button-down on the caption area makes Windows
    ''' move the window as if its title bar had been pressed.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Int32 = &HA1
    Public Const HT_CAPTION As Int32 = &H2
    <DllImport("user32.dll")> _
    Private Shared Function ReleaseCapture() As Boolean
    End Function
    Private Const BIF_BROWSEFORCOMPUTER As Short = &H1000S
    Private Const BFFM_INITIALIZED As Short = 1
    Private Const BFFM_SELCHANGED As Short = 2
    Private Const BFFM_VALIDATEFAILED As Short = 3
    Private Const BFFM_VALIDATEFAILEDW As Short = 4

    Private Structure BROWSEINFO
        Public hwndOwner As Integer
        Public pidlRoot As Integer
        Public pszDisplayName As Integer
        Public lpszTitle As Integer
        Public ulFlags As Integer
        Public lpfnCallback As Integer
        Public lParam As Integer
        Public iImage As Integer
        Public eventotasto As System.EventArgs
    End Structure

    ''' <summary>
    ''' Windows reads the class style only when the handle is created, so the shadow bit added here
    ''' takes effect from creation.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            'Add DropShadow To Form
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or &H20000
            Return cp
        End Get
    End Property

#End Region

#Region "Load settings"

    ''' <summary>
    ''' Builds the selection set that clSheetsManager receives after a generator run. The two filter
    ''' arrays are matched by index: group code 0 with "INSERT" keeps only block references, and
    ''' code 66 with 1 adds a second condition on them. vicSelectionSetAll applies the filter to the
    ''' whole active document, so ObjIntellicad must already have one open.
    ''' </summary>
    Public Function CreaGruppoSelezioneBlocchi() As SeldeVia.SelectionSet
        'setto selezione entita
        'inserisci una lista esistente di entità grafiche  -> solo gli oggetti che richiedo
        Dim _setpro As SeldeVia.SelectionSet = _
           ObjIntellicad.ActiveDocument.SelectionSets.Add("ZalmeRiaAllBlocks")
        Dim i(1) As Integer
        Dim j(1) As Object

        i(0) = 0
        j(0) = "INSERT"
        i(1) = 66
        j(1) = 1
        _setpro.Select(SeldeVia.SelectionSetType.vicSelectionSetAll, Nothing, Nothing, i, j)
        Return _setpro
    End Function

    ''' <summary>
    ''' Switches between the two modes. With activeExportDWG True, File1 and the DWG options show;
    ''' with False, ListBoxDwgs takes GroupBox3's place and the up/down buttons appear.
    ''' CmdPCP1_Click chooses its routine from File1.Visible, so this method decides what Run
    ''' starts. LocalizeForm runs first so captions and tooltips match the mode.
    ''' </summary>
    Private Sub ActiveSectionForm(ByRef objUtil As soltaRa.clUtility, ByVal activeExportDWG As Boolean)
        Dim extraFontSize As Single = 14.25
        LocalizeForm(objUtil, activeExportDWG)
        If (activeExportDWG) Then
            File1.Visible = True
            GroupBox3.Visible = True
            GroupBoxDwgs.Visible = False
            ListBoxDwgs.Visible = False
            ' The underlined link marks the current mode: LinkLabel1 in export mode and LinkLabel2
            ' in DWG-to-PDF mode.
            LinkLabel1.Font = New Font("Arial Rounded MT Bold", extraFontSize)
            LinkLabel1.LinkBehavior = LinkBehavior.AlwaysUnderline
            LinkLabel2.Font = New Font("Arial Rounded MT Bold", extraFontSize)
            LinkLabel2.LinkBehavior = LinkBehavior.NeverUnderline
            ButtonUp.Visible = False
            ButtonDown.Visible = False
            ' Setting Checked raises CheckBoxPDF_CheckedChanged only when the value changes.
            ' Coming from DWG-to-PDF mode, clearing it disables all four PDF radio buttons, so no
            ' PDF is made unless the user ticks the box again.
            CheckBoxPDF.Checked = False
            CheckBoxPDF.Visible = True
            Label5.Visible = True
            ComboBoxDWGVersion.Visible = True
            ChkLogo.Visible = True
            Button2.Visible = True
            CheckEleCAE.Visible = True
            Button1.Visible = True
        Else
            File1.Visible = False
            GroupBox3.Visible = False
            GroupBoxDwgs.Left = GroupBox3.Left
            GroupBoxDwgs.Top = GroupBox3.Top
            ' The DWG list is made narrower than GroupBox3 by the button width plus a 15 px gap.
            ' This leaves room for ButtonUp and ButtonDown, which are placed 10 px past its right
            ' edge.
            GroupBoxDwgs.Width = GroupBox3.Width - ButtonUp.Width - 15
            GroupBoxDwgs.Height = GroupBox3.Height
            GroupBoxDwgs.Visible = True
            ListBoxDwgs.Height = File1.Height
            ListBoxDwgs.Width = File1.Width - ButtonUp.Width - 15
            ListBoxDwgs.BorderStyle = BorderStyle.None
            ListBoxDwgs.Visible = True
            LinkLabel1.Font = New Font("Arial Rounded MT Bold", extraFontSize)
            LinkLabel1.LinkBehavior = LinkBehavior.NeverUnderline
            LinkLabel2.Font = New Font("Arial Rounded MT Bold", extraFontSize)
            LinkLabel2.LinkBehavior = LinkBehavior.AlwaysUnderline
            ButtonUp.Left = GroupBoxDwgs.Left + GroupBoxDwgs.Width + 10
            ButtonUp.Top = 170
            ButtonDown.Left = ButtonUp.Left
            ' ButtonDown sits half a button height below ButtonUp. Example: with a 30 px button
            ' and ButtonUp at top 170, ButtonDown lands at 170 + 30 + 15 = 215.
            ButtonDown.Top = ButtonUp.Top + ButtonUp.Height + ButtonUp.Height / 2
            ButtonUp.Visible = True
            ButtonDown.Visible = True
            ' In DWG-to-PDF mode the PDF box is forced on and hidden. If it was clear before, the
            ' change handler enables the radio buttons and preselects RadioPdf2.
            CheckBoxPDF.Checked = True
            CheckBoxPDF.Visible = False
            Label5.Visible = False
            ComboBoxDWGVersion.Visible = False
            ChkLogo.Visible = False
            Button2.Visible = False
            CheckEleCAE.Visible = False
            Button1.Visible = False
        End If

        ' Checked after both branches so it overrides the export branch: CheckEleCAE and Button1
        ' appear only when the resource language is it-IT.
        If (objUtil.GetResourceCurrentLanguage <> "it-IT") Then
            CheckEleCAE.Visible = False
            Button1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets every caption from the resource strings of the current language and refills
    ''' ComboLanguage and ComboBoxDWGVersion. An exception anywhere in the block skips the remaining
    ''' assignments and ends in the message box. Controls after the failing line keep their previous
    ''' text.
    ''' </summary>
    Private Sub LocalizeForm(ByRef objUtil As soltaRa.clUtility, ByVal activeExportDWG As Boolean)
        Try
            CANCEL.Text = objUtil.GetResourceString("Close")
            CmdPCP1.Text = objUtil.GetResourceString("Run")
            Button3.Text = objUtil.GetResourceString("CreatePDFFromDWG")
            ButtonAbout.Text = objUtil.GetResourceString("About")
            Chk_opne.Text = objUtil.GetResourceString("OpenDWGDestination")
            Button2.Text = objUtil.GetResourceString("DeleteSelectedFile")
            Label1.Text = objUtil.GetResourceString("DestinationFolder")
            Cmd_cambiadir.Text = objUtil.GetResourceString("Browse")
            Label5.Text = objUtil.GetResourceString("DWGVersion")
            Label4.Text = objUtil.GetResourceString("Language")
            ChkLogo.Text = objUtil.GetResourceString("InsertCustomLogo")
            CheckEleCAE.Text = objUtil.GetResourceString("ExportZalmeRia")
            RadioPdf.Text = objUtil.GetResourceString("OnePerScheme")
            RadioPdf1.Text = objUtil.GetResourceString("UniqueFile")
            RadioPdf2.Text = objUtil.GetResourceString("OnePerSchemeBW")
            RadioPdf3.Text = objUtil.GetResourceString("UniqueFileBW")
            CheckBoxPDF.Text = objUtil.GetResourceString("CheckBoxPDF")
            CheckBoxCrossPointer.Text = objUtil.GetResourceString("HideInsertionPoints")

            ComboLanguage.Items.Clear()
            dwgLangs = objUtil.GetDwgLanguages()
            For Each lang As String In dwgLangs
                ComboLanguage.Items.Add(lang)
            Next
            ' Index 0 is preselected. With an empty language list this assignment throws, and the
            ' Catch handles it.
            ComboLanguage.SelectedIndex = 0

            ' Item order must stay in step with the index-to-VERSIONE mapping in the file routine.
            ' The last item is selected by default, and that index maps to 10.
            ComboBoxDWGVersion.Items.Clear()
            ComboBoxDWGVersion.Items.Add(objUtil.GetResourceString("Version97"))
            ComboBoxDWGVersion.Items.Add(objUtil.GetResourceString("Version2k4"))
            ComboBoxDWGVersion.Items.Add(objUtil.GetResourceString("Version2k7"))
            ComboBoxDWGVersion.Items.Add(objUtil.GetResourceString("Version2k"))
            ComboBoxDWGVersion.Items.Add(objUtil.GetResourceString("Version2k10"))
            ComboBoxDWGVersion.SelectedIndex = ComboBoxDWGVersion.Items.Count - 1

            GroupBox3.Text = objUtil.GetResourceString("AvailableFiles") + "     "
            GroupBox4.Text = objUtil.GetResourceString("Options")
            CheckCarpAlt.Text = objUtil.GetResourceString("AlternativeMode")

            LinkLabel1.Text = objUtil.GetResourceString("FormTitle")
            ' LinkLabel2 is placed 48 px right of LinkLabel1 only after LinkLabel1's text is set,
            ' so the gap uses the width that text gives it.
            LinkLabel2.Left = LinkLabel1.Left + LinkLabel1.Width + 48
            LinkLabel2.Text = Button3.Text

            If (objUtil.GetResourceCurrentLanguage <> "it-IT") Then
                CheckEleCAE.Visible = False
                Button1.Visible = False
            End If

            helperTip1.GetToolTip(PictureInfo1)
            ' The DWG-to-PDF mode renames Run, the path label and the list caption, and hides the
            ' logo hint icon. Export mode sets its tooltips in the Else branch.
            If (Not activeExportDWG) Then
                CmdPCP1.Text = objUtil.GetResourceString("MakePDF")
                Label1.Text = objUtil.GetResourceString("SearchPath")
                ButtonDown.Text = objUtil.GetResourceString("MoveDown")
                ButtonUp.Text = objUtil.GetResourceString("MoveUp")
                GroupBoxDwgs.Text = objUtil.GetResourceString("AvailableFiles") + "     "
                helperTip1.SetToolTip(PictureInfo1, objUtil.GetResourceString("AvailableFilesInfoDWGBuild"))
                PictureInfo2.Visible = False
            Else
                helperTip1.SetToolTip(PictureInfo1, objUtil.GetResourceString("AvailableFilesInfoBuild"))
                PictureInfo2.Visible = True
                helperTip2.SetToolTip(PictureInfo2, objUtil.GetResourceString("InsertCustomLogoInfoBuild"))
            End If
        Catch ex As Exception
            MessageBox.Show("File .XLSX already opened. Close file .XLSX and retry!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Startup order matters. The file list is loaded, sanitized and reloaded before
    ''' ActiveSectionForm reads File1's size. The destination folder is restored from the INI file
    ''' before Percorso_text1 copies Text1.
    ''' </summary>
    Private Sub FrmInizio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objUtil As New soltaRa.clUtility
        Dim a As String
        Dim i As Integer

        a = Dir(System.IO.Path.GetTempPath & "Export", vbDirectory) ' The Dir function requires the SearchFor constant to function

        Carico_File()

        ' Label2 shows Percorsofile, the folder whose files File1 lists and from which
        ' Button2_Click deletes.
        Label2.Text = Percorsofile
        ' Each listed name goes through sanitizeFileName with the folder path. The list is then
        ' cleared and rebuilt so it shows the files as they are on disk after that pass.
        For i = 0 To File1.Items.Count - 1
            objUtil.sanitizeFileName(Percorsofile & "\", File1.Items(i))
        Next
        File1.Items.Clear()
        Carico_File()
        ActiveSectionForm(objUtil, True)

        ' a is non-empty only when Dir finds the Personal folder; it picks the fallback for Text1
        ' below.
        a = Dir(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), vbDirectory)

        Dim vv As String = ""
        ' "PippO" is the value returned for a missing key, so a missing key and an empty value
        ' both store the Personal folder in the INI file. Example: on a first run the INI file
        ' gets the Personal path, and Text1 shows it, or C:\ when Dir found nothing.
        vv = Read_Writeini.ReadINI("FileDati", "Percorso", "PippO", False)
        If vv = "PippO" Or vv = "" Then
            Call Read_Writeini.WriteINI("FileDati", "Percorso", System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal))
            If a <> "" Then
                Text1.Text = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            Else
                Text1.Text = "C:\"
            End If
        Else
            Text1.Text = vv
        End If

        ' Percorso_text1 is the folder both routines use for PDF names. It is kept equal to Text1
        ' here and in Cmd_cambiadir_Click.
        Percorso_text1 = Text1.Text
        Me.Text = Me.Text & My.Application.Info.Version.ToString()

        ' Reset at startup; each run then overwrites it from CheckBoxCrossPointer.
        g_dwgCrossPointer = False

        Call Inizzializzazione()
        ' disabilitazione pulsante crea pdf da dwg
        If objUtil.getAlriTixMajorVersion(PercorsoPath) < 5 Then Button3.Visible = False
        LocalizeForm(objUtil, True)
    End Sub

    ''' <summary>
    ''' The chosen folder becomes Text1, Percorso_text1 and the INI value, so the next start opens
    ''' on it. Cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub Cmd_cambiadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd_cambiadir.Click
        Dim x As New FolderBrowserDialog
        Dim objUtil As New soltaRa.clUtility
        x.Description = objUtil.GetResourceString("SelectDWGFolder")
        x.ShowNewFolderButton = False
        If x.ShowDialog = Windows.Forms.DialogResult.OK Then
            Text1.Text = x.SelectedPath
            Percorso_text1 = Text1.Text
            Call Read_Writeini.WriteINI("FileDati", "Percorso", Text1.Text)
        End If
    End Sub

    ''' <summary>
    ''' Sets ANNULL, calls Frm_BT.Disabilita_IntelliCAD3 when INTELLICAD_ATTIVO is set, closes the
    ''' form and then ends the whole application.
    ''' </summary>
    Public Sub CANCEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CANCEL.Click
        ANNULL = True
        If INTELLICAD_ATTIVO = True Then
            Frm_BT.Disabilita_IntelliCAD3()
        End If
        Me.Close()
        System.Windows.Forms.Application.Exit()
    End Sub

#End Region

#Region "Open files"

    ''' <summary>
    ''' Run button. File1 is visible only in export mode, so its visibility selects either the file
    ''' routine or Execute_DWGtoPDF.
    ''' </summary>
    Private Sub CmdPCP1_Click(sender As Object, e As EventArgs) Handles CmdPCP1.Click
        If File1.Visible Then
            CmdPCP1_Click_Original(sender, e)
        Else
            Execute_DWGtoPDF()
        End If
    End Sub

    ''' <summary>
    ''' Processes each selected source file in turn. For each file it builds the output names,
    ''' checks that the DWG can be written, draws it through the form or generator chosen by its
    ''' extension, and makes a PDF per file. Alternatively, one combined PDF is made after the loop.
    ''' It ends by calling Disabilita_IntelliCAD111, sanitizing the temporary folder, disposing
    ''' ObjIntellicad and exiting the application.
    ''' </summary>
    Private Sub CmdPCP1_Click_Original(ByVal sender As System.Object, ByVal e As System.EventArgs)
#Region "Declarations"
        ' objPDFExport is created once for the whole run and handed to every form and generator.
        ' This lets the single-PDF options write one file after all sources are done.
        Dim objTempFolder As New soltaRa.clTemporaryFolder()
        Dim objPDFExport As New soltaRa.clPdf(Percorsofile, System.Windows.Forms.Application.ExecutablePath)
        Dim objUtil As New soltaRa.clUtility
        Dim nomepdf1 As String = ""


        ' s holds the selected names in selection order. s(k) pairs with the k-th path this run
        ' adds to List5, which holds only while List5 starts empty.
        Dim s(1000) As String
        Dim j As Integer


        Dim i As Object


        Dim ii1 As Int16
        Dim nomefile_originale As String

#End Region

#Region "Creo pdf unico se cambiato tipo di pdf"
        For j = 0 To 1000
            s(j) = ""
        Next j
        ' Per-run flags are reset before the single-PDF name is taken. For RadioPdf1 and RadioPdf3
        ' that name is asked once, before the loop, and an empty result skips the combined PDF at
        ' the end.
        Non_elaborare = 0
        g_dwgCrossPointer = CheckBoxCrossPointer.Checked
        'Creazione percorso pdf
        If Primopassaggio = 0 And (RadioPdf1.Checked Or RadioPdf3.Checked) Then
            'vecchio metodo estrapolazione nome del pdf
            nomepdf1 = objUtil.GetPDFFileName(Percorso_text1, objUtil.GetResourceString("ESPBuildOnePDF"))
        End If
#End Region

#Region "Copio i file selezionati da 1 a 1 elaborando nello stesso percorso"
        execute = "zallanex_converter.exe"

        ' Maps the ComboBoxDWGVersion index to the VERSIONE code used by SaveAs and the
        ' generators. The mapping is not in list order: index 2 gives 9 but index 3 gives 7. Any
        ' index from 4 up, including the default last item, gives 10.
        If Me.ComboBoxDWGVersion.SelectedIndex = 0 Then
            VERSIONE = 6
        ElseIf Me.ComboBoxDWGVersion.SelectedIndex = 1 Then
            VERSIONE = 8
        ElseIf Me.ComboBoxDWGVersion.SelectedIndex = 2 Then
            VERSIONE = 9
        ElseIf Me.ComboBoxDWGVersion.SelectedIndex = 3 Then
            VERSIONE = 7
        Else
            VERSIONE = 10
        End If

        ' Collects the selection in File1 order: List5 gets full paths and s the bare names.
        Dim ii = 0
        For i = 0 To File1.Items.Count - 1
            If Me.File1.GetSelected(i) = True Then
                List5.Items.Add(Percorsofile & "\" & File1.Items(i))
                s(ii) = File1.Items(i)
                ii = ii + 1
            End If
        Next
        ' Emptied before the loop; it then gains one DWG path per file, in processing order, and
        ' the CALVELIX module receives the same list.
        execute_par.Clear()

        Primopassaggio = 0

        ' The language index is read once for the whole run.
        g_dwgLanguage = Me.ComboLanguage.SelectedIndex

        'ciclo di conversione e spostamento dei files
        For ii1 = 0 To List5.Items.Count - 1
            ' Fine_elaborazione is 1 only for the last file. Inizio_elaborazione is 1 for the
            ' first file or after a failed one. Example with three files and no failure: Fine goes
            ' 0, 0, 1 and Inizio 1, 0, 0 before the branches below.
            If ii1 <> (List5.Items.Count - 1) Then
                Fine_elaborazione = 0
            Else
                Fine_elaborazione = 1
            End If
            If ii1 = 0 Then
                Inizio_elaborazione = 1
            Else
                If Elaborazione_FALLITA = 0 Then
                    Inizio_elaborazione = 0
                Else
                    Inizio_elaborazione = 1
                End If
            End If

            ' nomef and nomef1 are shared variables that the drawing forms read for the current
            ' file.
            nomef = List5.Items(ii1)
            nomef1 = s(ii1)
            ' Folder plus name without extension. Example: nomef "C:\In\plant.mod" gives
            ' "C:\In\plant", so nomepdf becomes Percorso_text1 & "\plant.pdf" and NomefileSALVA
            ' becomes Text1 & "\plant.DWG".
            nomefile_originale = System.IO.Path.GetDirectoryName(nomef) & "\" & System.IO.Path.GetFileNameWithoutExtension(nomef)

            nomepdf = Percorso_text1 & "\" & Mid(nomefile_originale, InStrRev(nomefile_originale, "\") + 1) & ".pdf"

            ' A name ending in a dot, such as the "a." left from "a..bt", loses that dot before
            ' the DWG name is built.
            If Strings.Right(nomefile_originale, 1) = "." Then nomefile_originale = Mid(nomefile_originale, 1, Len(nomefile_originale) - 1)
            NomefileSALVA = Text1.Text & "\" & Mid(nomefile_originale, InStrRev(nomefile_originale, "\") + 1) & ".DWG"

            ' The last three characters include the dot for two-letter extensions: "x.bt" gives
            ' ".bt" but "x.mod" gives "mod", and the Case labels follow this, CALVELIX's forms'
            ' and soltaRa's generators' extensions included (".hvac" gives "vac"). An extension
            ' without a Case produces no drawing.
            Dim estensione As String = Strings.Right(nomef, 3)
            ' Sheet numbering restarts for each file, so numberingSheets below starts at 0 + 1 =
            ' 1.
            g_dwgLastSheetNumber = 0

            ' The attribute lists and box dimensions are shared with the drawing forms. They are
            ' emptied per file so one file's values do not carry into the next.
            lstAttributes = New List(Of clAttribute)
            lstAttributesX = New List(Of clAttribute)
            g_AttDimBox_H = ""
            g_AttDimBox_W = ""
            g_AttDimBox_D = ""

            ' Added before the write check, so execute_par also holds the name of a file that
            ' fails it.
            execute_par.Add(NomefileSALVA)

            ' WRITE PERMISSION CHECK
            If (Not soltaRa.clUtility.IsWritableFile(NomefileSALVA)) Then
                ' A DWG that cannot be written stops the whole run. The application exits before
                ' any later file is processed or any PDF is made.
                MsgBox(objUtil.GetResourceString("WriteError", New String() {NomefileSALVA}))
                Call Disabilita_IntelliCAD111()
                System.Windows.Forms.Application.Exit()
                Exit Sub
            End If
            ' /WRITE PERMISSION CHECK

            soltaRa.clUtility.AddLogLine("CmdPCP1_Click - elaborazione:" + nomefile_originale, False)

            Select Case estensione.ToLower()
                ' The branches up to "mod" share one pattern. Each calls Disabilita_IntelliCAD111,
                ' creates a new SeldeVia.Application and sets INTELLICAD_ATTIVO. It then shows the
                ' matching form, has it run Premoelabora with the shared clPdf, and finally resets
                ' and hides that form's progress bar. DoEvents lets the shown form paint before
                ' the long call.
                Case ".bt"
                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .bt 1", False)

                    Call Disabilita_IntelliCAD111()
                    ObjIntellicad = New SeldeVia.Application
                    INTELLICAD_ATTIVO = True
                    Inizio_elaborazione = 1
                    System.Windows.Forms.Application.DoEvents()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .bt 2", False)

                    Frm_BT.Show()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .bt 3", False)

                    Call Frm_BT.Premoelabora(objPDFExport)
                    System.Windows.Forms.Application.DoEvents()
                    Frm_BT.ProgressBarBT.Value = 0
                    Frm_BT.ProgressBarBT.Visible = False
                Case ".mt"
                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mt 1", False)

                    Call Disabilita_IntelliCAD111()
                    ObjIntellicad = New SeldeVia.Application
                    INTELLICAD_ATTIVO = True
                    Inizio_elaborazione = 1
                    System.Windows.Forms.Application.DoEvents()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mt 2", False)

                    FRM_mt.Show()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mt 3", False)

                    Call FRM_mt.Premoelabora(objPDFExport)

                    System.Windows.Forms.Application.DoEvents()
                    FRM_mt.ProgressBarMT.Value = 0
                    FRM_mt.ProgressBarMT.Visible = False
                Case ".mi"
                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mi 1", False)

                    Call Disabilita_IntelliCAD111()
                    ObjIntellicad = New SeldeVia.Application
                    INTELLICAD_ATTIVO = True
                    Inizio_elaborazione = 1
                    System.Windows.Forms.Application.DoEvents()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mi 2", False)

                    FRM_centralini.Show()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mi 3", False)

                    Call FRM_centralini.Premoelabora(objPDFExport)
                    System.Windows.Forms.Application.DoEvents()
                    FRM_centralini.ProgressBarCent.Value = 0
                    FRM_centralini.ProgressBarCent.Visible = False

                Case "mod"
                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mod 1", False)

                    Call Disabilita_IntelliCAD111()
                    ObjIntellicad = New SeldeVia.Application
                    INTELLICAD_ATTIVO = True
                    Inizio_elaborazione = 1
                    System.Windows.Forms.Application.DoEvents()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mod 2", False)

                    Frm_mod.Show()

                    soltaRa.clUtility.AddLogLine("CmdPCP1_Click - .mod 3", False)

                    Call Frm_mod.Premoelabora(objPDFExport)
                    System.Windows.Forms.Application.DoEvents()
                    Frm_mod.ProgressBarMod.Value = 0
                    Frm_mod.ProgressBarMod.Visible = False
                Case "elu", "soc", "elb", "mtb", "mtu", "ups", "roo"
                    ObjIntellicad = New SeldeVia.Application
                    ' CALVELIX's forms read the run's values from their own module.
                    CALVELIX.Module1.ObjIntellicad = ObjIntellicad
                    CALVELIX.Module1.INTELLICAD_ATTIVO = True
                    CALVELIX.Module1.nomef = nomef
                    CALVELIX.Module1.nomef1 = nomef1
                    CALVELIX.Module1.NomefileSALVA = NomefileSALVA
                    CALVELIX.Module1.Percorso_text1 = Percorso_text1
                    CALVELIX.Module1.PercorsoPath = PercorsoPath
                    CALVELIX.Module1.VERSIONE = VERSIONE
                    CALVELIX.Module1.Fine_elaborazione = Fine_elaborazione
                    CALVELIX.Module1.g_dwgLanguage = g_dwgLanguage
                    CALVELIX.Module1.g_dwgCrossPointer = g_dwgCrossPointer
                    CALVELIX.Module1.g_dwgLastSheetNumber = g_dwgLastSheetNumber
                    CALVELIX.Module1.execute_par = execute_par
                    ' frm_unifilare_bt draws the "soc" variant from subString.
                    CALVELIX.Module1.subString = estensione.ToLower()
                    ' drawingForm is typed Object, so Show and Premoelabora are late-bound and
                    ' resolved at run time on the chosen form. "elu" and "soc" both reach
                    ' frm_unifilare_bt through Case Else.
                    Dim drawingForm As Object
                    Select Case estensione.ToLower()
                        Case "elb" : drawingForm = CALVELIX.Frm_Blocchi_BT
                        Case "mtb" : drawingForm = CALVELIX.FRM_MEDIA_SBLOC
                        Case "mtu" : drawingForm = CALVELIX.Frm_Media_Unif
                        Case "ups" : drawingForm = CALVELIX.Frm_ups
                        Case "roo" : drawingForm = CALVELIX.Frm_ROOMBOOX
                        Case Else : drawingForm = CALVELIX.frm_unifilare_bt
                    End Select
                    drawingForm.Show()
                    drawingForm.Premoelabora(objPDFExport)
                    System.Windows.Forms.Application.DoEvents()
                ' These types are drawn by soltaRa generator objects rather than forms; "cab" is
                ' the one handled by the inner Case Else.
                Case "knx", "vac", "acb", "acs", "uta", "sct", "cab"
                    Call Disabilita_IntelliCAD111()
                    ObjIntellicad = New SeldeVia.Application
                    INTELLICAD_ATTIVO = True
                    ' soltaRa's generators draw the version 5 types; the sheets manager is given each one's type.
                    Dim generatore As Object, tipo As soltaRa.SheetManagerType
                    ' The Knx, Hvacs, Suta, Sct and iCab generators also receive ChkLogo.Checked;
                    ' the Hvac and HvacB generators do not.
                    Select Case estensione.ToLower()
                        Case "knx"
                            generatore = New soltaRa.clKnxManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA, ChkLogo.Checked)
                            tipo = soltaRa.SheetManagerType.Knx
                        Case "vac"
                            generatore = New soltaRa.clHvacManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA)
                            tipo = soltaRa.SheetManagerType.Hvac
                        Case "acb"
                            generatore = New soltaRa.clHvacBManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA)
                            tipo = soltaRa.SheetManagerType.Hvacb
                        Case "acs"
                            generatore = New soltaRa.clHvacsManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA, ChkLogo.Checked)
                            tipo = soltaRa.SheetManagerType.Hvacs
                        Case "uta"
                            generatore = New soltaRa.clSutaManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA, ChkLogo.Checked)
                            tipo = soltaRa.SheetManagerType.Suta
                        Case "sct"
                            generatore = New soltaRa.clSctManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA, ChkLogo.Checked)
                            tipo = soltaRa.SheetManagerType.Sct
                        Case Else
                            generatore = New soltaRa.cliCabManager(ObjIntellicad, objPDFExport, PercorsoPath, nomef, NomefileSALVA, ChkLogo.Checked)
                            tipo = soltaRa.SheetManagerType.iCab
                    End Select
                    ' The progress form stays open only for the length of exec. Afterwards
                    ' errorResult decides the outcome: on error, nothing is saved or plotted for
                    ' this file.
                    Dim avanzamento As New soltaRa.FormProgress
                    avanzamento.Show()
                    generatore.exec(avanzamento, VERSIONE, g_dwgLanguage)
                    avanzamento.Close()
                    If Not generatore.errorResult() Then
                        ' The generator's last sheet is read by Knx's layout alone; the others find their sheets by their content.
                        Dim fogli As New soltaRa.clSheetsManager(ObjIntellicad, CreaGruppoSelezioneBlocchi(), tipo, False, Fine_elaborazione = 1, generatore.getLastValidSheetNum())
                        ' Empty sheets are erased and the rest compacted before numbering, so the
                        ' numbers go only to the sheets that remain.
                        fogli.eraseEmptySheets()
                        fogli.compactSheets()
                        fogli.numberingSheets(g_dwgLastSheetNumber + 1)
                        ' The drawing is saved in the VERSIONE format before plotting. Plotting
                        ' runs only when a PDF option is checked. Its second argument is true for
                        ' RadioPdf2 and RadioPdf3, and PCAD_SetWindowToPlot is the callback.
                        ObjIntellicad.ActiveDocument.SaveAs(NomefileSALVA, VERSIONE)
                        If RadioPdf.Checked Or RadioPdf1.Checked Or RadioPdf2.Checked Or RadioPdf3.Checked Then fogli.plotSheets_Callback(objPDFExport, RadioPdf2.Checked Or RadioPdf3.Checked, AddressOf PCAD_SetWindowToPlot)
                    End If
            End Select

            ' Per-file options: what clPdf has collected for this file is written to nomepdf, and
            ' the temporary folder is emptied so the next file starts without it. With RadioPdf1
            ' or RadioPdf3 nothing is written here.
            If RadioPdf.Checked Or RadioPdf2.Checked Then
                soltaRa.clUtility.AddLogLine("CmdPCP1_Click - elaborazione pdf:" + nomefile_originale, False)

                objPDFExport.createPDF(nomepdf)
                objPDFExport.emptyTemporaryFolder()
            End If

            soltaRa.clUtility.AddLogLine("CmdPCP1_Click - fine elaborazione:" + nomefile_originale, False)
        Next ii1

        ' Single-file options: one createPDF call after the last file, made only when a name was
        ' obtained before the loop.
        If RadioPdf1.Checked Or RadioPdf3.Checked Then
            If nomepdf1 <> "" Then
                objPDFExport.createPDF(nomepdf1)
                objPDFExport.emptyTemporaryFolder()
            End If
        End If
#End Region

        ' Cleanup order: Disabilita_IntelliCAD111, then the temporary folder, then the SeldeVia
        ' object, and the application exits last.
        Disabilita_IntelliCAD111()

        objTempFolder.Sanitize()

        If Not ObjIntellicad Is Nothing Then
            ObjIntellicad.Dispose()
        End If

        System.Windows.Forms.Application.Exit()
    End Sub

    Sub Calculate()
        Dim e As System.EventArgs = New System.EventArgs
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        System.Diagnostics.Process.Start("https://www.cadvendor.example/schemi-e-impianti/i-project-ed-pelnoVia")
    End Sub

    ''' <summary>
    ''' Deletes each selected entry that exists in Percorsofile and skips names already gone from
    ''' disk. File1 is then rebuilt so deleted files leave the list.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim esiste As Boolean
        For i = 0 To File1.Items.Count - 1
            If Me.File1.GetSelected(i) = True Then
                esiste = My.Computer.FileSystem.FileExists(Percorsofile & "\" & File1.Items(i))
                If esiste = True Then Kill(Percorsofile & "\" & File1.Items(i))
            End If
        Next i
        File1.Items.Clear()
        Call Carico_File()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
    End Sub

    ''' <summary>
    ''' DWG-to-PDF routine. It converts the DWG files selected in ListBoxDwgs from Text1's folder,
    ''' making either one PDF each or one combined file, and it starts a new SeldeVia.Application
    ''' for this.
    ''' </summary>
    Private Sub Execute_DWGtoPDF()
        Dim objUtil As New soltaRa.clUtility
        Dim objPDFExport As New soltaRa.clPdf(Percorsofile, System.Windows.Forms.Application.ExecutablePath)
        Dim Creapdf As Boolean = True
        Dim unicopdf As Boolean
        Dim dwgFileNames As New List(Of String)
        Dim outPdfFileName As String
        Dim objDataSource As New soltaRa.clDataFileList

        outPdfFileName = ""
        ObjIntellicad = New SeldeVia.Application()

        g_dwgLanguage = Me.ComboLanguage.SelectedIndex
        g_dwgCrossPointer = Me.CheckBoxCrossPointer.Checked

        ' Option mapping: RadioPdf1 and RadioPdf3 set unicopdf, and RadioPdf2 and RadioPdf3 clear
        ' Creapdf. Example: RadioPdf3 gives unicopdf True and Creapdf False. With CheckBoxPDF
        ' cleared no radio is checked, which gives unicopdf False and Creapdf True.
        If RadioPdf1.Checked Or RadioPdf3.Checked Then
            unicopdf = True
        Else
            unicopdf = False
        End If

        If RadioPdf3.Checked Or RadioPdf2.Checked Then
            Creapdf = False
        End If

        ' Impostazione delle righe del database con il percorso
        objDataSource.setDataFileList(Me.ListBoxDwgs, Me.Text1.Text, ObjIntellicad)
        ' SelectedItems follows list order, so the order set with ButtonUp and ButtonDown is the
        ' order in which names reach convertDwgToPDF. Names whose file no longer exists are
        ' dropped.
        For Each dwgFileName As String In Me.ListBoxDwgs.SelectedItems
            outPdfFileName = Me.Text1.Text + "\" + dwgFileName
            If System.IO.File.Exists(outPdfFileName) Then
                dwgFileNames.Add(outPdfFileName)
            End If
        Next

        ' Esporta PDF
        If dwgFileNames.Count > 0 Then
            ' For a combined PDF the name is asked first, and an empty name ends the routine
            ' before anything is converted.
            If unicopdf Then
                outPdfFileName = objUtil.GetPDFFileName(Percorso_text1, objUtil.GetResourceString("ESPBuildOnePDF"))
                If outPdfFileName = "" Then
                    ' Annullato!
                    Exit Sub
                End If
            End If

            objUtil.convertDwgToPDF(Me, objPDFExport, Text1.Text, Percorso_text1, unicopdf, Creapdf,
                                    g_dwgCrossPointer, AddressOf PCAD_SetWindowToPlot,
                                    dwgFileNames, objDataSource, g_dwgLanguage)

            ' In combined mode the PDF is written here, after every file has been converted;
            ' per-file mode makes no createPDF call here.
            If unicopdf Then
                objPDFExport.createPDF(outPdfFileName)
                objPDFExport.emptyTemporaryFolder()
            End If

            ' Esce da IntelliCad
            Call Disabilita_IntelliCAD111()
            ' The application exits only when at least one selected file existed; otherwise the
            ' method returns and the form stays open.
            System.Windows.Forms.Application.Exit()
        End If
    End Sub

#End Region

#Region "Buttons"

    Private Sub ButtonAbout_Click(sender As Object, e As EventArgs) Handles ButtonAbout.Click
        MessageBox.Show("pelvoDex API 8.0" + vbCrLf + vbCrLf _
        + "This application incorporates Teigha® software pursuant to a license agreement with Open Design Alliance. Teigha® Copyright © 2002-2018 by Open Design Alliance. All rights reserved.",
            "Informazioni su...", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Disposes the SeldeVia object on every close of the form, including Label6_Click and
    ''' CANCEL_Click.
    ''' </summary>
    Private Sub FrmInizio_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not ObjIntellicad Is Nothing Then
            ObjIntellicad.Dispose()
        End If
    End Sub

#End Region

#Region "Dwg export"

    ''' <summary>
    ''' Switches to DWG-to-PDF mode and lists the .dwg files of the destination folder (Text1),
    ''' names only. The freshly filled list has no selection, so the final call disables Run until a
    ''' file is picked.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Dim objUtil As New soltaRa.clUtility

        ActiveSectionForm(objUtil, False)
        ListBoxDwgs.Items.Clear()
        ' GetFiles throws if the folder in Text1 does not exist. The extension is compared in any
        ' case, as the drawings are saved as .DWG.
        Dim myFiles As String() = System.IO.Directory.GetFiles(Me.Text1.Text).Where(Function(f) System.IO.Path.GetExtension(f).ToLower() = ".dwg").ToArray()
        For Each dwgFile In myFiles
            ListBoxDwgs.Items.Add(System.IO.Path.GetFileName(dwgFile))
        Next
        ListBoxDwgs_SelectedIndexChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Back to export mode. Run is re-enabled from File1's current selection, which is kept while
    ''' the list is hidden.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim objUtil As New soltaRa.clUtility
        ActiveSectionForm(objUtil, True)
        File1_SelectedIndexChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Checking selects RadioPdf2 as the default, and clearing unchecks it. The three lines after the
    ''' If then clear the other options in both cases.
    ''' </summary>
    Private Sub CheckBoxPDF_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxPDF.CheckedChanged
        If CheckBoxPDF.Checked Then
            RadioPdf.Enabled = True
            RadioPdf1.Enabled = True
            RadioPdf2.Enabled = True
            RadioPdf3.Enabled = True
            RadioPdf2.Checked = True
        Else
            RadioPdf.Enabled = False
            RadioPdf1.Enabled = False
            RadioPdf2.Enabled = False
            RadioPdf3.Enabled = False
            RadioPdf2.Checked = False
        End If
        RadioPdf.Checked = False
        RadioPdf1.Checked = False
        RadioPdf3.Checked = False
    End Sub

    ''' <summary>
    ''' Moves the single selected DWG up one place by removing and reinserting its text, then
    ''' reselects it; example: index 2 moves to 1. At the top nothing happens. With several items
    ''' selected, the MoveElement message is shown instead.
    ''' </summary>
    Private Sub ButtonUp_Click(sender As Object, e As EventArgs) Handles ButtonUp.Click
        Dim objUtil As New soltaRa.clUtility
        If ListBoxDwgs.SelectedItems.Count = 1 Then
            Dim index = ListBoxDwgs.SelectedIndex
            If index > 0 Then
                Dim itemText = ListBoxDwgs.SelectedItem.ToString()
                ListBoxDwgs.Items.RemoveAt(index)
                ListBoxDwgs.Items.Insert(index - 1, itemText)
                ListBoxDwgs.SelectedIndex = index - 1
            End If
        ElseIf ListBoxDwgs.SelectedItems.Count > 1 Then
            MessageBox.Show(objUtil.GetResourceString("MoveElement"))
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ButtonUp_Click; the last item cannot move further down.
    ''' </summary>
    Private Sub ButtonDown_Click(sender As Object, e As EventArgs) Handles ButtonDown.Click
        Dim objUtil As New soltaRa.clUtility
        If ListBoxDwgs.SelectedItems.Count = 1 Then
            Dim index = ListBoxDwgs.SelectedIndex
            If index < ListBoxDwgs.Items.Count - 1 Then
                Dim itemText = ListBoxDwgs.SelectedItem.ToString()
                ListBoxDwgs.Items.RemoveAt(index)
                ListBoxDwgs.Items.Insert(index + 1, itemText)
                ListBoxDwgs.SelectedIndex = index + 1
            End If
        ElseIf ListBoxDwgs.SelectedItems.Count > 1 Then
            MessageBox.Show(objUtil.GetResourceString("MoveElement"))
        End If
    End Sub

#End Region

#Region "Gestione spostamento Form"
    ''' <summary>
    ''' Lets the form be dragged from its client area. Releasing the mouse capture and sending a
    ''' caption button-down message hands the move to Windows. The message goes to the foreground
    ''' window, which is this form right after the click.
    ''' </summary>
    Private Sub FrmInizio_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Left Then
            ReleaseCapture()
            SendMessage(GetForegroundWindow(), WM_NCLBUTTONDOWN, HT_CAPTION, 0)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the press to FrmInizio_MouseDown.
    ''' </summary>
    Private Sub TextBox2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        FrmInizio_MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Opens the custom-logo help document. It first tries PercorsoPath plus the resource file
    ''' name. It then lower-cases the path and turns "\bin\cad\" into "\bin\", and finally removes
    ''' any "\cad\". Example: "C:\App\bin\cad\logo.pdf" falls back to "c:\app\bin\logo.pdf". If no
    ''' variant exists nothing happens.
    ''' </summary>
    Private Sub PictureInfo2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureInfo2.Click
        Dim objUtil As New soltaRa.clUtility
        Dim insertCustomLogoPath As String

        insertCustomLogoPath = PercorsoPath & "\" & objUtil.GetResourceString("InsertCustomLogoInfoDoc")
        If (Not System.IO.File.Exists(insertCustomLogoPath)) Then
            insertCustomLogoPath = insertCustomLogoPath.ToLower().Replace("\bin\cad\", "\bin\")
        End If

        If (Not System.IO.File.Exists(insertCustomLogoPath)) Then
            insertCustomLogoPath = insertCustomLogoPath.ToLower().Replace("\cad\", "\")
        End If

        If System.IO.File.Exists(insertCustomLogoPath) Then
            System.Diagnostics.Process.Start(insertCustomLogoPath)
        End If
    End Sub

    ''' <summary>
    ''' Shows, as a message, the same hint that LocalizeForm put in the tooltip for the current
    ''' mode.
    ''' </summary>
    Private Sub PictureInfo1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureInfo1.Click
        Dim objUtil As New soltaRa.clUtility

        If Not File1.Visible Then
            MsgBox(objUtil.GetResourceString("AvailableFilesInfoDWGBuild"))
        Else
            MsgBox(objUtil.GetResourceString("AvailableFilesInfoBuild"))
        End If
    End Sub

    ''' <summary>
    ''' Draws a 1 px dark gray border. DrawRectangle covers width + 1 by height + 1 pixels, so the
    ''' -1 keeps the right and bottom edges inside the form.
    ''' </summary>
    Private Sub FrmInizio_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'Draw a border on the form
        Dim p As New Pen(Brushes.DarkGray, 1)
        e.Graphics.DrawRectangle(p, New System.Drawing.Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
    End Sub

    ''' <summary>
    ''' Closing here raises FormClosing, which disposes the SeldeVia object; unlike CANCEL_Click, it
    ''' does not call Application.Exit itself.
    ''' </summary>
    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets a drag start from TextBox1 as well.
    ''' </summary>
    Private Sub TextBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseDown
        FrmInizio_MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Run is enabled only while File1 has a selection, so the button starts the file routine only
    ''' with at least one file selected.
    ''' </summary>
    Private Sub File1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles File1.SelectedIndexChanged
        If File1.SelectedIndices.Count > 0 Then
            CmdPCP1.Enabled = True
        Else
            CmdPCP1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule for ListBoxDwgs in DWG-to-PDF mode.
    ''' </summary>
    Private Sub ListBoxDwgs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDwgs.SelectedIndexChanged
        If ListBoxDwgs.SelectedIndices.Count > 0 Then
            CmdPCP1.Enabled = True
        Else
            CmdPCP1.Enabled = False
        End If
    End Sub

#End Region

End Class
End Namespace

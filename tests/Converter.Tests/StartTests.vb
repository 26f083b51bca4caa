Imports System.Reflection

''' <summary>The start form's own jobs: its list of export files, destination folder, modes and buttons.</summary>
Public Class StartTests
    Inherits ConverterTest

    <Fact>
    Public Sub StartListsTheExportFilesWithTheLanguageFilesCaptions()
        ' notes.txt isn't an export type and is left off the list, which shows the bt, mt, mod, mi
        ' order rather than the order written.
        For Each name In {"board_[Q1].bt", "line.mt", "panel.mi", "frame.mod", "notes.txt"}
            WriteExport(name)
        Next

        Dim form = Start()

        ' A sheet number of one digit gets a leading zero on disk and in the list.
        Assert.Equal({"board_[Q01].bt", "line.mt", "frame.mod", "panel.mi"}, form.File1.Items.Cast(Of String))
        ' The rename from Q1 to Q01 is made on disk, not only in the list.
        Assert.True(File.Exists(Path.Combine(Export, "board_[Q01].bt")))
        Assert.Equal("&Process", form.CmdPCP1.Text)
        Assert.Equal("Destination folder", form.Label1.Text)
        ' The trailing spaces are part of the caption as it stands.
        Assert.Equal("Available files     ", form.GroupBox3.Text)
        Assert.Equal({"Italian", "English"}, form.ComboLanguage.Items.Cast(Of String))
        Assert.Equal("DWG 2010", form.ComboBoxDWGVersion.Text)
        Assert.Equal(Destination, form.Text1.Text)
        ' With nothing selected the Process button starts disabled.
        Assert.False(form.CmdPCP1.Enabled)
    End Sub

    <Fact>
    Public Sub TheDestinationChosenIsReadBackAtTheNextStart()
        Dim chosen = Directory.CreateDirectory(Path.Combine(Destination, "drawings")).FullName
        Dim form = Start()

        WithDialogs(Sub() form.Cmd_cambiadir.PerformClick(),
                    Sub(browser)
                        ' The user picks the folder in the dialog's tree, which hands it to its FolderBrowserDialog.
                        Dim folders = browser.Controls.OfType(Of TreeView).Single()
                        ' GetField returns Nothing if the tree's type has no such non-public
                        ' field, and GetValue then throws, so this step depends on that field's
                        ' name.
                        CType(folders.GetType().GetField("parentDialog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(folders), FolderBrowserDialog).SelectedPath = chosen
                        browser.AcceptButton.PerformClick()
                    End Sub)

        Assert.Equal(chosen, form.Text1.Text)
        ' Clearing the default instance makes Start build a new form, so the path must come from
        ' what was stored, not from the old text box.
        My.Forms.FrmInizio = Nothing
        Assert.Equal(chosen, Start().Text1.Text)
    End Sub

    <Fact>
    Public Sub WithoutADestinationTheDocumentsFolderIsTakenAndKept()
        ' Percorso in FileDati is emptied first; Start then falls back to the Personal folder and
        ' writes it back to the same key.
        NordeZo.Read_Writeini.WriteINI("FileDati", "Percorso", "")
        Dim documents = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        Assert.Equal(documents, Start().Text1.Text)
        Assert.Equal(documents, NordeZo.Read_Writeini.ReadINI("FileDati", "Percorso"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedFilesAndReloadsTheList()
        For Each name In {"a.bt", "b.mt", "c.mod"}
            WriteExport(name)
        Next
        Dim form = Start()

        form.File1.SetSelected(0, True)
        ' Indices 0 and 2 are a.bt and c.mod, and Button2 removes both from the folder as well as
        ' from the list.
        form.File1.SetSelected(2, True)
        form.Button2.PerformClick()

        Assert.Equal({"b.mt"}, form.File1.Items.Cast(Of String))
        Assert.Equal({"b.mt"}, Directory.GetFiles(Export).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub TheDwgToPdfModeListsTheDestinationsDrawingsInAnOrderToSet()
        For Each name In {"a.dwg", "b.dwg", "c.dwg"}
            File.WriteAllText(Path.Combine(Destination, name), "")
        Next
        File.WriteAllText(Path.Combine(Destination, "a.pdf"), "")
        Dim form = Start()

        Click(form.LinkLabel2)
        Dim listed = form.ListBoxDwgs.Items.Cast(Of String).ToList()
        ' The order on screen isn't fixed, so it is sorted to compare; a.pdf isn't listed.
        Assert.Equal({"a.dwg", "b.dwg", "c.dwg"}, listed.OrderBy(Function(name) name))
        Assert.True(form.ListBoxDwgs.Visible)
        Assert.False(form.File1.Visible)
        Assert.Equal("Make PDF", form.CmdPCP1.Text)

        form.ListBoxDwgs.SelectedIndex = 0
        ' ButtonDown swaps the selected drawing with the next and the selection follows it to
        ' index 1; ButtonUp then restores the first order.
        form.ButtonDown.PerformClick()
        Assert.Equal({listed(1), listed(0), listed(2)}, form.ListBoxDwgs.Items.Cast(Of String))
        Assert.Equal(1, form.ListBoxDwgs.SelectedIndex)
        form.ButtonUp.PerformClick()
        Assert.Equal(listed, form.ListBoxDwgs.Items.Cast(Of String))
        ' Only one drawing moves at a time.
        form.ListBoxDwgs.SetSelected(2, True)
        ' SetSelected adds index 2 to the selection, so two are selected and the move is refused
        ' with the order unchanged.
        Assert.Equal({"Select one element only to move."}, WithDialogs(Sub() form.ButtonDown.PerformClick()))
        Assert.Equal(listed, form.ListBoxDwgs.Items.Cast(Of String))

        Click(form.LinkLabel1)
        Assert.True(form.File1.Visible)
        Assert.False(form.ListBoxDwgs.Visible)
        Assert.Equal("&Process", form.CmdPCP1.Text)
    End Sub

    <Fact>
    Public Sub AboutHelpAndCloseControls()
        Dim form = Start()

        Dim shown = WithDialogs(Sub()
                                    ' The designer hides the About button.
                                    Click(form.ButtonAbout)
                                    Click(form.PictureInfo1)
                                    ' The custom logo's document isn't beside the program: nothing opens.
                                    Click(form.PictureInfo2)
                                End Sub)

        ' The About text comes first, then PictureInfo1's help text, and nothing from
        ' PictureInfo2.
        Assert.StartsWith("pelvoDex API 8.0", shown(0))
        Assert.Equal({"The export files left in the Export folder of %TEMP%: select the ones to turn into drawings."}, shown.Skip(1))
        Click(form.Label6)
        Assert.True(form.IsDisposed)
        form = Start()
        form.CANCEL.PerformClick()
        Assert.True(form.IsDisposed)
        ' CANCEL closes the form as Label6 does and also sets ANNULL.
        Assert.True(NordeZo.Module1.ANNULL)
    End Sub
End Class

Imports System.Text.RegularExpressions

''' <summary>The run's options: the alternative mode, the PDFs, the EleCAE export, and the second mode, PDFs from drawings.</summary>
Public Class OutputTests
    Inherits ConverterTest

    ''' <summary>
    ''' The smallest data each test writes: a reference and one block, hgk27 for the board and
    ''' ARRIVO.EMF for the line.
    ''' </summary>
    Private Shared ReadOnly BtFile As String() = {"ref=Q1", "..endpln", ".car", "dwg=hgk27"}
    Private Shared ReadOnly MtFile As String() = {"ref=MT1", "..endpln", ".com", "emf=ARRIVO.EMF"}

    ''' <summary>The texts of each page of a PDF, with the colours they are drawn in.</summary>
    Private Shared Function Pages(pdf As String) As List(Of String)
        ' Each stream-to-endstream body counts as one page, matched lazily across lines so a match
        ' stops at its own endstream; the counts below hold only while every stream in the file is
        ' a page's uncompressed content.
        Return Regex.Matches(File.ReadAllText(pdf), "stream\r?\n(.*?)endstream", RegexOptions.Singleline).Cast(Of Match)().Select(Function(page) page.Groups(1).Value).ToList()
    End Function

    ''' <summary>Answers the save dialog that asks for the name of the one PDF with its proposal, in the destination.</summary>
    Private Shared Sub Save(dialog As Form)
        ' Single throws unless the dialog has exactly one Save button.
        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Save").PerformClick()
    End Sub

    <Fact>
    Public Sub AlternativeModeDrawsOnTheEmptyModelWithTheAltSheetTypes()
        WriteExport("board.bt", BtFile)
        WriteExport("line.mt", MtFile)
        Dim form = Start()
        form.CheckCarpAlt.Checked = True

        Assert.Empty(Convert(form))

        ' The alternative mode adds an att_dim_box with empty HEIGHT, WIDTH and DEPTH to each
        ' drawing, and records USERI5 as 18 for the board and 17 for the line.
        Assert.Equal({"hgk27 105 270", "hgk27 105 266.3", "att_dim_box 75 15 HEIGHT= WIDTH= DEPTH="}, Inserts("board.DWG"))
        Assert.Contains("VAR USERI5 18", File.ReadAllLines(Path.Combine(Destination, "board.DWG")))
        Assert.Equal({"arrivo 75 105", "att_dim_box 75 15 HEIGHT= WIDTH= DEPTH="}, Inserts("line.DWG"))
        Assert.Contains("VAR USERI5 17", File.ReadAllLines(Path.Combine(Destination, "line.DWG")))
    End Sub

    <Fact>
    Public Sub OnePdfPerDrawingInColourOrMonochrome()
        WriteExport("board.bt", BtFile)
        WriteExport("line.mt", MtFile)
        Dim form = Start()
        form.CheckBoxPDF.Checked = True
        form.RadioPdf.Checked = True

        Assert.Empty(Convert(form))

        ' Each drawing's first sheet and its one content sheet.
        Dim pages = OutputTests.Pages(Path.Combine(Destination, "board.pdf"))
        Assert.Equal(2, pages.Count)
        ' In PDF content, 0 0 1 rg sets the fill to pure blue, so its presence marks a colour
        ' page, and (Q1) Tj draws the text Q1.
        Assert.Contains("0 0 1 rg", pages(0))
        Assert.Contains("(Q1) Tj", pages(0))
        Assert.Equal(2, OutputTests.Pages(Path.Combine(Destination, "line.pdf")).Count)

        WriteExport("board.bt", BtFile)
        form = Restart()
        form.CheckBoxPDF.Checked = True
        ' After a restart RadioPdf2 is the option set, and with it the board's first page has no
        ' blue.
        Assert.True(form.RadioPdf2.Checked)
        Convert(form)
        Assert.DoesNotContain("0 0 1 rg", OutputTests.Pages(Path.Combine(Destination, "board.pdf"))(0))

        ' The PDF mode, whose box is checked for its user, and back: the build makes no PDF.
        File.Delete(Path.Combine(Destination, "board.pdf"))
        WriteExport("board.bt", BtFile)
        form = Restart()
        Click(form.LinkLabel2)
        Click(form.LinkLabel1)
        Convert(form)
        Assert.False(File.Exists(Path.Combine(Destination, "board.pdf")))
    End Sub

    <Fact>
    Public Sub OnePdfForAllDrawingsAtTheNameAsked()
        WriteExport("board.bt", BtFile)
        WriteExport("line.mt", MtFile)
        Dim form = Start()
        form.CheckBoxPDF.Checked = True
        form.RadioPdf3.Checked = True

        ' The single-PDF option asks for a file name, so Save answers that dialog and Save As is
        ' the only dialog shown.
        Assert.Equal({"Save As"}, Convert(form, AddressOf Save))

        Dim pages = OutputTests.Pages(Path.Combine(Destination, "Drawings.pdf"))
        ' Two pages per drawing, board first: Q1 on page 0 and MT1 on page 2, no page in blue, and
        ' no per-drawing PDF.
        Assert.Equal(4, pages.Count)
        Assert.Contains("(Q1) Tj", pages(0))
        Assert.Contains("(MT1) Tj", pages(2))
        Assert.DoesNotContain(pages, Function(page) page.Contains("0 0 1 rg"))
        Assert.False(File.Exists(Path.Combine(Destination, "board.pdf")))
    End Sub

    <Fact>
    Public Sub EleCaeExportTagsTheFramedDrawingByGridCellAndFreezesTheOtherLayers()
        WriteExport("board.bt", BtFile)
        Dim form = Start()
        form.CheckEleCAE.Checked = True

        Assert.Empty(Convert(form))

        ' The EleCAE export is a second drawing beside board.DWG, and only it carries the
        ' EleCAE_ZALLANEX record.
        Dim drawing = File.ReadAllLines(Path.Combine(Destination, "board-ElettraCAD.DWG"))
        Assert.Contains("LAYER CARTIGLIO CURRENT COLOR 5", drawing)
        Assert.Contains("LAYER LINGUA_IT FROZEN", drawing)
        Assert.Contains("VAR INSUNITS 0", drawing)
        Assert.Contains("XDATA 1001 EleCAE_ZALLANEX 1071 1 1010 -10 -30 0", drawing)
        Assert.DoesNotContain("EleCAE_ZALLANEX", File.ReadAllText(Path.Combine(Destination, "board.DWG")))
    End Sub

    <Fact>
    Public Sub DwgToPdfMakesOnePdfOfTheDrawingsInTheOrderSet()
        WriteExport("board.bt", BtFile)
        WriteExport("line.mt", MtFile)
        Convert(Start())
        Dim form = Restart()
        Click(form.LinkLabel2)
        form.ListBoxDwgs.SelectedItem = "line.DWG"
        ' The listing order isn't fixed, so line.DWG is moved up only when it is second;
        ' SetSelected then adds the other drawing to the selection.
        If form.ListBoxDwgs.SelectedIndex = 1 Then form.ButtonUp.PerformClick()
        form.ListBoxDwgs.SetSelected(1, True)
        form.RadioPdf1.Checked = True

        Assert.Equal({"Save As"}, WithDialogs(Sub() form.CmdPCP1.PerformClick(), AddressOf Save))

        Dim pages = OutputTests.Pages(Path.Combine(Destination, "Drawings.pdf"))
        Assert.Equal(4, pages.Count)
        ' Pages follow the list order, line first; here the board's page is blue, unlike in the
        ' one-PDF build of the converter.
        Assert.Contains("(MT1) Tj", pages(0))
        Assert.Contains("(Q1) Tj", pages(2))
        Assert.Contains("0 0 1 rg", pages(2))

        ' A drawing that can't be read is reported, and the others still get their PDF.
        File.WriteAllText(Path.Combine(Destination, "bad.DWG"), "not a drawing")
        form = Restart()
        Click(form.LinkLabel2)
        For i = 0 To form.ListBoxDwgs.Items.Count - 1
            form.ListBoxDwgs.SetSelected(i, True)
        Next
        ' The one dialog names bad.DWG, and board.pdf shows the readable drawings went on to their
        ' own PDF files.
        Assert.Contains("bad.DWG", Assert.Single(WithDialogs(Sub() form.CmdPCP1.PerformClick())))
        Assert.True(File.Exists(Path.Combine(Destination, "board.pdf")))
    End Sub
End Class

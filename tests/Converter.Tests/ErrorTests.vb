''' <summary>What stops a conversion: a block that is missing, a drawing that can't be written or made.</summary>
Public Class ErrorTests
    Inherits ConverterTest

    <Fact>
    Public Sub AMissingBlockIsReportedAndLoggedAndTheNextFilesAreStillDone()
        ' Board and line each name a block the blocchi folder lacks, while frame and panel name
        ' blocks it has, so the run must report two failures and still convert the files after
        ' them.
        WriteExport("board.bt", "ref=Q1", "..endpln", ".car", "dwg=NOSUCH")
        ' FRM_mt goes on to Premoannulla (form closed, Application.Exit) in the middle of the run.
        WriteExport("line.mt", "ref=MT1", "..endpln", ".com", "emf=NOSUCH.EMF")
        WriteExport("frame.mod", "ref=M1", "..endpln", "CARP_N=1", "CARP_EMF=FRAME")
        WriteExport("panel.mi", "ref=C1", "..endpln", ".car", "dwg=CENTR12")
        Dim form = Start()
        form.Chk_opne.Checked = True

        Dim shown = Convert(form)

        ' The expected path joins Program, with any trailing slash trimmed, to the block name in
        ' lower case; the same path appears in the dialogs and in both log lines.
        Dim block = Program.TrimEnd("/"c) & "\blocchi\nosuch.dwg"
        Dim missing = "Block " & block & " is missing: the file is not converted."
        Dim errors = "Errors were found: see ErrorLog.txt in " & Destination & "."
        ' Each failing file shows its own missing-block message and the errors notice is shown
        ' twice, so two failures give four dialogs.
        Assert.Equal({missing, missing, errors, errors}, shown)
        Assert.Equal({"Manca blocco " & block & " rielaborare file:" & Export & "\board.bt",
                      "Manca blocco " & block & " rielaborare file:" & Export & "\line.mt"}, File.ReadAllLines(Path.Combine(Destination, "ErrorLog.txt")))
        ' The files to convert again are kept.
        Assert.Equal({"board.bt", "line.mt"}, Directory.GetFiles(Export).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
        ' What was drawn before the missing block is saved.
        Assert.Empty(Inserts("board.DWG").Where(Function(b) Not b.StartsWith("att_")))
        Assert.Equal("frame 90 280", Inserts("frame.DWG")(0))
        Assert.Equal("centr12 105 245 PUNTO0=20:-30$20:-80", Inserts("panel.DWG")(0))
    End Sub

    <Fact>
    Public Sub ADrawingThatCannotBeWrittenStopsTheRun()
        WriteExport("board.bt", "ref=Q1", "..endpln")
        WriteExport("line.mt", "ref=MT1", "..endpln")
        ' A folder named board.DWG takes the drawing's path, so writing it fails; line.DWG is
        ' never made and both export files stay, so the run ends at the first failure.
        Directory.CreateDirectory(Path.Combine(Destination, "board.DWG"))

        Assert.Equal({Destination & "\board.DWG cannot be written."}, Convert(Start()))

        Assert.False(File.Exists(Path.Combine(Destination, "line.DWG")))
        Assert.Equal(2, Directory.GetFiles(Export).Length)
    End Sub

    <Fact>
    Public Sub AGeneratorWithoutItsTemplateReportsItAndStops()
        WriteExport("villa.knx", ".PRJD", "NOME_PROGETTO=Villa")
        Dim template = Path.Combine(Program, "blocchi", "knxtemplate.dwg")
        ' The template is renamed aside and put back in Finally, so later tests find it even when
        ' the assertion fails.
        File.Move(template, template & ".away")
        Try
            Assert.StartsWith("CreateNewDrawing : ", Assert.Single(Convert(Start())))
        Finally
            File.Move(template & ".away", template)
        End Try
    End Sub
End Class

''' <summary>
''' NordeZo's switchboard drawings, one export file each, from FrmInizio's CmdPCP1: the template, the blocks the
''' file names at the places it gives, the title blocks filled, the empty sheets erased, the drawing saved in the
''' destination and the export file deleted. The test blocks (tests/Converter.Tests/blocchi) stand in the user's
''' block library.
''' </summary>
Public Class BoardTests
    Inherits ConverterTest

    ''' <summary>
    ''' The .bt export gives the header fields ref, desc and QUADRO_H, the enclosure under .car and
    ''' a plate under .ufu with its SIGLA_DWG. The test compares the whole sequence of block
    ''' references, so order matters as well as content.
    ''' </summary>
    <Fact>
    Public Sub BtPlacesTheEnclosureAndItsPlateFromThePunto0Origins()
        WriteExport("board.bt", "ref=Q1", "desc=Quadro generale", "QUADRO_H=2000", "..endpln", ".car", "dwg=ENCL", "l=100000", ".ufu", "h=50000", "dwg=PLATE", "SIGLA_DWG=QF1")

        ' Convert returns the text of each dialog shown during the run, so an empty list means the
        ' run showed no message.
        Assert.Empty(Convert(Start()))

        Dim blocks = Inserts("board.DWG")
        ' Expected order: enclosure, the plate carrying SIGLA_DWG as N.APP, the program title
        ' block, the dimension box with QUADRO_H as HEIGHT, then the sheet title block. WIDTH and
        ' DEPTH stay empty because the export gives neither.
        Assert.Equal({"encl 105 270 PUNTO0=10:-30", "plate 115 190 PUNTO0=5:-5 N.APP=QF1",
                      "att_prog_bt 0 330 NOME-QUADRO1=Q1 NOME-QUADRO2=Quadro generale DI=1 FILE=board.DWG NUMFOG= NUMFOGSEG=",
                      "att_dim_box 292 432 HEIGHT=2000 WIDTH= DEPTH=",
                      "att_tav_bt 0 0 NOME-QUADRO1=Q1 NOME-QUADRO2=Quadro generale DI=1 FILE=board.DWG NUMFOG= NUMFOGSEG="}, blocks)
        ' The sheet type is kept in USERI5: 8 here, against 2 for .elu and 6 for .soc in the
        ' CALVELIX tests.
        Assert.Contains("VAR USERI5 8", File.ReadAllLines(Path.Combine(Destination, "board.DWG")))
        ' A converted export is removed from the Export folder. An incomplete one stays, as the
        ' CALVELIX incomplete-export test checks.
        Assert.False(File.Exists(Path.Combine(Export, "board.bt")))
    End Sub

    <Fact>
    Public Sub MtPlacesTheEmfBlockAndNumbersTheSheets()
        ' ARRIVO.EMF reaches block arrivo through the EMF-DWG.csv rows that ConverterTest writes
        ' at start.
        WriteExport("line.mt", "ref=MT1", "desc=Cabina", "..endpln", ".com", "emf=ARRIVO.EMF", "larghezza=900")

        Assert.Empty(Convert(Start()))

        Dim blocks = Inserts("line.DWG")
        Assert.Equal("arrivo 75 105", blocks(0))
        Assert.StartsWith("att_prog_mt 0 330 NOME-QUADRO1=MT1 NOME-QUADRO2=Cabina", blocks(1))
        Assert.Contains(" FILE=line.DWG DI=1 ", blocks(1))
        ' NUMFOGSEG "--" stands where a sheet with a sequel gives the next sheet's number, as the
        ' .elb test shows with NUMFOG=1 NUMFOGSEG=2.
        Assert.EndsWith(" NUMFOG=2 NUMFOGSEG=--", blocks(1))
        Assert.False(File.Exists(Path.Combine(Export, "line.mt")))
    End Sub

    <Fact>
    Public Sub MiPutsTheModulesOnTheFirstRailOfTheBox()
        WriteExport("panel.mi", "ref=C1", "desc=Centralino", "..endpln", ".car", "dwg=CENTR12", "l=300000", ".ufu", "emf=MCB.EMF", "emf=MCB.EMF")

        Assert.Empty(Convert(Start()))

        Dim blocks = Inserts("panel.DWG")
        ' Only the first three references are compared. The box carries two PUNTO0 origins joined
        ' by "$", and both mcb modules land at the same point.
        Assert.Equal({"centr12 105 245 PUNTO0=20:-30$20:-80", "mcb 125 215", "mcb 125 215"}, blocks.Take(3))
        Assert.Contains(blocks, Function(b) b.StartsWith("att_prog_centr 0 330 NOME-QUADRO1=C1 NOME-QUADRO2=Centralino DI=1 FILE=panel.DWG"))
        Assert.False(File.Exists(Path.Combine(Export, "panel.mi")))
    End Sub

    <Fact>
    Public Sub ModDrawsTheFrameThePlateOutlineAndThePlate()
        ' A .mod export gives frame and plate sizes as header keys (CARP_, PIASTRA_) rather than
        ' in a .car section.
        WriteExport("frame.mod", "ref=M1", "desc=Quadro modulare", "..endpln", "CARP_N=1", "CARP_L=600", "CARP_H=800", "CARP_EMF=FRAME",
                    "PIASTRA_L=500", "PIASTRA_H=700", ".ufu", "dwg=PLATE", "posx=100", "posy=50")

        Assert.Empty(Convert(Start()))

        Dim blocks = Inserts("frame.DWG")
        Assert.Contains("frame 90 280", blocks)
        ' The ufu gives no SIGLA_DWG, so N.APP is empty.
        Assert.Contains("plate 105 275 PUNTO0=5:-5 N.APP=", blocks)
        Assert.Contains(blocks, Function(b) b.StartsWith("att_prog_bt 0 330 NOME-QUADRO1=M1 NOME-QUADRO2=Quadro modulare"))
        ' The outline is checked only as a count of LINE records in the whole drawing file, so any
        ' other line drawn would change this four.
        Assert.Equal(4, File.ReadAllLines(Path.Combine(Destination, "frame.DWG")).Count(Function(line) line.StartsWith("LINE ")))
        Assert.False(File.Exists(Path.Combine(Export, "frame.mod")))
    End Sub
End Class

''' <summary>CALVELIX's drawing forms, each reached from the start form's list of export files.</summary>
Public Class CalvelixFormsTests
    Inherits CalvelixTest

    ''' <summary>
    ''' A low-voltage board fed from the mains (GEN), with a circuit column for each "name=kW" given,
    ''' each with an IMT switch: GEN and IMT are blocks of the test, IMT a block type of slot 1.
    ''' </summary>
    Private Function Switchboard(ParamArray circuits As String()) As String()
        ' gen is a single line with no attributes, so its insert carries no tags.
        Block("gen", "LINE 0 0 0 0 0 10 0")
        ' The three ATTDEFs define the CIRC_NUM, DESCRIZIONE1 and APP_TIPO tags that each imt
        ' insert is expected to carry.
        Block("imt", "LINE 0 0 -10 0 0 10 0", "ATTDEF 0 2 6 0 2 CIRC_NUM """" """"", "ATTDEF 0 2 2 0 2 DESCRIZIONE1 """" """"", "ATTDEF 0 2 -2 0 2 APP_TIPO """" """"")
        ' Without this row the IMT type is reported missing, as the IMX test shows with a type
        ' that has no row.
        BlockType("IMT;IMT.DWG;1")
        ' Ten header lines: project, plant and main column 1, which holds the mains-fed GEN
        ' component.
        Dim lines As New List(Of String) From {".PRJD", "NOME_PROGETTO=Demo", ".PLNT", "NOME_QUADRO=QG",
            ".ECOL 1", "MARCATURA=0", "ALIMENTAZIONE=Rete", ".ECOM GEN", "TIPO=GEN", ".END ECOM GEN"}
        For Each circuit In circuits
            ' The column number is the line count so far, which makes each .ECOL number unique and
            ' matched by its .END ECOL. With the 10 header lines and 10 lines per circuit,
            ' circuits get 10, 20, 30.
            Dim column = lines.Count
            ' MARCATURA is the circuit's 1-based position. SIGLATURA takes the text before "=",
            ' and POT_ATTIVA the text after it.
            lines.AddRange({".ECOL " & column, "LIVELLO=1", "MARCATURA=" & Array.IndexOf(circuits, circuit) + 1, "SIGLATURA=[Q] " & circuit.Split("="c)(0),
                            "POT_ATTIVA=" & circuit.Split("="c)(1), ".ECOM IMT", "TIPO=IMT", "INT_NOME=iC60N", ".END ECOM IMT", ".END ECOL " & column})
        Next
        ' Closes column 1, the plant and the project. The incomplete-export test drops the final
        ' .END PRJD.
        Return lines.Concat({".END ECOL 1", ".END PLNT", ".END PRJD"}).ToArray()
    End Function

    <Fact>
    Public Sub TheStartFormListsCalvelixExportFilesBeforeTheOthers()
        For Each name In {"a.bt", "b.roo", "c.soc", "d.mtu", "e.mtb", "f.ups", "g.elu", "h.elb"}
            WriteExport(name)
        Next

        ' The expected order is the reverse of the order the files were written in, with the .bt
        ' file last.
        Assert.Equal({"h.elb", "g.elu", "f.ups", "e.mtb", "d.mtu", "c.soc", "b.roo", "a.bt"}, Start().File1.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub EluAndSocBecomeSingleLineDiagramsWithTheirPdfPages()
        ' Both exports share one switchboard, so the differences checked between board and plant
        ' come from the extension.
        WriteExport("board.elu", Switchboard("Luci=1.5"))
        WriteExport("plant.soc", Switchboard("Prese=2"))

        ' StartWithPdfs ticks the PDF options, so Pages can read each drawing's PDF.
        Assert.Empty(Convert(StartWithPdfs()))

        Dim board = Inserts("board.DWG")
        Assert.Contains("gen 156 1600", board)
        ' The first circuit sits at x 192. The active-power test puts the next ones at 228 and
        ' 264, 36 apart.
        Assert.Contains("imt 192 1600 CIRC_NUM=1 DESCRIZIONE1=Luci APP_TIPO=iC60N", board)
        Assert.Contains("cliv2 192 1560", board)
        Assert.Contains("sb_i-dsem 192 1600", board)
        ' The project name becomes IMPIANTO and the board name QUADRO1.
        Assert.Contains(board, Function(b) b.StartsWith("att_prog 0 1650 IMPIANTO=Demo IMPIANTO2= PROGETTO= ") AndAlso b.Contains(" QUADRO1=QG "))
        Assert.Contains("imt 192 1600 CIRC_NUM=1 DESCRIZIONE1=Prese APP_TIPO=iC60N", Inserts("plant.DWG"))
        ' The sheet type kept in the drawing: Elu, Soc.
        Assert.Contains("VAR USERI5 2", File.ReadAllLines(Path.Combine(Destination, "board.DWG")))
        Assert.Contains("VAR USERI5 6", File.ReadAllLines(Path.Combine(Destination, "plant.DWG")))
        ' Cover, two legends, the circuit sheet and the enclosure row of a drawing with no sequel (.elu1).
        Assert.Equal(9, Pages("board").Count)
        ' Index 3 is the fourth page, the circuit sheet, whose text joins the description and the
        ' switch name.
        Assert.Contains("Luci iC60N", Pages("board")(3))
        Assert.Equal(9, Pages("plant").Count)
        Assert.False(File.Exists(Path.Combine(Export, "board.elu")))
    End Sub

    <Fact>
    Public Sub ElbBecomesABlockDiagramOfNumberedSheets()
        ' Eleven boards under the main one: ten block columns fill the first sheet, the eleventh starts the second.
        WriteExport("plant.elb", {".PRJD", "NOME_PROGETTO=Demo", ".END PRJD", ".PLNT"}.Concat(Enumerable.Range(1, 11).SelectMany(
            Function(i) {".PLNT", "MARCATURA=Q" & i, "NOME_QUADRO=Quadro " & i, ".END PLNT"})).Concat({".END PLNT"}).ToArray())

        Assert.Empty(Convert(StartWithPdfs()))

        Dim plant = Inserts("plant.DWG")
        Assert.StartsWith("BLOC2 105 208 DESCRIZIONE0=Q1 DESCRIZIONE1=Quadro 1 ", plant(0))
        ' Q11 sits 450 right of Q1, the same offset as the second sheet's title block at 450 0.
        Assert.StartsWith("BLOC2 555 208 DESCRIZIONE0=Q11 ", plant(21))
        ' The first sheet's title block names sheet 2 as its sequel. The second ends with "--".
        Assert.EndsWith(" FILE=plant.DWG DI=1 TENSIONE= NEUTRO= FREQUENZA= NUMFOG=1 NUMFOGSEG=2", plant(23))
        Assert.StartsWith("att_tav_sb_bt 450 0 IMPIANTO=Demo ", plant(24))
        Assert.EndsWith(" NUMFOG=2 NUMFOGSEG=--", plant(24))
        Dim sheets = Pages("plant")
        ' One PDF page per sheet.
        Assert.Equal(2, sheets.Count)
        Assert.StartsWith("Q1 Quadro 1 ", sheets(0))
        Assert.StartsWith("A Q11 Quadro 11 ", sheets(1))
    End Sub

    <Fact>
    Public Sub MtbBecomesAMediumVoltageBlockDiagram()
        WriteExport("line.mtb", ".PRJD", "NOME_PROGETTO=Demo", ".END PRJD", ".ECAB", "MARCATURA=C1", ".END ECAB")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim line = Inserts("line.DWG")
        ' Exactly two references: the cabin block marked C1 and the sheet title block.
        Assert.Equal(2, line.Count)
        Assert.Equal("BLOC1 160 225 DESCRIZIONE0=C1", line(0))
        Assert.StartsWith("att_tav_sb_mt 0 0 IMPIANTO=Demo IMPIANTO2= PROGETTO= ", line(1))
        Assert.EndsWith(" FILE=line.DWG DI=1 KV_IMP= NEUTRO= ICC_IMP= FREQ= NUMFOG=1 NUMFOGSEG=--", line(1))
        Assert.Equal(1, Pages("line").Count)
    End Sub

    <Fact>
    Public Sub TheSecondFileOfAKindIsDrawnWholeByTheSameForm()
        For Each name In {"a.mtb", "b.mtb"}
            WriteExport(name, ".PRJD", "NOME_PROGETTO=Demo", ".END PRJD", ".ECAB", "MARCATURA=C1", ".END ECAB")
        Next

        ' No PDFs here; only the drawings are checked.
        Assert.Empty(Convert(Start()))

        ' Each drawing holds exactly BLOC1 then att_tav_sb_mt, so the second file is drawn
        ' completely too.
        Assert.All({"a", "b"}, Sub(name) Assert.Equal({"BLOC1", "att_tav_sb_mt"}, Inserts(name & ".DWG").Select(Function(b) b.Split(" "c)(0))))
    End Sub

    <Fact>
    Public Sub MtuBecomesAMediumVoltageSingleLineDiagram()
        Block("tipmt", "LINE 0 20 -290 0 400 -20 0")
        ' SCHEMI_TIPICI lists entries ending in ";" with fields split by ":", and tipmt is the
        ' test block drawn above.
        WriteExport("cells.mtu", ".PRJD", "NOME_PROGETTO=Demo", "TENSIONE=15", "SCHEMI_TIPICI=tipmt:A:1;", ".END PRJD",
                    ".CELL 1", "MARCATURA=1", "EMF_CELLA=TRAFO_U.EMF", "LUN_CELLA=1", "SIGLATURA=Arrivo", "UNP_UTENZA=15000", "UNS_UTENZA=400", "..END CELL")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim cells = Inserts("cells.DWG")
        ' RAPP_TRASF_TR joins UNP_UTENZA and UNS_UTENZA with "/", giving 15000/400. POT_TR and
        ' ISOL_TR stay empty because the cell gives no values for them.
        Assert.Contains("trafo_u 150 620 POT_TR= RAPP_TRASF_TR=15000/400 ISOL_TR=", cells)
        Assert.Contains(cells, Function(b) b.StartsWith("testi_attributi_mt 150 620 NUMERO=1 DESCRIZIONE1=Arrivo "))
        ' TENSIONE=15 shows up twice, as KV_IMP and as Q_TENS. Sheet 2 names sheet 3 as its
        ' sequel.
        Assert.Contains(cells, Function(b) b.StartsWith("att_tav_mtdati 0 330 ") AndAlso b.Contains(" KV_IMP=15 ") AndAlso b.Contains(" Q_TENS=15 ") AndAlso b.EndsWith(" NUMFOG=2 NUMFOGSEG=3"))
        ' The typical scheme, drawn below and right of its insertion point, keeps its sheet: the cover, the circuit sheet and its own.
        Assert.Contains("tipmt 455 629.5", cells)
        ' The typical scheme's own title block closes the drawing as sheet 3 with no sequel.
        Assert.Contains(cells, Function(b) b.StartsWith("att_tav_mtdati1 450 328 ") AndAlso b.EndsWith(" NUMFOG=3 NUMFOGSEG=--"))
        Assert.Equal(3, Pages("cells").Count)
    End Sub

    <Fact>
    Public Sub UpsBecomesAUpsDiagram()
        WriteExport("power.ups", ".PRJD", "NOME_PROGETTO=Demo", ".END PRJD", ".ECOM UPS", "TIPO=UPS_1", "UPS_MODELLO=X100", "UPS_PN=10", ".END ECOM")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim ups = Inserts("power.DWG")
        ' The block is named by the TIPO value and inserted at the origin, with the component's
        ' keys as attributes.
        Assert.StartsWith("UPS_1 0 0 TIPO=UPS_1 UPS_MODELLO=X100 ", ups(0))
        Assert.Contains(" UPS_PN=10 ", ups(0))
        Assert.StartsWith("att_tav -10.42 -22.68 IMPIANTO=Demo NUMFOG=1 NUMFOGSEG=-- FILE=power.DWG ", ups(1))
        Assert.Equal(1, Pages("power").Count)
    End Sub

    <Fact>
    Public Sub RooBecomesARoomBox()
        WriteExport("room.roo", ".PRJD", "NOME_PROGETTO=Demo", ".PLNT", "MARCATURA=R1", ".ECOM ROO1", "TIPO=RB4", "ZONAATIPO_USCITA1=Luce", ".END ECOM", ".END PLNT", ".END PRJD")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim room = Inserts("room.DWG")
        Assert.Contains(room, Function(b) b.StartsWith("roombox 16 1360 TIPO=RB4 ") AndAlso b.Contains(" ZONAATIPO_USCITA1=Luce"))
        Assert.Contains(room, Function(b) b.StartsWith("att_prog 0 1650 IMPIANTO=Demo IMPIANTO2= PROGETTO= "))
        ' RIF_QUADRO carries the plant's MARCATURA.
        Assert.Contains(room, Function(b) b.StartsWith("att_tav 0 1311.45 IMPIANTO=Demo ") AndAlso b.Contains(" RIF_QUADRO=R1 ") AndAlso b.Contains(" FILE=room.DWG "))
    End Sub

    <Fact>
    Public Sub AnExportWithoutItsEndIsIncompleteAndGivesNoDrawing()
        ' Only the closing .END PRJD is removed.
        WriteExport("board.elu", Switchboard("Luci=1.5").Where(Function(line) line <> ".END PRJD").ToArray())

        Dim shown = Convert(Start())

        ' This is the only message shown; no error summary follows.
        Assert.Equal({"The export file is incomplete."}, shown)
        ' FileInfo.Length throws for a missing file, so this also proves the drawing exists, just
        ' empty.
        Assert.Equal(0, New FileInfo(Path.Combine(Destination, "board.DWG")).Length)
        ' The export stays so it can be run again.
        Assert.True(File.Exists(Path.Combine(Export, "board.elu")))
    End Sub

    <Fact>
    Public Sub AnnullaDuringARunClosesTheFormAndTheDrawingBeforeItsCircuits()
        ' The program's default instance, the same form a run opens.
        Dim drawing = My.Forms.frm_unifilare_bt
        ' The user cancels as soon as the drawing form shows, while its first blocks go in.
        AddHandler drawing.Shown, Sub() drawing.BeginInvoke(New Action(AddressOf drawing.Annulla.PerformClick))

        WriteExport("board.elu", Switchboard("Luci=1.5"))

        Convert(StartWithPdfs())

        ' ANNULL stays set after the run, which is why CalvelixTest's constructor clears it.
        Assert.True(CALVELIX.Module1.ANNULL)
        Assert.True(drawing.IsDisposed)
        ' No imt and no title blocks: the cancel lands before the circuits and the title blocks go
        ' in.
        Assert.DoesNotContain(Inserts("board.DWG"), Function(insert) insert.StartsWith("imt ") OrElse insert.StartsWith("att_"))
        ' No PDF is made for a cancelled drawing.
        Assert.False(File.Exists(Path.Combine(Destination, "board.pdf")))
    End Sub

    <Fact>
    Public Sub ActivePowerTagsGoOnTheCircuitsThatHaveOne()
        WriteExport("board.elu", Switchboard("Luci=1.5", "Prese=0", "Forza=3"))

        Convert(Start())

        Dim board = Inserts("board.DWG")
        ' A zero power still draws the circuit, second at x 228.
        Assert.Contains("imt 228 1600 CIRC_NUM=2 DESCRIZIONE1=Prese APP_TIPO=iC60N", board)
        Assert.Contains("blk_pot_attiva 192 1600 C_P=1.5", board)
        Assert.Contains("blk_pot_attiva 264 1600 C_P=3", board)
        ' Only zero-power circuits lack the tag: 1.5 and 3 get one at their circuit's x.
        Assert.DoesNotContain(board, Function(insert) insert.StartsWith("blk_pot_attiva 228 "))
    End Sub

    <Fact>
    Public Sub ABlockTypeMissingFromTheTableIsLoggedAndReportedAtTheEnd()
        ' IMX has no FILEDWG.CSV row, unlike IMT.
        WriteExport("board.elu", Switchboard("Luci=1.5").Select(Function(line) If(line = "TIPO=IMT", "TIPO=IMX", line)).ToArray())

        Dim shown = Convert(Start())

        ' One message per missing type, then a summary naming the log and the destination folder.
        Assert.Equal({"Block IMX is not in FILEDWG.CSV.", "Errors were found: see ErrorLog.txt in " & Destination & "."}, shown)
        ' The log line gives the missing type and the export file's full path.
        Assert.Equal({"Manca blocco IMX rielaborare file:" & Export & "\board.elu"}, File.ReadAllLines(Path.Combine(Destination, "ErrorLog.txt")))
        ' The circuit whose type is missing gets no block.
        Assert.DoesNotContain(Inserts("board.DWG"), Function(insert) insert.StartsWith("imt "))
    End Sub
End Class

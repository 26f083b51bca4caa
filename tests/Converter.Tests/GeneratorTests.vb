''' <summary>
''' soltaRa's drawing generators, one for each version 5 type that the start form lists, run from its CmdPCP1
''' on data files as the design program exports them: the template and the fixed blocks from the program's
''' blocchi folder, the blocks the data names from the user's library (the test blocks), the sheets laid out
''' by the type's sheets manager, the drawing saved, the data file deleted and one PDF page a sheet.
''' </summary>
Public Class GeneratorTests
    Inherits CalvelixTest

    ''' <summary>The lines of a drawing in the destination (the drawing stand-in's text format).</summary>
    Private Function Lines(drawing As String) As String()
        ' Reads every line of the drawing, so callers can check its VAR and LAYER records as well
        ' as its inserts.
        Return File.ReadAllLines(Path.Combine(Destination, drawing))
    End Function

    <Fact>
    Public Sub KnxDrawsTheDevicesTheirFunctionSheetsAndFreeSheets()
        ' The expected inserts trace these keys: DESC becomes DESCRIZIONE1 on knx_att, INDIRIZZO
        ' repeats on the knx_att_f block named by DWG with POSIZIONAMENTO as POS, and CONTATTI
        ' 1=Uscita A:1/1/1 splits into DESC_CONT_01=Uscita A and VAL_CONT_01=1/1/1.
        WriteExport("villa.knx", ".PRJD", "NOME_PROGETTO=Villa", ".ECOL 1", "XAML=knx_att", "DESC=Luce sala", "INDIRIZZO=1/1/1",
                    "DWG=knx_att_f:1", "POSIZIONAMENTO=Q1", "CONTATTI=1=Uscita A:1/1/1", ".END ECOL 1")

        ' An empty result means no dialog was shown; StartWithPdfs makes the PDFs that Pages
        ' counts below.
        Assert.Empty(Convert(StartWithPdfs()))

        Dim villa = Inserts("villa.DWG")
        Assert.Contains("knx_att 120 1640 DESCRIZIONE1=Luce sala INDIRIZZO=1/1/1", villa)
        Assert.Contains("knx_att_f 466 1665 INDIRIZZO=1/1/1 POS=Q1", villa)
        Assert.Contains(villa, Function(b) b.StartsWith("CONTATTI 466 1665 DESC_CONT_01=Uscita A VAL_CONT_01=1/1/1 "))
        ' Cover, legend, diagram, function sheet and five free sheets, the last one the run's last.
        Assert.Equal(5, villa.Where(Function(b) b.StartsWith("FG_TOPO ")).Count())
        ' NUMFOG=9 matches the nine pages counted below, and NUMFOGSEG stays -- because this
        ' drawing is the run's last.
        Assert.Contains(villa, Function(b) b.StartsWith("att_tav 450 1030 IMPIANTO=Villa NUMFOG=9 NUMFOGSEG=-- "))
        Assert.Contains("VAR USERI5 12", Lines("villa.DWG"))
        Assert.Equal(9, Pages("villa").Count)
        Assert.False(File.Exists(Path.Combine(Export, "villa.knx")))
    End Sub

    <Fact>
    Public Sub HvacDrawsTheControllerItsDevicesAndTheTypicalDetails()
        ' The controller's SIGLATURA and CODICE_CONTROLLORE become DESCRIZIONE1 and
        ' CONTROLLER_CODE, and the device's SENSORE_CODE and IO_AIA_A become SENS_COD and AIAA on
        ' TESTI_ATTRIBUTI.
        WriteExport("uffici.hvac", ".PRJD", "NOME_PROGETTO=Uffici", "SCHEMI_TIPICI=tipico:100:100", ".APPSERVER", "DWGC=regolatore", "SIGLATURA=AS1",
                    "CODICE_CONTROLLORE=PXC", ".DEVICE 1", "DWG=sonda", "SIGLATURA=TT1", "SENSORE_CODE=QAE", "IO_AIA_A=5", ".END DEVICE")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim uffici = Inserts("uffici.DWG")
        ' IN1 and OUT1 stay empty because this data has no CONNECTIONS section, unlike the Hvacb
        ' test where they name the linked machine.
        Assert.Contains("regolatore 16 1665 DESCRIZIONE1=AS1 CONTROLLER_CODE=PXC IN1= OUT1=", uffici)
        Assert.Contains("sonda 120 1640", uffici)
        Assert.Contains(uffici, Function(b) b.StartsWith("TESTI_ATTRIBUTI 102 1543 DESCRIZIONE1=TT1 ") AndAlso b.Contains(" SENS_COD=QAE ") AndAlso b.Contains(" AIAA=5 "))
        ' Cover, legend, diagram and the typical detail's sheet.
        Assert.Contains("tipico 466 1665", uffici)
        ' NUMFOG=4 agrees with the four PDF pages checked two lines down.
        Assert.Contains(uffici, Function(b) b.StartsWith("att_tav_hvac 450 1360 IMPIANTO=Uffici NUMFOG=4 NUMFOGSEG=-- "))
        Assert.Contains("VAR USERI5 13", Lines("uffici.DWG"))
        Assert.Equal(4, Pages("uffici").Count)
    End Sub

    <Fact>
    Public Sub HvacbDrawsASheetForEachFloorAndStairWithTheConnectionsBetweenThem()
        ' Two floors times one stair gives the two sheets, and the one connection links the
        ' machines at P1_S1_1_1 and P2_S1_2_1.
        WriteExport("torre.hvacb", ".PRJD", "NOME_PROGETTO=Torre", "FLOORS=P1,P2", "STAIRS=S1", ".MACHINE 1", "DWGB=regolatore", "POS=P1_S1_1_1", "SIGLATURA=UTA1",
                    ".MACHINE 2", "DWGB=regolatore", "POS=P2_S1_2_1", "SIGLATURA=UTA2", ".CONNECTIONS", "NODE_A=P1_S1_1_1", "NODE_B=P2_S1_2_1")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim torre = Inserts("torre.DWG")
        ' Each end of the connection names the other's position with floor and stair joined, a
        ' dash, then the last two parts joined by a dot: P2_S1_2_1 gives P2S1-2.1 on UTA1's OUT1
        ' and P1_S1_1_1 gives P1S1-1.1 on UTA2's IN1. The second machine sits 40 right and 330
        ' lower (22.5839 to 62.5839, 1981.7737 to 1651.7737).
        Assert.Equal({"regolatore 22.5839 1981.7737 DESCRIZIONE1=UTA1 CONTROLLER_CODE= IN1= OUT1=P2S1-2.1",
                      "regolatore 62.5839 1651.7737 DESCRIZIONE1=UTA2 CONTROLLER_CODE= IN1=P1S1-1.1 OUT1="}, torre.Where(Function(b) b.StartsWith("regolatore ")))
        ' The title block carries NUMFOG=2 and TAVOLA=P2S1, the second sheet's name.
        Assert.Contains(torre, Function(b) b.StartsWith("ATT_tav_hvac 0 1360 IMPIANTO=Torre NUMFOG=2 NUMFOGSEG=-- ") AndAlso b.EndsWith(" TAVOLA=P2S1"))
        ' The sheets manager's type (the generator keeps Hvac's).
        Assert.Contains("VAR USERI5 14", Lines("torre.DWG"))
        Assert.Equal(2, Pages("torre").Count)
    End Sub

    <Fact>
    Public Sub HvacsListsThePanelsItemsAndDrawsTheirDiagram()
        ' POSIZIONE_5 names the item's block and then its connection block, the five
        ' POSIZIONE_5_VALORI go in order to AO, DO, AI, DI and PL on the connection block, and
        ' SIGLA_5_01 and COD_5_01 fill the list table's first row.
        WriteExport("quadro.hvacs", ".PRJD", "NOME_PROGETTO=Quadro", ".PLNT 1", "SIGLA_5_01=QF1", "COD_5_01=ABC", "DESC_ESTESA_5=Pannello",
                    "POSIZIONE_5=main;conn", "POSIZIONE_5_VALORI=1;2;3;4;5", "MOLTIPLICATORE_5=2", "TOT_AI=3")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim quadro = Inserts("quadro.DWG")
        Assert.Contains("TAB_DESC_L 16 1665 SIGLA_01=QF1 SIGLA_02= SIGLA_03= COD_01=ABC COD_02= COD_03= DESC_ESTESA=Pannello", quadro)
        ' The item's block, its connection at the block's PUNTO0, the fixed connections of the slots without one.
        Assert.Contains("main 466 1665 PUNTO0=50:30 SIGLA_01=QF1 MOLTIPLICATORE=2", quadro)
        ' The connection block is placed at the item's point moved by its PUNTO0 of 50:30, x added
        ' and y taken away: 466 + 50 = 516 and 1665 - 30 = 1635.
        Assert.Contains("conn 516 1635 AO=1 DO=2 AI=3 DI=4 PL=5", quadro)
        Assert.Equal(6, quadro.Where(Function(b) b.StartsWith("hvacsConn0")).Count())
        Assert.Contains("PID_BASE 466 1665 TOT_AI=3 TOT_DI= TOT_AO= TOT_DO= TOT_PL=", quadro)
        ' The sheets manager's type (the generator keeps Knx's).
        Assert.Contains("VAR USERI5 22", Lines("quadro.DWG"))
        ' Cover, list, diagram and five free sheets, the last one the run's last.
        Assert.Equal(5, quadro.Where(Function(b) b.StartsWith("FG_TOPO ")).Count())
        ' NUMFOG=8 agrees with the eight pages; this generator writes a single dash in NUMFOGSEG
        ' where Knx writes two.
        Assert.Contains(quadro, Function(b) b.StartsWith("att_tav_hvac 450 1030 IMPIANTO=Quadro NUMFOG=8 NUMFOGSEG=- "))
        Assert.Equal(8, Pages("quadro").Count)
    End Sub

    <Fact>
    Public Sub SutaListsTheAirHandlingUnitsItemsAndDrawsItsDiagram()
        ' Zeros in POSIZIONE_03_VALORI are written as 0, not left blank, and the keys absent here,
        ' COD, DESC_ESTESA and MOLTIPLICATORE, give empty attributes.
        WriteExport("uta.suta", ".PRJD", "NOME_PROGETTO=UTA", ".PLNT 1", "SIGLA_03_01=VR1", "POSIZIONE_03=main;conn", "POSIZIONE_03_VALORI=1;0;2;0;1", "TOT_AI=2")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim uta = Inserts("uta.DWG")
        Assert.Contains("TAB_DESC_L 16 1665 SIGLA_01=VR1 SIGLA_02= SIGLA_03= COD_01= COD_02= COD_03= DESC_ESTESA=", uta)
        Assert.Contains("main 466 1665 PUNTO0=50:30 SIGLA_01=VR1 MOLTIPLICATORE=", uta)
        Assert.Contains("conn 516 1635 AO=1 DO=0 AI=2 DI=0 PL=1", uta)
        Assert.Contains("PID_BASE_UTA 466 1665 TOT_AI=2 TOT_DI= TOT_AO= TOT_DO= TOT_PL=", uta)
        Assert.Contains("VAR USERI5 23", Lines("uta.DWG"))
        Assert.Equal(5, uta.Where(Function(b) b.StartsWith("FG_TOPO ")).Count())
        Assert.Contains(uta, Function(b) b.StartsWith("att_tav_hvac 450 1030 IMPIANTO=UTA NUMFOG=8 NUMFOGSEG=- "))
        Assert.Equal(8, Pages("uta").Count)
    End Sub

    <Fact>
    Public Sub SctListsEachSectionsItemsAndDrawsTheirDiagram()
        ' The item sits inside the boiler group's section, and without a POSIZIONE_01_VALORI line
        ' the connection block's five attributes are all empty.
        WriteExport("centrale.sct", ".PRJD", "NOME_PROGETTO=Centrale", ".PLNT 1", ".CALDAIE", ".GRUPPO NUM=1", ".CALDAIA_1",
                    "POSIZIONE_01=main;conn", "SIGLA_01_01=CT1", ".END CALDAIE", "TOT_AI=4")

        Assert.Empty(Convert(StartWithPdfs()))

        Dim centrale = Inserts("centrale.DWG")
        Assert.Contains("TAB_DESC_L 16 1665 SIGLA_01=CT1 SIGLA_02= SIGLA_03= COD_01= COD_02= COD_03= DESC_ESTESA=", centrale)
        Assert.Contains("PID_BASE_CT 466 1665 TOT_AI=4 TOT_DI= TOT_AO= TOT_DO= TOT_PL=", centrale)
        Assert.Contains("main 466 1665 PUNTO0=50:30 SIGLA_01=CT1 MOLTIPLICATORE=", centrale)
        Assert.Contains("conn 516 1635 AO= DO= AI= DI= PL=", centrale)
        Assert.Contains("VAR USERI5 24", Lines("centrale.DWG"))
        Assert.Equal(3, Pages("centrale").Count)
    End Sub

    <Fact>
    Public Sub IcabDrawsTheCablingTreeInTheLanguageChosen()
        ' Keys map across the three levels: ALTEZZA_UNITA_RACK to DIST, TIPOLOGIA_RACK to TYPE,
        ' DIMENSIONI_RACK to HLP, and the workspace's three counts to N1, N2 and N3.
        WriteExport("rete.icab", ".CENTROSTELLA CS1", "DESCRIZIONE1=Centro", "DESCRIZIONE2=", "DESCRIZIONE3=", "ALTEZZA_UNITA_RACK=42", "TIPOLOGIA_RACK=A", "DIMENSIONI_RACK=600x800",
                    ".RACK R1", "DESCRIZIONE1=Rack 1", "DESCRIZIONE2=", "DESCRIZIONE3=", "ALTEZZA_UNITA_RACK=24", "TIPOLOGIA_RACK=B", "DIMENSIONI_RACK=600x600",
                    ".WORKSPACE W1", "NUMERO_POSTAZIONI=4", "NUMERO_PRESE_RJ45=8", "NUMERO_DISPOSITIVI=2", ".END WORKSPACE", ".END RACK", ".END CENTROSTELLA")
        Dim form = StartWithPdfs()
        ' Index 1 is English in the language list, so the drawing gets LINGUA_IT frozen and
        ' LINGUA_EN left as it is.
        form.ComboLanguage.SelectedIndex = 1
        ' A step of the block sizes written with a dot, on a machine whose decimals are commas.
        Dim ini = Path.Combine(Program, "icab.ini")
        Dim sizes = File.ReadAllText(ini)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        File.WriteAllText(ini, sizes.Replace("dispx=60", "dispx=60.5"))
        ' Under it-IT a comma is the decimal mark, so the expected x of 60.5 shows the ini value
        ' is read with a dot whatever the thread's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        ' The culture and the ini text are restored in Finally so later tests see neither change.
        Try
            Assert.Empty(Convert(form))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.WriteAllText(ini, sizes)
        End Try

        ' Centre and rack are placed at the origin, and the workspace at x 60.5, the dispx just
        ' written.
        Assert.Equal({"icabcentrostella 0 0 DESC1=Centro DESC2= DESC3= DIST=42 TYPE=A HLP=600x800", "iCabrack 0 0 DESC1=Rack 1 DESC2= DESC3= DIST=24 TYPE=B HLP=600x600",
                      "iCabworkspace 60.5 50 N1=4 N2=8 N3=2"}, Inserts("rete.DWG"))
        Assert.Contains("VAR USERI5 21", Lines("rete.DWG"))
        Assert.Contains("LAYER LINGUA_IT FROZEN", Lines("rete.DWG"))
        Assert.Contains("LAYER LINGUA_EN", Lines("rete.DWG"))
        Assert.Equal(1, Pages("rete").Count)
    End Sub

    <Fact>
    Public Sub ABlockMissingFromTheLibraryIsReportedAndTheDrawingDone()
        WriteExport("villa.knx", ".PRJD", ".ECOL 1", "XAML=nosuch", ".END ECOL 1")

        ' Unlike a missing block in the converter's files, this failure still finishes the
        ' drawing, fixed KNX_SCHEMA block included, and deletes the data file.
        Assert.Equal({"Error inserting block " & Program.TrimEnd("/"c) & "\blocchi\nosuch.dwg."}, Convert(Start()))

        Assert.Contains("KNX_SCHEMA 16 1665", Inserts("villa.DWG"))
        Assert.False(File.Exists(Path.Combine(Export, "villa.knx")))
    End Sub

    <Fact>
    Public Sub EmptyDataSectionsGiveTheFixedSheetsOnly()
        ' Each of the six generator types gets only the least data its sections need, so the page
        ' counts below come from the fixed sheets.
        WriteExport("a.knx", ".PRJD", "NOME_PROGETTO=A")
        WriteExport("b.hvac", ".PRJD")
        WriteExport("c.hvacb", ".PRJD", "FLOORS=P1", "STAIRS=S1")
        WriteExport("d.hvacs", ".PRJD", ".PLNT 1")
        WriteExport("e.suta", ".PRJD", ".PLNT 1")
        WriteExport("f.sct", ".PRJD", ".PLNT 1")
        Dim form = StartWithPdfs()
        form.ChkLogo.Checked = True

        Assert.Empty(Convert(form))

        ' Pages in order a to f: Knx 7, Hvac 2, Hvacb 1 (one floor, one stair), Hvacs 8, Suta 7,
        ' Sct 1.
        Assert.Equal({7, 2, 1, 8, 7, 1}, {"a", "b", "c", "d", "e", "f"}.Select(Function(name) Pages(name).Count))
        ' Only the run's last drawing ends its numbering.
        Assert.Contains(Inserts("a.DWG"), Function(b) b.StartsWith("att_tav 1800 1360 IMPIANTO=A NUMFOG=7 NUMFOGSEG=8 "))
        Assert.Empty(Directory.GetFiles(Export))
        ' "Insert custom logo" puts the program's logo block on the generators' sheets that take one.
        Assert.All({"a", "d", "e", "f"}, Sub(name) Assert.Contains(Inserts(name & ".DWG"), Function(b) b.StartsWith("__logo_pers__ ")))
    End Sub

    <Fact>
    Public Sub HvacuAndHvaccAreListedWithoutAGenerator()
        WriteExport("a.hvacu")
        WriteExport("b.hvacc")
        Dim form = Start()
        Assert.Equal({"a.hvacu", "b.hvacc"}, form.File1.Items.Cast(Of String))

        Assert.Empty(Convert(form))

        ' Both types are listed, yet a.DWG is written with no content and neither data file is
        ' deleted.
        Assert.Equal(0, New FileInfo(Path.Combine(Destination, "a.DWG")).Length)
        Assert.Equal(2, Directory.GetFiles(Export).Length)
    End Sub
End Class

/*
 * Works on offer tree objects built directly, without the Exporter. Helpers attach components to
 * plants and mark udil methods as executed. The tests then check node images, duplication, frame
 * lists, erasing, kits, and udil variables and journals. Most results depend on the DONE attribute
 * set by Exec, on frames given through SaveFQ or fq, and on parent links set by hand here.
 */
using selriLia;

namespace VelbeTro.Tests;

/// <summary>
/// The offer tree's own rules: node icons, plant duplication with its frame layout, frame links of
/// components, kits and the udil methods, variables and journals of plants and components.
/// </summary>
public class OfferModelTests
{
    static PlantNode Plant(NodeType type, PlantType sub = PlantType.SARELMOD) => new() { pln_type = type, pln_sub_type = sub };

    /// <summary>
    /// Both the parent link and the plant's list are set, since calls below such as FullName and
    /// Erase go through either one.
    /// </summary>
    static Component Add(PlantNode plant, string name)
    {
        var c = new Component { com_name = name, parent = plant };
        plant.components.Add(c);
        return c;
    }

    /// <summary>
    /// Setting DONE on a method is what marks it executed here: IsExec and the node colours change
    /// after it.
    /// </summary>
    static void Exec(UdilParent node, string method = "Main") => node.SetAttr("DONE", UdilValType.VT_STRING, "1", 0, method);

    [Fact]
    public void NodeImagesFollowTheKindAndStateOfEachNode()
    {
        Assert.Equal(NodeImage.OFFER_NODE_OPEN, new Offer().GetNodeImage(true));
        Assert.Equal(NodeImage.PROJECT_NODE_CLOSE, new Project().GetNodeImage(false));
        Assert.Equal(NodeImage.FOLDER_NODE_OPEN, new Folder().GetNodeImage(true));
        // Code list nodes show their closed image even when asked for the open one.
        Assert.Equal(NodeImage.ITEM_NODE_CLOSE, new ItemCodeList().GetNodeImage(true));
        Assert.Equal(NodeImage.USER_NODE_CLOSE, new UserCodeList().GetNodeImage(true));

        PlantNode panel = Plant(NodeType.vsElectricPanel);
        Component breaker = Add(panel, "Breaker");
        // A component is red until its Main method runs, yellow once it has, and green only after
        // COM_TYPE is also set.
        Assert.Equal(NodeImage.COM_NODE_CLOSE_RED, breaker.GetNodeImage(false));
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_RED, panel.GetNodeImage(false));
        Exec(breaker);
        Assert.Equal(NodeImage.COM_NODE_CLOSE_YELLOW, breaker.GetNodeImage(false));
        breaker.SetAttr("COM_TYPE", UdilValType.VT_INT, "120", 0, "Main");
        Assert.Equal(NodeImage.COM_NODE_CLOSE_GREEN, breaker.GetNodeImage(false));

        // An executed panel is yellow until a saved frame holds its component, and then it turns
        // green.
        Exec(panel);
        Assert.Equal(NodeImage.PLANT_NODE_OPEN_YELLOW, panel.GetNodeImage(true));
        panel.SaveFQ(new List<TfFrame> { new TfFrame { com = breaker } });
        Assert.Equal(NodeImage.PLANT_NODE_OPEN_GREEN, panel.GetNodeImage(true));
        breaker.SetAttr("IQ_DO", UdilValType.VT_STRING, "yes", 0, "Main");
        // IQ_DO set on a component of the panel switches the panel to the IQ variant of green.
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_GREEN_IQ, panel.GetNodeImage(false));
        panel.fq[0].errors = 1;
        // A frame with errors turns the panel back to yellow.
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_YELLOW, panel.GetNodeImage(false));

        PlantNode busbar = Plant(NodeType.vsBusBarSystem);
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_RED, busbar.GetNodeImage(false));
        // With two saved frames the busbar is yellow before anything runs. It is red after Main
        // and Column0, and green once Column1 has also run.
        busbar.SaveFQ(new List<TfFrame> { new TfFrame(), new TfFrame() });
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_YELLOW, busbar.GetNodeImage(false));
        Exec(busbar);
        Exec(busbar, "Column0");
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_RED, busbar.GetNodeImage(false));
        Exec(busbar, "Column1");
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_GREEN, busbar.GetNodeImage(false));

        PlantNode sarel = Plant(NodeType.vsCanalisSystem, PlantType.ptSarel);
        // A sarel system starts yellow and turns red once Main has run.
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_YELLOW, sarel.GetNodeImage(false));
        Exec(sarel);
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_RED, sarel.GetNodeImage(false));

        PlantNode canaline = Plant(NodeType.vsCanaline);
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_RED, canaline.GetNodeImage(false));
        canaline.canalis_line_ser = "KBA";
        // A canaline turns green once its line series is set.
        Assert.Equal(NodeImage.PLANT_NODE_CLOSE_GREEN, canaline.GetNodeImage(false));
    }

    [Fact]
    public void ComponentWithSubComponentsIsGreenOnlyWhenEveryOneIsPlaced()
    {
        PlantNode panel = Plant(NodeType.vsElectricPanel);
        Component drawer = Add(panel, "Drawer");
        var sub = new Component { com_name = "Motor starter", parent = drawer };
        drawer.subComponents.Add(sub);
        Exec(drawer);
        // The drawer stays red while its sub component has not run. After that it is yellow until
        // the sub is placed in a frame's comList.
        Assert.Equal(NodeImage.COM_NODE_CLOSE_RED, drawer.GetNodeImage(false));
        Exec(sub);
        Assert.Equal(NodeImage.COM_NODE_CLOSE_YELLOW, drawer.GetNodeImage(false));
        panel.SaveFQ(new List<TfFrame> { new TfFrame { com = drawer, comList = { new TfCom { com = sub } } } });
        Assert.True(sub.IsInFQ());
        Assert.Equal(NodeImage.COM_NODE_CLOSE_GREEN, drawer.GetNodeImage(false));
        // FullName joins the parent's name and its own with " - ".
        Assert.Equal("Drawer - Motor starter", sub.FullName());
    }

    [Fact]
    public void DuplicatedPlantPointsItsFramesAtTheCopiedComponents()
    {
        PlantNode column = Plant(NodeType.vsBusBarSystem);
        Component a = Add(column, "A"), b = Add(column, "B"), c = Add(column, "C");
        Exec(a);
        var frame = new TfFrame { com = a, comList = { new TfCom { com = b } } };
        var hole = new TfHole { com = c, modComps = { new TModData(a, 5) } };
        frame.holeList.Add(hole);
        var unit = new TfFuncUnit { fFrame = frame };
        unit.holeList.Add(new TfHole { com = b, parent = unit });
        frame.unitList.Add(unit);
        column.fq = new List<TfFrame> { frame };
        column.folders.Add(new Folder { fol_name = "Kit" });

        // Duplicate copies the components with their udils and parents them to the copy. It also
        // points the links of the copied frames at the copies: comList, holes, hole modComps and
        // unit holes.
        PlantNode copy = column.Duplicate();
        Component a2 = copy.components[0], b2 = copy.components[1], c2 = copy.components[2];
        Assert.NotSame(a, a2);
        Assert.Same(copy, a2.parent);
        Assert.True(a2.IsExec("Main"));
        TfFrame f2 = copy.fq.Single();
        Assert.Same(a, f2.com);     // only panels remap the frame's own component
        Assert.Same(b2, f2.comList[0].com);
        Assert.Same(c2, f2.holeList[0].com);
        Assert.Same(a2, f2.holeList[0].modComps[0].com);
        Assert.Same(b2, f2.unitList[0].holeList[0].com);
        // A unit hole's parent becomes the copied frame, although the original hole named the
        // unit.
        Assert.Same(f2, f2.unitList[0].holeList[0].parent);
        Assert.Same(b, frame.comList[0].com);
        Assert.NotSame(column.folders[0], copy.folders[0]);

        PlantNode panel = Plant(NodeType.vsElectricPanel);
        Component d = Add(panel, "D");
        panel.fq = new List<TfFrame> { new TfFrame { com = d } };
        PlantNode panelCopy = panel.Duplicate();
        // For a panel, the frame's own component is remapped as well.
        Assert.Same(panelCopy.components[0], panelCopy.fq[0].com);
    }

    [Fact]
    public void FrameListIsLoadedAndSavedAsCopies()
    {
        var plant = Plant(NodeType.vsBusBarSystem, PlantType.ptSarel);
        // With no saved frames, LoadFQ returns false and an empty list. The flag is true for this
        // ptSarel plant.
        Assert.False(plant.LoadFQ(out List<TfFrame> none, out bool sarel));
        Assert.Empty(none);
        Assert.True(sarel);
        var frames = new List<TfFrame> { new TfFrame { posX = 2, posY = 1 }, new TfFrame { posX = 0, posY = 3 } };
        // SaveFQ stores copies and LoadFQ hands out copies, so neither later edit of posX reaches
        // plant.fq.
        plant.SaveFQ(frames);
        frames[0].posX = 9;
        Assert.True(plant.LoadFQ(out List<TfFrame> loaded, out _));
        Assert.Equal(2, loaded[0].posX);
        loaded[0].posX = 8;
        Assert.Equal(2, plant.fq[0].posX);
        plant.GetLastColRC(out int maxRow, out int maxCol);
        // The largest posY, 3, gives the last row, and the largest posX, 2, gives the last column.
        Assert.Equal((3, 2), (maxRow, maxCol));
    }

    [Fact]
    public void ErasingAComponentUnlinksItFromItsFrames()
    {
        PlantNode panel = Plant(NodeType.vsElectricPanel);
        Component a = Add(panel, "A"), b = Add(panel, "B");
        panel.fq = new List<TfFrame> { new TfFrame { com = a }, new TfFrame { comList = { new TfCom { com = b } } } };
        a.RemoveFromFQ();
        Assert.Single(panel.fq);     // a panel frame goes with its component
        Assert.True(b.IsInFQ());
        b.RemoveFromFQ();
        Assert.False(b.IsInFQ());
        b.Erase();
        Assert.Equal(new[] { a }, panel.components);

        PlantNode column = Plant(NodeType.vsBusBarSystem);
        Component c = Add(column, "C");
        column.fq = new List<TfFrame> { new TfFrame { com = c } };
        c.RemoveFromFQ();
        Assert.Null(column.fq.Single().com);     // other frames stay, unlinked

        var kit = new Folder();
        var inKit = new Component { parent = kit };
        kit.components.Add(inKit);
        Assert.False(inKit.IsInFQ());
        // A component in a kit is in no frame, and RemoveFromFQ and Erase still work on it.
        inKit.RemoveFromFQ();
        inKit.Erase();
        Assert.Empty(kit.components);
    }

    [Fact]
    public void KitHasCodesWhenItHoldsCodesOrAnExecutedComponent()
    {
        var kit = new Folder();
        Assert.False(kit.CanMove());
        Assert.False(kit.HasCodes());
        var c = new Component { parent = kit };
        kit.components.Add(c);
        Assert.False(kit.HasCodes());
        Exec(c);
        // A component that has not run gives the kit no codes; once its Main has run, the kit has
        // codes.
        Assert.True(kit.HasCodes());
        var codes = new Folder { itemcodes = { new ItemCodeList() } };
        Assert.True(codes.HasCodes());
        Assert.True(new Folder { usercodes = { new UserCodeList() } }.HasCodes());
        Assert.Equal(RepFlag.repOn, kit.fol_rep_flags);
    }

    [Fact]
    public void UdilMethodsVariablesAndJournals()
    {
        PlantNode bus = Plant(NodeType.vsCanaline, PlantType.LINEARBUS);
        Component c = Add(bus, "Tap-off");
        // The component's main method is MainLt while the bus reports Main. Once FindMethod has
        // added MainLt to the bus, the bus reports MainLt, and after Main runs it reports Main
        // again.
        Assert.Equal("MainLt", c.Main());
        Assert.Equal("Main", bus.Main());
        bus.FindMethod("MainLt", true);
        Assert.Equal("MainLt", bus.Main());
        Exec(bus, "Main");
        Assert.Equal("Main", bus.Main());

        Assert.True(c.SetAttr("LEN", UdilValType.VT_INT, "5", 0, "MainLt"));
        // A second SetAttr replaces the value but keeps the type it was first stored with: the
        // value reads back as 7 while the type stays VT_INT.
        Assert.True(c.SetAttr("LEN", UdilValType.VT_STRING, "7", 0, "MainLt"));
        // With a null method name, GetAttr still finds the variable.
        Assert.True(c.GetAttr("LEN", null, out string len));
        Assert.Equal("7", len);
        Assert.Equal(UdilValType.VT_INT, c.FindMethod("MainLt").vars.Single().type);
        // A method without the variable gives false and an empty string.
        Assert.False(c.GetAttr("LEN", "Main", out string none));
        Assert.Equal("", none);
        Assert.True(c.FindMethod("MainLt", out UdilEntry ude));
        Assert.False(c.FindMethod("Other", out _));

        var vars = new List<TVar> { new TVar(UdilValType.VT_STRING, "K", "A") };
        List<TSelCode> codes = new() { new TSelCode("LV1", 2) { desc = "breaker" } };
        var journal = new UdilJournal();
        var list = new UdilJournalList(100);
        list.items.Add(new UdilJournalItem(12, "1"));
        journal.lists.Add(list);
        // The journal keeps copies, so changing vars and clearing the journal list afterwards
        // leaves what GetJournal returns intact. A code's desc is not kept.
        Assert.True(c.SaveJournal("Config", ref vars, ref codes, ref journal));
        vars[0].value = "B";
        list.items.Clear();
        Assert.True(c.GetJournal("Config", out List<TVar> v2, out List<TSelCode> c2, out UdilJournal j2));
        Assert.Equal("A", v2.Single().value);
        Assert.Equal(("LV1", 2, null), (c2[0].code, c2[0].count, c2[0].desc));
        Assert.Equal("1", j2.lists[0].items[0].val);
        Assert.Equal(12, c.GetJournal("Config").lists[0].items[0].hash);
        // An unknown journal name gives false with null outputs, or null from the one-argument
        // form.
        Assert.False(c.GetJournal("Missing", out v2, out c2, out j2));
        Assert.Null(v2);
        Assert.Null(c.GetJournal("Missing"));

        for (int i = 0; i < 3; i++) Exec(bus, "Column" + i);
        Exec(bus, "KitHorz");
        // After Column0 to Column2 and KitHorz have run, DeleteHiddenUdil removes those methods
        // and leaves MainLt and Main.
        bus.DeleteHiddenUdil();
        Assert.Equal(new[] { "MainLt", "Main" }, bus.udils.Select(u => u.ude_method_name));
        c.FindMethod("MainLt").ude_exec_date = 20240101;
        Assert.Equal(20240101, bus.GetComExecTime(c));
        Assert.Equal(-1, bus.GetComExecTime(null));
        c.EraseUdilMethod("MainLt");
        c.EraseUdilMethod("Config");
        // The journal saved as Config is held in udils too, so erasing both names leaves none.
        Assert.Empty(c.udils);
    }
}

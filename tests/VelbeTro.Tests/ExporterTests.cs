/*
 * Builds an offer through the Exporter's create calls, saves it, and reads the XML back with a
 * DataContractSerializer to check that codes, nesting and parent links survive. The Exporter holds
 * the offer made by CreateOffer, and the later calls build on it.
 */
using System.Runtime.Serialization;
using selriLia;

namespace VelbeTro.Tests;

/// <summary>
/// The Exporter API: an offer built node by node and saved as DataContract XML.
/// </summary>
public class ExporterTests
{
    /// <summary>
    /// These are passed as known types so that ReadObject can resolve the node types stored in the
    /// file.
    /// </summary>
    static readonly Type[] SavedTypes = {
        typeof(Project), typeof(PlantNode), typeof(Component), typeof(Folder), typeof(UserCodeList),
        typeof(ItemCodeList), typeof(Discount), typeof(UdilJournal), typeof(UdilJournalList), typeof(UdilJournalItem) };

    [Fact]
    public void OfferBuiltWithTheExporterIsSavedAndReadsBack()
    {
        var exporter = new Exporter();
        Offer offer = exporter.CreateOffer("Hospital", "OFF-7", 20240101, 20241231);
        // CreateOffer adds the four projects in this order, so index 1 is the BT project. The
        // start date becomes today's date, not the value passed in.
        Assert.Equal(new[] { NodeType.MD_PLANT, NodeType.BT_PLANT, NodeType.MDI_PLANT, NodeType.CSP_PLANT }, offer.projects.Select(p => p.prj_type).ToArray());
        Assert.Equal(DateTime.Today.ToString("yyyyMMdd"), offer.off_startdate.ToString());
        Project bt = exporter.GetBTProject();
        Assert.Same(offer.projects[1], bt);
        Assert.Same(offer.projects[2], exporter.GetMDAlriTix());

        PlantNode panel = exporter.CreatePlantNode(bt, "Q1", "Main board", (int)NodeType.vsElectricPanel, (int)PlantType.SARELMOD, 0);
        // A SARELMOD panel gets the SM and SF lines, while the LINEARBUS node in the last test
        // keeps the default.
        Assert.Equal(SarelLine.sarRngSM | SarelLine.sarRngSF, panel.pln_sarel_line);
        Folder kit = exporter.CreateFolder(panel, "Kit");
        Folder spare = exporter.CreateFolder(bt, "Spare parts");
        Component breaker = exporter.CreateComponent(panel, "Breaker", "NSX100", 1);
        Component relay = exporter.CreateComponent(kit, "Relay", "RXM", 2);
        UdilEntry main = exporter.CreateUdilEntry(breaker, "Main", 0);
        exporter.CreateUdilVar(main, "COM_TYPE", "120");
        exporter.CreateUdilCode(main, "LV429630", 2);
        exporter.CreateItemCodeList(spare, "LV429999", 3);

        string fn = Path.GetTempFileName();
        Assert.True(exporter.SaveOffer(fn));
        // The final true preserves object references. A parent shared by several nodes is written
        // once and read back as one object, which the Assert.Same checks on parent rely on.
        var serializer = new DataContractSerializer(typeof(Offer), SavedTypes, int.MaxValue, false, true, null);
        Offer back;
        using (var stream = File.OpenRead(fn))
            back = (Offer)serializer.ReadObject(stream);
        File.Delete(fn);

        Assert.Equal(("OFF-7", "Hospital"), (back.off_code, back.off_desc));
        PlantNode plant = back.projects[1].plantnodes.Single();
        Assert.Equal(("Q1", NodeType.vsElectricPanel, PlantType.SARELMOD), (plant.pln_code, plant.pln_type, plant.pln_sub_type));
        Component c = plant.components.Single();
        Assert.Same(plant, c.parent);
        // GetAttr finds the variable that CreateUdilVar set under the method Main.
        Assert.True(c.GetAttr("COM_TYPE", "Main", out string type));
        Assert.Equal("120", type);
        Assert.Equal(("LV429630", 2), (c.udils[0].codes[0].code, c.udils[0].codes[0].count));
        Folder loadedKit = plant.folders.Single();
        // A component created under a folder hangs under the folder, not under the plant.
        Assert.Same(loadedKit, loadedKit.components.Single().parent);
        Assert.Equal(("LV429999", (short)3), (back.projects[1].folders[0].itemcodes[0].icl_itm_code, back.projects[1].folders[0].itemcodes[0].icl_quantity));
    }

    [Fact]
    public void SaveOfferReportsAFailureAsFalse()
    {
        var exporter = new Exporter();
        exporter.CreateOffer("Hospital", "OFF-7", 0, 0);
        // Saving into a folder that does not exist returns false instead of throwing.
        Assert.False(exporter.SaveOffer(Path.Combine(Path.GetTempPath(), "no-such-folder", "offer.xml")));
    }

    [Fact]
    public void ComponentsAndFoldersHangUnderTheirParents()
    {
        var exporter = new Exporter();
        exporter.CreateOffer("Hospital", "OFF-7", 0, 0);
        PlantNode line = exporter.CreatePlantNode(exporter.GetBTProject(), "C1", "Canalis", (int)NodeType.vsCanaline, (int)PlantType.LINEARBUS, 0);
        Assert.Equal(default, line.pln_sarel_line);
        Folder kit = exporter.CreateFolder(line, "Kit");
        Assert.Same(kit, line.folders.Single());
        Component c = exporter.CreateComponent(kit, "Tap-off", "KSB", 1);
        Assert.Same(kit, c.parent);
        Assert.Same(c, kit.components.Single());
        Assert.Empty(line.components);
        // Passing a component as the parent of another component ends in a NullReferenceException.
        Assert.Throws<NullReferenceException>(() => exporter.CreateComponent(c, "Fuse", "F", 2));
    }
}

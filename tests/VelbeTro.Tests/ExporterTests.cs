using System.Runtime.Serialization;
using selriLia;

namespace VelbeTro.Tests;

public class ExporterTests
{
    [Fact]
    public void Scratch()
    {
        var ex = new Exporter();
        Offer off = ex.CreateOffer("Hospital", "OFF-7", 0, 0);
        Project bt = ex.GetBTProject();
        PlantNode pln = ex.CreatePlantNode(bt, "Q1", "Main board", (int)NodeType.vsElectricPanel, (int)PlantType.SARELMOD, 0);
        Folder kit = ex.CreateFolder(pln, "Kit");
        Component c = ex.CreateComponent(kit, "Breaker", "NSX100", 1);
        Component c2 = ex.CreateComponent(pln, "Breaker2", "NSX100", 2);
        UdilEntry ude = ex.CreateUdilEntry(c, "Main", 0);
        ex.CreateUdilVar(ude, "COM_TYPE", "120");
        ex.CreateUdilCode(ude, "LV429630", 2);
        ex.CreateItemCodeList(kit, "LV429630", 3);
        string fn = Path.GetTempFileName();
        Assert.True(ex.SaveOffer(fn));
        File.Copy(fn, "/tmp/dv/offer.xml", true);
        Type[] tipi = { typeof(Project), typeof(PlantNode), typeof(Component), typeof(Folder), typeof(UserCodeList), typeof(ItemCodeList), typeof(Discount), typeof(UdilJournal), typeof(UdilJournalList), typeof(UdilJournalItem) };
        var ds = new DataContractSerializer(typeof(Offer), tipi, int.MaxValue, false, true, null);
        using var fs = File.OpenRead(fn);
        var back = (Offer)ds.ReadObject(fs);
        Assert.Equal("OFF-7", back.off_code);
    }
}

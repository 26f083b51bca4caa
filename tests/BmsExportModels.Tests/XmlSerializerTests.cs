/*
 * Round-trips a small export through XmlSerializer, once as plain XML and once encrypted, and
 * checks that the rebuilt tree matches the one built. NewExport builds a single path: project,
 * title, chapter, paragraph, item and sub-item, with a customer, a contact, an extra cost and a
 * supplier, and names the paragraph as the exported object. AssertSameExport walks the
 * deserialized tree along that same path.
 */
using BmsExportModels.Enums;
using BmsExportModels.Serialization;

namespace BmsExportModels.Tests;

public class XmlSerializerTests
{
    static BmsExport NewExport()
    {
        var project = BmsTreeTests.NewProject();
        project.Customer = new Customer("Rossi Spa", "Milano");
        project.Customer.Contacts.Add(new CustomerContact { FullName = "Mario Rossi", Job = "buyer" });
        project.UserExtraCost.Add(new BmsUserExtraCost(BmsExtraCostType.PM, "transport", 120.5));
        var title = new BmsTitle { Description = "T", PriceMode = BmsPriceMode.List };
        var chapter = new BmsChapter { Description = "C" };
        var paragraph = new BmsParagraph { Description = "P" };
        var item = new BmsItem("A1") { Quantity = 3, Supplier = new BmsSupplier("S01", "Bianchi", BmsSupplierType.OG) };
        project.AddChild(title);
        title.AddChild(chapter);
        chapter.AddChild(paragraph);
        paragraph.AddChild(item);
        item.AddChild(new BmsItem("A2") { Quantity = 2 });
        // The paragraph given here must come back as ExportObject by reference, so deserialization
        // has to resolve it to the node inside the tree rather than to a separate copy.
        return new BmsExport(project, paragraph);
    }

    static void AssertSameExport(BmsExport? back)
    {
        Assert.NotNull(back);
        var project = back!.Project;
        Assert.Equal("OFF-1", project.OfferCode);
        Assert.Equal("Rossi Spa", project.Customer!.RagioneSociale);
        Assert.Equal("Mario Rossi", project.Customer.Contacts.Single().FullName);
        Assert.Equal(120.5, project.UserExtraCost.Single().ExtraCost);
        var paragraph = (BmsParagraph)project.Children.Single().Children.Single().Children.Single();
        Assert.Same(paragraph, back.ExportObject);
        var item = (BmsItem)paragraph.Children.Single();
        Assert.Equal("Bianchi", item.Supplier.RagioneSociale);
        // Parent links must be rebuilt on load, not only the Children lists.
        Assert.Same(paragraph, item.Parent);
        var sub = (BmsItem)item.Children.Single();
        // The sub-item has Quantity 2 under an item with Quantity 3, so the expected 6 = 3 × 2
        // shows TotalQuantity multiplying down the chain.
        Assert.Equal(6, sub.TotalQuantity);
    }

    [Fact]
    public void SerializeAndDeserializeRoundTrip()
    {
        string xml = XmlSerializer.Serialize(NewExport());
        Assert.Contains("Rossi Spa", xml);
        AssertSameExport(XmlSerializer.Deserialize(xml));
    }

    [Fact]
    public void EncryptedRoundTrip()
    {
        byte[] data = XmlSerializer.SerializeAndEncrypt(NewExport());
        // The customer name must not appear when the bytes are read as UTF-8, which shows the
        // payload is not plain XML.
        Assert.DoesNotContain("Rossi Spa", System.Text.Encoding.UTF8.GetString(data));
        AssertSameExport(XmlSerializer.DecryptAndDeserialize(data));
    }
}

/*
 * Cabling objects round-trip through XML text. GetSerializedTextContentType names the cabling type
 * the text holds, or gives null. Deserialize builds a new object from the text, or gives null for
 * text of another kind.
 */
using System.Xml;
using dalviVo.ICabling;
using dalviVo.ICabling.Models;

namespace dalviVo.Tests;

/// <summary>
/// Cabling objects copied and pasted as XML text.
/// </summary>
public class CablingTests
{
    [Fact]
    public void RackCopiedAsTextPastesAsANewRack()
    {
        var rack = new CablingSubRack();
        rack.DescriptionProp.valUser = "Rack B";
        string text = rack.Serialize();
        Assert.Equal(typeof(CablingSubRack), CablingSerialization.GetSerializedTextContentType(text));
        var pasted = Assert.IsType<CablingSubRack>(CablingSerialization.Deserialize(text));
        Assert.NotSame(rack, pasted);
        Assert.Equal("Rack B", pasted.DescriptionProp.valUser);
    }

    [Fact]
    public void TextOfNoCablingObjectPastesNothing()
    {
        string project = new CablingProject().Serialize();
        Assert.Null(CablingSerialization.GetSerializedTextContentType(project));
        Assert.Null(CablingSerialization.Deserialize(project));
        // Text that is not XML throws instead of giving null.
        Assert.Throws<XmlException>(() => CablingSerialization.Deserialize("rack"));
        // AddTypes returns the given types first, in their order.
        Assert.Equal(new[] { typeof(TElPrjData), typeof(CablingRootRack) }, CablingSerialization.AddTypes(new[] { typeof(TElPrjData), typeof(CablingRootRack) }).Take(2));
    }
}

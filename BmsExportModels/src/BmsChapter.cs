using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Tree;

namespace BmsExportModels;

/// <summary>
/// Represents a chapter within an offer. A chapter can have default discounts,
/// display flags and IO point configuration.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsChapter : BmsObject, IBmsSection
{
    /// <summary>
    /// Titles accept only chapters and chapters accept only paragraphs, so a chapter always sits
    /// between a title and its paragraphs.
    /// </summary>
    public BmsChapter() { }


    /// <summary>
    /// Returns a string for UI and logging purposes.
    /// </summary>
    public override string ToString() => $"Chapter: {base.ToString()}";


    #region DataMembers

    /// <summary>Default discount 1 applied to paragraphs in this chapter (percentage).</summary>
    [DataMember]
    public double DefaultDiscount1 { get; set; }

    /// <summary>Default discount 2 applied to paragraphs in this chapter (percentage).</summary>
    [DataMember]
    public double DefaultDiscount2 { get; set; }

    /// <summary>Default discount 3 applied to paragraphs in this chapter (percentage).</summary>
    [DataMember]
    public double DefaultDiscount3 { get; set; }

    /// <summary>Default discount 4 applied to paragraphs in this chapter (percentage).</summary>
    [DataMember]
    public double DefaultDiscount4 { get; set; }

    /// <summary>
    /// Flag that indicates whether totals for this chapter are displayed in reports.
    /// </summary>
    [DataMember]
    public bool DisplayTotal { get; set; }

    /// <summary>
    /// Flag that indicates whether prices are displayed for items in this chapter.
    /// </summary>
    [DataMember]
    public bool DisplayPrice { get; set; }

    /// <summary>
    /// Flag that indicates whether this chapter appears in the BOM report.
    /// </summary>
    [DataMember]
    public bool DisplayInBOMReport { get; set; }

    /// <summary>
    /// Whether this chapter contains IO points with assigned items (used for BOMs in paragraphs).
    /// </summary>
    [DataMember]
    public bool ContainsIOPointsWithItems { get; set; }

    #endregion DataMembers


    #region BmsObject

    /// <summary>
    /// Exact type match: CanAddChild compares the runtime type with Contains, so a subclass of
    /// BmsParagraph would be rejected.
    /// </summary>
    public override System.Type[] AllowedChildrenTypes => [typeof(BmsParagraph)];

    /// <summary>
    /// Display name shown in the UI; it is a fixed label and plays no part in child-type checks.
    /// </summary>
    public override string ObjectTypeName => "Capitolo";

    #endregion BmsObject
}

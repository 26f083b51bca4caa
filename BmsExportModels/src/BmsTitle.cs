using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;
using BmsExportModels.Enums;
using BmsExportModels.Tree;

namespace BmsExportModels;

/// <summary>
/// Represents a title section within a project/offer. Titles hold chapters and defaults/flags.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsTitle : BmsObject, IBmsSection
{
    /// <summary>
    /// Titles accept only chapters, and a project accepts only titles.
    /// </summary>
    public BmsTitle() { }

    /// <summary>
    /// Returns a string for UI and logging purposes.
    /// </summary>
    public override string ToString() => $"Title: {base.ToString()}";


    #region DataMembers

    /// <summary>List or Transfer price mode for this title.</summary>
    [DataMember]
    public BmsPriceMode PriceMode { get; set; }

    /// <summary>Default discount 1 (percentage).</summary>
    [DataMember]
    public double DefaultDiscount1 { get; set; }

    /// <summary>Default discount 2 (percentage).</summary>
    [DataMember]
    public double DefaultDiscount2 { get; set; }

    /// <summary>Default discount 3 (percentage).</summary>
    [DataMember]
    public double DefaultDiscount3 { get; set; }

    /// <summary>Default discount 4 (percentage).</summary>
    [DataMember]
    public double DefaultDiscount4 { get; set; }

    /// <summary>Show total in reports for this title.</summary>
    [DataMember]
    public bool DisplayTotal { get; set; }

    /// <summary>Show price items in reports for this title.</summary>
    [DataMember]
    public bool DisplayPrice { get; set; }

    /// <summary>Display this title in BOM reports.</summary>
    [DataMember]
    public bool DisplayInBOMReport { get; set; }

    /// <summary>True when contained IO points are associated with items.</summary>
    [DataMember]
    public bool ContainsIOPointsWithItems { get; set; }

    #endregion DataMembers


    #region BmsObject

    /// <summary>
    /// Exact type match in CanAddChild; a title cannot hold paragraphs directly.
    /// </summary>
    public override System.Type[] AllowedChildrenTypes => [typeof(BmsChapter)];

    /// <summary>
    /// Fixed display name for the UI.
    /// </summary>
    public override string ObjectTypeName => "Titolo";

    #endregion BmsObject
}

using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Enums;

namespace BmsExportModels;

/// <summary>
/// User defined extra cost line that affects pricing calculations and exports.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsUserExtraCost
{
    /// <summary>
    /// Used when values come later or through import; Description stays null and ExtraCost stays
    /// zero.
    /// </summary>
    internal BmsUserExtraCost() { }

    /// <summary>
    /// The amount is stored unchecked, so zero and negative values are accepted.
    /// </summary>
    public BmsUserExtraCost(BmsExtraCostType type, String description, double extraCost)
    {
        // Stored as given.
        this.Type = type;
        this.Description = description;
        this.ExtraCost = extraCost;
    }


#region DataMembers

    /// <summary>Type of extra cost.</summary>
    [DataMember]
    public BmsExtraCostType Type { get; set; }

    /// <summary>Human readable description of this cost.</summary>
    [DataMember]
    public String? Description { get; set; }

    /// <summary>Monetary amount of the extra cost.</summary>
    [DataMember]
    public double ExtraCost { get; set; }
#endregion DataMembers
}

using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Enums;

namespace BmsExportModels;

/// <summary>
/// Concrete supplier implementation included in exports.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsSupplier : IBmsSupplier
{
    /// <summary>
    /// Used when values come later or through import; Type gets the enum's default value.
    /// </summary>
    internal BmsSupplier()
    {
        // Left null until set.
        this.CodStock = null;
        this.RagioneSociale = null;
        this.Type = default;
    }

    /// <summary>
    /// Values are stored as given, with no validation. IsUserSupplier is not derived from type and
    /// stays false.
    /// </summary>
    public BmsSupplier(string codStock, string ragioneSociale, BmsSupplierType type)
    {
        // Stored as given.
        this.CodStock = codStock;
        this.RagioneSociale = ragioneSociale;
        this.Type = type;
    }


#region DataMembers

    /// <summary>Supplier stock code.</summary>
    [DataMember]
    public String? CodStock { get; set; }

    /// <summary>Supplier legal name / description.</summary>
    [DataMember]
    public String? RagioneSociale { get; set; }

    /// <summary>Address line (optional).</summary>
    [DataMember]
    public String? Address { get; set; }

    /// <summary>City (optional).</summary>
    [DataMember]
    public String? City { get; set; }

    /// <summary>Province (optional).</summary>
    [DataMember]
    public String? Province { get; set; }

    /// <summary>ZIP/postal code (optional).</summary>
    [DataMember]
    public Int32? ZIP { get; set; }

    /// <summary>Country (optional).</summary>
    [DataMember]
    public String? Country { get; set; }

    /// <summary>Free-text notes about the supplier.</summary>
    [DataMember]
    public String? Notes { get; set; }

    /// <summary>Type of supplier (BMS / user-created).</summary>
    [DataMember]
    public BmsSupplierType Type { get; set; }

    /// <summary>
    /// Indicates whether this supplier was created manually by a user (true) or imported from catalog (false).
    /// </summary>
    [DataMember]
    public Boolean IsUserSupplier { get; set; }

    /// <summary>Last edit timestamp.</summary>
    [DataMember]
    public DateTime LastEditDate { get; set; } = DateTime.Now;
#endregion DataMembers
}

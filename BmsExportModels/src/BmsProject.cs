using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Enums;

namespace BmsExportModels;

/// <summary>
/// Root object representing a BMS offer/project and its metadata.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsProject : BmsObject
{
    /// <summary>
    /// Every project gets a new GUID, including ones created by the parameterised constructor that
    /// chains here.
    /// </summary>
    internal BmsProject()
    {
        // Deserialization skips constructors, so imported projects keep their stored Guid.
        this.Guid = System.Guid.NewGuid().ToString();
        // Left null on purpose; the public constructor fills these fields.
        this.Owner = null;
        this.OfferCode = null;
        this.Subject = null;
    }

    /// <summary>
    /// Calls this() first to generate the Guid, then assigns the given values.
    /// </summary>
    public BmsProject(
        String owner,
        String offerCode,
        BmsOfferType offerType,
        String subject,
        BmsPriceMode priceMode,
        BmsContractType contractType,
        BmsSalesProcess salesProcess
    ) : this()
    {
        // Values are stored as given, with no validation.
        this.Owner = owner;
        this.OfferCode = offerCode;
        this.OfferType = offerType;
        this.Subject = subject;
        this.PriceMode = priceMode;
        this.ContractType = contractType;
        this.SalesProcess = salesProcess;
    }


    /// <summary>
    /// Returns a string representation showing the offer code.
    /// </summary>
    public override string ToString() => $"Project code: {this.OfferCode}";


#region DataMembers

    /// <summary>Catalog generation date for this offer.</summary>
    [DataMember]
    public DateTime CatalogDate { get; set; }

    /// <summary>BFO code of the project.</summary>
    [DataMember]
    public String? BfoCode;

    /// <summary>Unique identifier for this offer.</summary>
    [DataMember]
    public String Guid { get; set; }

    /// <summary>Optional customer reference.</summary>
    [DataMember]
    public Customer? Customer { get; set; }

    /// <summary>Optional recipient string.</summary>
    [DataMember]
    public String? Recipient { get; set; }

    /// <summary>Project owner (salesperson / user).</summary>
    [DataMember]
    public String? Owner { get; set; }

    /// <summary>Client technical code (e.g. legacy BLL code).</summary>
    [DataMember]
    public String OfferCode { get; set; }

    /// <summary>Revision identifier for the offer.</summary>
    [DataMember]
    public String? OfferRevision { get; set; }

    /// <summary>Offer subject / title.</summary>
    [DataMember]
    public String? Subject { get; set; }

    /// <summary>Offer status (nullable for backward compatibility).</summary>
    [DataMember]
    public BmsOfferStatus? Status { get; set; }

    /// <summary>List / transfer price selection.</summary>
    [DataMember]
    public BmsPriceMode PriceMode { get; set; }

    /// <summary>Probability of closure (0–100).</summary>
    [DataMember]
    public Double? ClosureProbability { get; set; }

    /// <summary>Agency information.</summary>
    [DataMember]
    public String? Agency { get; set; }

    /// <summary>Notes for the offer.</summary>
    [DataMember]
    public String? Notes { get; set; }

    /// <summary>Notes included in the generated offer.</summary>
    [DataMember]
    public String? NotesInOffer { get; set; }

    /// <summary>Used documents text.</summary>
    [DataMember]
    public String? UsedDocs { get; set; }

    /// <summary>Requested delivery date (nullable).</summary>
    [DataMember]
    public DateTime? DeliveryDate { get; set; }

    /// <summary>Estimated closure date (nullable).</summary>
    [DataMember]
    public DateTime? EstimatedCloseDate { get; set; }

    /// <summary>Actual closure date when the offer is closed (nullable).</summary>
    [DataMember]
    public DateTime? ClosureDate { get; set; }

    /// <summary>Distance to site (nullable).</summary>
    [DataMember]
    public BmsOfferDistance? Distance { get; set; }

    /// <summary>Complexity classification (nullable).</summary>
    [DataMember]
    public BmsOfferComplexity? Complexity { get; set; }

    /// <summary>Platform classification (nullable).</summary>
    [DataMember]
    public BmsOfferPlatform? Platform { get; set; }

    /// <summary>Type of customer (nullable).</summary>
    [DataMember]
    public BmsCustomerType? CustomerType { get; set; }

    /// <summary>Type of contract.</summary>
    [DataMember]
    public BmsContractType ContractType { get; set; }

    /// <summary>Market classification (nullable).</summary>
    [DataMember]
    public BmsMarketType? MarketType { get; set; }

    /// <summary>Offer type classification.</summary>
    [DataMember]
    public BmsOfferType OfferType { get; set; }

    /// <summary>Sales process type.</summary>
    [DataMember]
    public BmsSalesProcess SalesProcess { get; set; }

    /// <summary>
    /// True only for the Consultative and Service processes; every other value excludes services.
    /// </summary>
    public bool CanIncludeService => this.SalesProcess == BmsSalesProcess.Consultative || this.SalesProcess == BmsSalesProcess.Service;
#endregion DataMembers

#region BmsObject

    /// <summary>
    /// Fixed description for every project, whatever is set.
    /// </summary>
    public override String Description
    {
        // The same fixed text is always returned.
        get => "Offerta BMS";
        // Assignments are discarded, including one made on import.
        set { }
    }

    /// <summary>
    /// A project holds only titles, which are the top of the tree below it.
    /// </summary>
    public override Type[] AllowedChildrenTypes => [typeof(BmsTitle)];

    /// <summary>
    /// Fixed display name for the UI.
    /// </summary>
    public override String ObjectTypeName => "Progetto";

    /// <summary>
    /// Settings used to decide parts of offer to display when printing.
    /// </summary>
    [DataMember]
    public BmsProjectPrintSettings PrintSettings { get; set; } = new BmsProjectPrintSettings();

    /// <summary>
    /// Stored at project level and not part of the child tree, so tree operations never touch it.
    /// </summary>
    [DataMember]
    public List<BmsUserExtraCost> UserExtraCost { get; set; } = new List<BmsUserExtraCost>();

    #endregion BmsObject
}

using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Enums;
using BmsExportModels.Tree;

namespace BmsExportModels;

/// <summary>
/// Represents an individual item or grouped item within an offer. Items can be standalone
/// or be part of grouped multi-item entries. Items can reference a supplier via <see cref="IBmsSupplier"/>.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsItem : BmsObject
{
    /// <summary>
    /// Used when no part number is known; PartNumberExim stays null, so AddChild skips its
    /// same-part-number guard for this group.
    /// </summary>
    internal BmsItem() { this.PartNumberExim = null; }
    /// <summary>
    /// The part number set here is what AddChild compares against to stop a group from containing
    /// its own part.
    /// </summary>
    public BmsItem(string partNumberExim) { this.PartNumberExim = partNumberExim; }


    /// <summary>
    /// Returns a string for UI and logging purposes.
    /// </summary>
    public override string ToString() => $"Item: {base.ToString()}";


#region DataMembers

    /// <summary>SAP part number assigned to this item.</summary>
    [DataMember]
    public string PartNumberSap { get; set; }

    /// <summary>Internal EXIM / Catalog/PPA code for the item.</summary>
    [DataMember]
    public string PartNumberExim { get; set; }

    /// <summary>Description used for SAP reporting/exports.</summary>
    [DataMember]
    public string DescriptionSap { get; set; }

    /// <summary>Notes for the item.</summary>
    [DataMember]
    public string Notes { get; set; }

    /// <summary>
    /// If the item is a child of a multi-item group, multiply by the parent quantity
    /// to determine the total quantity for this child.
    /// </summary>
    /// <remarks>Read-only computed property; not serialized.</remarks>
    public int TotalQuantity => this.parent is BmsItem item
                                ? this.Quantity * item.Quantity
                                : this.Quantity;

    /// <summary>List price for one unit.</summary>
    [DataMember]
    public double UnitListPrice { get; set; }

    /// <summary>PMV-based unit price used for certain company procedures.</summary>
    [DataMember]
    public double UnitPMVPrice { get; set; }

    /// <summary>Transfer price for one unit.</summary>
    [DataMember]
    public double UnitTransferPrice { get; set; }

    /// <summary>Net price for one unit after considering explicit discounts.</summary>
    [DataMember]
    public double UnitNetPrice { get; set; }

    /// <summary>Explicit discount 1 applied (percentage).</summary>
    [DataMember]
    public double Discount1 { get; set; }

    /// <summary>Explicit discount 2 applied (percentage).</summary>
    [DataMember]
    public double Discount2 { get; set; }

    /// <summary>Explicit discount 3 applied (percentage).</summary>
    [DataMember]
    public double Discount3 { get; set; }

    /// <summary>Explicit discount 4 applied (percentage).</summary>
    [DataMember]
    public double Discount4 { get; set; }

    /// <summary>Flag: item code defined by user (not catalog).</summary>
    [DataMember]
    public bool IsUserCode { get; set; }

    /// <summary>Flag: item requires release control.</summary>
    [DataMember]
    public bool IsRilascioControllato { get; set; }

    /// <summary>Flag: item represents a service.</summary>
    [DataMember]
    public bool IsService { get; set; }

    /// <summary>Flag: item is a spare part.</summary>
    [DataMember]
    public bool IsSparePart { get; set; }

    /// <summary>Optional row reference used for imports/exports.</summary>
    [DataMember]
    public string RowReference { get; set; }

    /// <summary>Supplier reference (assigned persisted object).</summary>
    [DataMember]
    public BmsSupplier Supplier { get; set; }


    /// <summary>Visibility flag for item in reports and BOMs.</summary>
    [DataMember]
    public bool Visible { get; set; } = true;

    /// <summary>Quantity of this item (used for multi-item grouping as multiplier).</summary>
    [DataMember]
    public int Quantity { get; set; } = 1;

    /// <summary>Dissimilarity type assigned to this item (default = None).</summary>
    [DataMember]
    public BmsDissimilarityType Dissimilarity { get; set; } = BmsDissimilarityType.None;

#endregion DataMembers


#region BmsObject

    /// <summary>
    /// Checks the parent's type only, so an item placed directly under a paragraph is never a
    /// sub-item, even when IsMultiItem is set.
    /// </summary>
    public bool IsSubItem => this.Parent is BmsItem;

    /// <summary>
    /// Indicates whether this item is a Multi-Item (a grouping parent that contains other items).
    /// </summary>
    [DataMember]
    public bool IsMultiItem { get; set; }

    /// <summary>Flag used by export/import to mark items present in the catalog.</summary>
    [DataMember]
    public bool ExistInCatalog { get; set; }

    /// <summary>
    /// Backing field is serialized directly; the public getter may return the parent's value
    /// instead, so this field can differ from what callers see.
    /// </summary>
    [DataMember]
    private string? pointListOwnerId;
    /// <summary>
    /// Sub-items inherit the owner id of their group. For example, a child under a group owned by
    /// list "A" reports "A" whatever its own field holds.
    /// </summary>
    public string? PointListOwnerId
    {
        get => this.parent is BmsItem item
                ? item.PointListOwnerId
                : this.pointListOwnerId;
        // The setter always writes the local field, even for a sub-item whose getter reads the
        // parent, so a value set on a sub-item stays hidden while it has a BmsItem parent.
        set
        {
            if (value != this.pointListOwnerId)
                this.pointListOwnerId = value;
        }
    }

    /// <summary>
    /// Both null and empty count as not owned.
    /// </summary>
    public bool IsOwnedByPointLIst => !string.IsNullOrEmpty(this.PointListOwnerId);

    /// <summary>
    /// Only top-level items may hold children, which limits grouping to a single level: a sub-item
    /// gets an empty list, so CanAddChild always rejects for it.
    /// </summary>
    public override System.Type[] AllowedChildrenTypes
        => this.IsSubItem ? [] : [typeof(BmsItem)];

    /// <summary>
    /// Fixed display name for the UI; it is not used in any tree check.
    /// </summary>
    public override string ObjectTypeName => "Articolo";

    #endregion BmsObject


    #region Composite Methods

    /// <summary>
    /// Determines whether a given child can be added to this item.
    /// </summary>
    /// <param name="child">Candidate child object.</param>
    /// <returns><c>true</c> when the child is allowed according to <see cref="AllowedChildrenTypes"/>.</returns>
    /// <remarks>Restricts child insertion when the child is itself a multi-item or violates allowed types.</remarks>
    public override bool CanAddChild(IBmsObject child)
    {
        // A group cannot be nested inside another group, even though the type check alone would
        // allow BmsItem.
        if (child is BmsItem subitem && subitem.IsMultiItem) return false;  // Prevent adding multi

        // Null or disallowed types are rejected by the base type check.
        return base.CanAddChild(child);
    }

    /// <summary>
    /// Adds a child to this item. Marks the parent as a Multi-Item when children are added.
    /// </summary>
    /// <param name="child">Child object to add.</param>
    /// <exception cref="System.ArgumentException">When a group item tries to add a child with the same part number.</exception>
    public override void AddChild(IOfferItem child)
    {
        // The check runs only when this item has a non-blank part number; two null part numbers
        // never trigger it.
        if (child is BmsItem item &&
            !string.IsNullOrWhiteSpace(this.PartNumberExim) &&
            item.PartNumberExim == this.PartNumberExim)
        {
            // Thrown before IsMultiItem is set, so a rejected add leaves the flag unchanged.
            throw new System.ArgumentException(
                "You can not add in group item a child with the same part number of the parent group");
        }

        // Set before base.AddChild, so if the base throws for a disallowed child, this item stays
        // marked as a multi-item with no new child.
        this.IsMultiItem = true;
        // Runs the base type check and, with IsSubItem, keeps grouping to one level.
        base.AddChild(child);
    }

    /// <summary>
    /// Inserts a child at the specified index and marks this item as a Multi-Item.
    /// </summary>
    /// <param name="index">Index where to insert.</param>
    /// <param name="child">Child to insert.</param>
    public override void InsertChild(int index, IOfferItem child)
    {
        // Same ordering as AddChild: the flag is set even when the base insert throws. Unlike
        // AddChild, there is no part-number check here.
        this.IsMultiItem = true;
        // The base insert validates the child type, and the part-number duplicate check is not
        // applied on this path.
        base.InsertChild(index, child);
    }

    /// <summary>
    /// Removes a child. If this item becomes an empty Multi-Item, the item is removed from its parent.
    /// </summary>
    /// <param name="child">Child to remove.</param>
    /// <remarks>Overload exists to optionally control removal of empty multi-item containers.</remarks>
    public override void RemoveChild(IOfferItem child) => this.RemoveChild(child, true);


    /// <summary>
    /// Removes a child and optionally removes empty multi-item parents up the chain.
    /// </summary>
    /// <param name="child">Child to remove.</param>
    /// <param name="removeEmptyMultiItems">When <c>true</c>, empty multi-item containers will be removed from their parent.</param>
    public void RemoveChild(IOfferItem child, bool removeEmptyMultiItems)
    {
        // Does nothing when the child is not present, yet the empty-group cleanup below still
        // runs.
        base.RemoveChild(child);

        // Only groups are removed automatically; a plain item with no children is kept.
        if (removeEmptyMultiItems &&
            this.IsMultiItem &&
            this.Children.Count == 0)
        {
            // Detaches this now-empty group from its parent. If the parent is an item, its own
            // RemoveChild override runs, which can cascade upward.
            this.Parent?.RemoveChild(this);
        }
    }

#endregion Composite Methods
}

using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Tree;

namespace BmsExportModels;

/// <summary>
/// Paragraph used to hold a readable description of what is modelled inside a chapter.
/// Paragraphs may contain items (<see cref="BmsItem"/>) or a user point list (<see cref="BmsUserPointList"/>).
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsParagraph : BmsObject, IBmsSection
{
    /// <summary>
    /// Returns a string for UI and logging purposes.
    /// </summary>
    public override string ToString() => $"Paragraph: {base.ToString()}";


#region DataMembers

    /// <summary>IO points explicitly assigned to this paragraph.</summary>
    [DataMember]
    public BmsIOPoints IOPoints { get; set; } = new BmsIOPoints();

    /// <summary>Notes for the paragraph.</summary>
    [DataMember]
    public String? Notes { get; set; }

    // Discounts and display flags
    [DataMember]
    public double DefaultDiscount1 { get; set; }

    /// <summary>
    /// Same meaning as DefaultDiscount1, for the second discount slot.
    /// </summary>
    [DataMember]
    public double DefaultDiscount2 { get; set; }

    /// <summary>
    /// Same meaning as DefaultDiscount1, for the third discount slot.
    /// </summary>
    [DataMember]
    public double DefaultDiscount3 { get; set; }

    /// <summary>
    /// Same meaning as DefaultDiscount1, for the fourth discount slot.
    /// </summary>
    [DataMember]
    public double DefaultDiscount4 { get; set; }

    /// <summary>
    /// Display flags mirror the chapter and title flags of the same names.
    /// </summary>
    [DataMember]
    public bool DisplayTotal { get; set; }

    /// <summary>
    /// Controls whether item prices are shown for this paragraph.
    /// </summary>
    [DataMember]
    public bool DisplayPrice { get; set; }

    /// <summary>
    /// Controls whether this paragraph appears in the BOM report.
    /// </summary>
    [DataMember]
    public bool DisplayInBOMReport { get; set; }

    /// <summary>
    /// Marks that this paragraph holds IO points with items assigned.
    /// </summary>
    [DataMember]
    public bool ContainsIOPointsWithItems { get; set; }
#endregion DataMembers
#region BmsObject

    /// <summary>
    /// Paragraphs are the only level that holds items and point lists.
    /// </summary>
    public override Type[] AllowedChildrenTypes => [typeof(BmsItem), typeof(BmsUserPointList)];

    /// <summary>
    /// Fixed display name for the UI.
    /// </summary>
    public override string ObjectTypeName => "Paragrafo";

    /// <summary>
    /// Overrides default behavior when adding children to handle <see cref="BmsUserPointList"/> id uniqueness.
    /// </summary>
    /// <param name="child">Child to add.</param>
    public override void AddChild(IOfferItem child)
    {
        // The id is fixed before the type check in the base, so even a rejected list can have its
        // Id rewritten.
        if (child is BmsUserPointList ptl) TestAndFixUserPointIds(ptl);

        // The base AddChild validates the type and sets the parent.
        base.AddChild(child);
    }

    /// <summary>
    /// Overrides default insertion logic to handle user point-list ids.
    /// </summary>
    /// <param name="index">Insert index.</param>
    /// <param name="child">Child to insert.</param>
    public override void InsertChild(int index, IOfferItem child)
    {
        // Same id handling as AddChild, done before the base insert.
        if (child is BmsUserPointList ptl) TestAndFixUserPointIds(ptl);

        // The base insert validates the type and places the child at the given index.
        base.InsertChild(index, child);
    }

    /// <summary>
    /// Overrides removal to also remove items bound to a removed user point list.
    /// </summary>
    /// <param name="child">Child to remove.</param>
    public override void RemoveChild(IOfferItem child)
    {
        // Bound items are removed first, then the list itself.
        if (child is BmsUserPointList plist) this.RemoveItemsBindToPointList(plist);

        // A no-op when the list was never a child here; its bound items were still removed above.
        base.RemoveChild(child);
    }
#endregion BmsObject

#region Private Methods

    /// <summary>
    /// Each item goes through this same override, which has no effect on an item that is not a
    /// point list.
    /// </summary>
    private void RemoveItemsBindToPointList(BmsUserPointList pointList)
    {
        // Snapshot first — RemoveChild(item) modifies the list we are reading from.
        foreach (var item in pointList.OwnedItems().ToList())
            this.RemoveChild(item);
    }

    /// <summary>
    /// Gives the list an id that is non-empty and unique among this paragraph's other point lists;
    /// the list itself is left out of the comparison.
    /// </summary>
    private void TestAndFixUserPointIds(BmsUserPointList bmsUserPointList)
    {
        // Excluding the list itself lets a re-add or re-insert keep its current id.
        var existingIds = this.children.OfType<BmsUserPointList>()
                                 .Where(x => x != bmsUserPointList)
                                 .Select(x => x.Id)
                                 .ToList();

        // Starts as not a duplicate; the checks below decide whether a new id is needed.
        bool duplicate = false;

        if (!String.IsNullOrEmpty(bmsUserPointList.Id))
        {
            // Only point lists directly under this paragraph are compared, so ids are unique per
            // paragraph, not across the project.
            if (existingIds.Contains(bmsUserPointList.Id))
                duplicate = true;
        }
        else
        {
            // A null or empty id is treated as a duplicate, so one is always generated.
            duplicate = true;
        }

        // Loops until the new GUID is absent from the list; a collision is unlikely but still
        // re-checked.
        while (duplicate)
        {
            // Default format is 36 characters, with dashes and no braces.
            String newId = System.Guid.NewGuid().ToString();
            if (!existingIds.Contains(newId))
            {
                // The id is replaced, so anything holding the old id will no longer match.
                bmsUserPointList.Id = newId;
                // Ends the loop once a unique id is assigned.
                duplicate = false;
            }
        }
    }
#endregion Private Methods
}

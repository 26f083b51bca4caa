using System.Reflection;
using System.Runtime.Serialization;

using BmsExportModels.Tree;

namespace BmsExportModels;

/// <summary>
/// Base implementation for BMS objects. Implements helper methods for building and maintaining tree nodes.
/// </summary>
[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public abstract class BmsObject : IBmsObject
{
    /// <summary>
    /// The mutable list is the serialized store. Children is only a read-only view over it, so all
    /// changes must go through this list.
    /// </summary>
    [DataMember] protected List<IOfferItem> children = new();

    /// <summary>
    /// The wrapper holds a reference to the list object, not a copy, so the list field must never
    /// be reassigned or the view goes stale.
    /// </summary>
    public BmsObject()
    {
        this.Children = this.children.AsReadOnly();
    }

    // The read-only wrapper is not serialized; rebuild it over the deserialized list.
    [ OnDeserialized ]
    internal void OnDeserializedMethod(StreamingContext context)
    {
        // DataContract deserialization skips constructors, so without this call Children would be
        // null after import.
        this.Children = this.children.AsReadOnly();
    }


    /// <summary>
    /// Returns a string for UI and logging purposes.
    /// </summary>
    public override string ToString() => this.Description ?? "NULL";


    #region DataMembers

    /// <summary>Creation datetime for this item.</summary>
    [DataMember]
    public DateTime CreationDate { get; set; } = DateTime.Now;

    /// <summary>Last edit datetime for this item.</summary>
    [DataMember]
    public DateTime LastEditDate { get; set; } = DateTime.Now;

    /// <summary>Net price for this object (aggregated or item-level).</summary>
    [DataMember]
    public double NetPrice { get; set; }

    /// <summary>List price for this object (aggregated or item-level).</summary>
    [DataMember]
    public double ListPrice { get; set; }

    /// <summary>Transfer price for this object (aggregated or item-level).</summary>
    [DataMember]
    public double TransferPrice { get; set; }

    /// <summary>PMV price for this object (aggregated or item-level).</summary>
    [DataMember]
    public double PMVPrice { get; set; }

    /// <summary>Human readable description for this object.</summary>
    [DataMember]
    public virtual string Description { get; set; }

    #endregion DataMembers


    #region Composite Items

    /// <summary>Object type name (human friendly) for UI.</summary>
    public abstract string ObjectTypeName { get; }

    /// <summary>Allowed child types for this object (used by <see cref="CanAddChild"/>).</summary>
    public abstract Type[] AllowedChildrenTypes { get; }

    /// <summary>Parent node in the tree. Settable to allow maintenance operations.</summary>
    public virtual IOfferItem? Parent
    {
        // No parent for roots and for nodes that have been detached.
        get => this.parent;
        set
        {
            // Setting the parent does not add this node to the new parent's child list; callers
            // keep both sides in step.
            if (!Object.ReferenceEquals(value, this.parent))
                this.parent = value;
        }
    }
     /// <summary>
     /// Serialized with IsReference, so the back-pointer and the parent's children list resolve to
     /// the same instance on import.
     /// </summary>
     [DataMember]
    protected IOfferItem parent;

    /// <summary>
    /// Exposed read-only view of child nodes. Public API uses generic interface; the mutable list is protected.
    /// </summary>
    public IReadOnlyCollection<IOfferItem> Children { get; private set; }

    /// <summary>
    /// Determines whether a child of the given type is allowed as a child of this object.
    /// </summary>
    /// <param name="child">Child object to test.</param>
    /// <returns><c>true</c> when child type is allowed; otherwise <c>false</c>.</returns>
    public virtual bool CanAddChild(IBmsObject child)
    {
        // A null child, or one that does not implement IBmsObject, ends up with a null type and is
        // rejected.
        Type? childType = child?.GetType();
        if (childType != null && this.AllowedChildrenTypes.Contains(childType)) return true;
        else return false;
    }

    /// <summary>
    /// Adds a child node to this object. Sets the parent relationship.
    /// </summary>
    /// <param name="child">Child to add.</param>
    /// <exception cref="ArgumentException">Thrown when child is not allowed.</exception>
    public virtual void AddChild(IOfferItem child)
    {
        // A failed cast gives null, which CanAddChild rejects, so the child must implement
        // IBmsObject.
        if (this.CanAddChild(child as IBmsObject))
        {
            // Parent is set even when the child is already in the list, so adding twice is
            // harmless and never duplicates an entry.
            child.Parent = this;
            // Reference lookup that avoids duplicates. Note that the child is not removed from any
            // previous parent.
            if (!children.Contains(child))
                children.Add(child);
        }
        else
        {
            // A null child is reported as "Null" in the message rather than raising a
            // null-reference error.
            String childType = child?.GetType().Name ?? "Null";
            throw new ArgumentException($"BMS: Object {childType} can not be added as child of {this.GetType().Name}");
        }
    }

    /// <summary>
    /// Inserts a child at the specified index. Sets parent relationship and validates allowed types.
    /// </summary>
    /// <param name="index">Index when the child must be placed.</param>
    /// <param name="child">Child node to insert.</param>
    /// <exception cref="ArgumentException">Thrown when child is not allowed.</exception>
    public virtual void InsertChild(int index, IOfferItem child)
    {
        // There is no duplicate check here, unlike AddChild, so the same child can appear twice.
        if (this.CanAddChild(child as IBmsObject))
        {
            // Index must be between 0 and Count, or List.Insert throws
            // ArgumentOutOfRangeException.
            this.children.Insert(index, child);
            // The parent is assigned only after a successful insert.
            child.Parent = this;
        }
        else
        {
            String childType = child?.GetType().Name ?? "Null";
            throw new ArgumentException($"BMS: Object {childType} can not be insert as child of {this.GetType().Name}");
        }
    }

    /// <summary>
    /// Replaces a child element at the specified index with a new child.
    /// </summary>
    /// <param name="index">Index of the child to replace.</param>
    /// <param name="child">Replacement child.</param>
    /// <exception cref="ArgumentException">Thrown when child is not allowed.</exception>
    public void ReplaceChildAtIndex(int index, IOfferItem child)
    {
        // The type is checked once here, and again inside InsertChild.
        if (this.CanAddChild(child as IBmsObject))
        {
            // Captured before inserting, since the insert moves the old child to index+1. Index
            // must already exist.
            IOfferItem old = children[index];
            // Virtual call, so a paragraph's point-list id fix and a group's multi-item flag both
            // apply.
            this.InsertChild(index, child);
            // Virtual too: on an item, removing the old child never leaves the group empty,
            // because the new child was inserted first.
            this.RemoveChild(old);
        }
        else
        {
            String childType = child?.GetType().Name ?? "Null";
            // Thrown before any change, so the tree stays as it was.
            throw new ArgumentException($"BMS: Object {childType} can not replace another child of {this.GetType().Name}");
        }
    }

    /// <summary>
    /// Removes the specified child from this node if present. Clears its parent reference.
    /// </summary>
    /// <param name="child">Child to remove.</param>
    public virtual void RemoveChild(IOfferItem child)
    {
        // Removing a child that is not present is a no-op and leaves its parent untouched.
        if (this.children.Contains(child))
        {
            // Removes the first matching reference only.
            this.children.Remove(child);
            // Cleared after removal; for a point list, the paragraph override has already removed
            // its bound items first.
            child.Parent = null;
        }
    }

    /// <summary>
    /// Removes all children from this node and clears their parent references.
    /// </summary>
    public void ClearChildren()
    {
        // Parents are cleared before the list is emptied, while each child can still be reached
        // through the list.
        foreach (var child in this.children) child.Parent = null;
        // Non-virtual and skips the subclass cleanup, so a paragraph's bound items and an item's
        // empty-group removal are not triggered.
        this.children.Clear();
    }

    #endregion Composite Items
}

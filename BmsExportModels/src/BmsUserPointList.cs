/*
 * Stores counts of AI, DI, AO, DO and PL points as nullable values, and exposes them through
 * IBmsIOPoints as plain ints, where a missing count reads as 0. OwnedItems finds the BmsItem
 * siblings whose PointListOwnerId equals this list's Id. That match is what links items to their
 * point list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;

namespace BmsExportModels;

[DataContract(IsReference = true), Obfuscation(Exclude = true)]
public class BmsUserPointList : BmsObject, IBmsIOPointsWithId
{
    public override string ToString() => "User points list: " + base.ToString();

    /// <summary>
    /// Each new instance gets a fresh GUID string. A deserialized instance takes the stored value
    /// from this data member instead.
    /// </summary>
    [DataMember] public string Id { get; set; } = Guid.NewGuid().ToString();
    [DataMember] public int? NumAI { get; set; }
    [DataMember] public int? NumDI { get; set; }
    [DataMember] public int? NumAO { get; set; }
    [DataMember] public int? NumDO { get; set; }
    [DataMember] public int? NumPL { get; set; }
    [DataMember] public string Acronym { get; set; }
    [DataMember] public string Notes { get; set; }

    /// <summary>
    /// Reading a null count through the interface gives 0. Writing through the interface always
    /// stores a non-null value, so after such a set the nullable property is no longer null.
    /// </summary>
    int IBmsIOPoints.NumAI { get => NumAI ?? 0; set => NumAI = value; }
    int IBmsIOPoints.NumDI { get => NumDI ?? 0; set => NumDI = value; }
    int IBmsIOPoints.NumAO { get => NumAO ?? 0; set => NumAO = value; }
    int IBmsIOPoints.NumDO { get => NumDO ?? 0; set => NumDO = value; }
    int IBmsIOPoints.NumPL { get => NumPL ?? 0; set => NumPL = value; }

    public override Type[] AllowedChildrenTypes => [];
    public override string ObjectTypeName => "Punti IO";

    public IEnumerable<BmsItem> OwnedItems()
    {
        // Without a parent the result is an empty sequence, not null. Only items under the same
        // parent are searched, so an item elsewhere in the tree is not returned even if its
        // PointListOwnerId equals Id.
        return Parent?.Children.OfType<BmsItem>().Where(x => x.PointListOwnerId == Id) ?? Array.Empty<BmsItem>();
    }
}

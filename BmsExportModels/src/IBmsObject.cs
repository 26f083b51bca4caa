/*
 * Describes a node of the offer tree by its type name, allowed child types, four prices, creation
 * and last-edit dates and a settable description. It also has CanAddChild, which takes a candidate
 * child object.
 */
using BmsExportModels.Tree;
using System;

namespace BmsExportModels
{
    public interface IBmsObject : IOfferItem
    {
        string ObjectTypeName { get; }
        Type[] AllowedChildrenTypes { get; }

        bool CanAddChild(IBmsObject child);
        double NetPrice { get; }
        double ListPrice { get; }
        double TransferPrice { get; }
        double PMVPrice { get; }
        DateTime LastEditDate { get; }
        DateTime CreationDate { get; }

        string Description { get; set; }
    }
}

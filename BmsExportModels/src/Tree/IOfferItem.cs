/*
 * Narrows the tree contract to offer items and adds a setter to Parent.
 */
namespace BmsExportModels.Tree;

public interface IOfferItem
    : ITreeItem<IOfferItem> {
    IOfferItem Parent { get; set; }
}

/*
 * Extends the offer-tree node with four settable default discounts and four flags that govern
 * display of totals and prices, BOM report inclusion, and IO points with items.
 */
namespace BmsExportModels;

public interface IBmsSection : IBmsObject
{
    double DefaultDiscount1 { get; set; }
    double DefaultDiscount2 { get; set; }
    double DefaultDiscount3 { get; set; }
    double DefaultDiscount4 { get; set; }
    bool DisplayTotal { get; set; }
    bool DisplayPrice { get; set; }
    bool DisplayInBOMReport { get; set; }
    bool ContainsIOPointsWithItems { get; set; }
}

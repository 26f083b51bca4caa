/*
 * IG is 1 and OG is 2, so the default value 0 matches no member.
 */
namespace BmsExportModels.Enums;

public enum BmsSupplierType
{
    IG = 1,
    OG
}

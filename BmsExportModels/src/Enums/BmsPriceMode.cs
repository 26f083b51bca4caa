/*
 * Values are set explicitly, and NetAndList's 3 is numerically Net plus List.
 */
namespace BmsExportModels.Enums;

public enum BmsPriceMode
{
    Net = 1,
    List = 2,
    NetAndList = 3
}

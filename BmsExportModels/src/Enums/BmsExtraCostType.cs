/*
 * Numbers its four members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsExtraCostType
{
    Materiali = 1,
    Engineering,
    Startup,
    PM
}

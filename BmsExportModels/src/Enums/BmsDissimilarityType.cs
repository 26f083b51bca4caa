/*
 * None is 1, not 0, so the default value 0 matches no member.
 */
namespace BmsExportModels.Enums;
public enum BmsDissimilarityType
{
    None = 1,
    Different,
    ExcludedFromSupply
}

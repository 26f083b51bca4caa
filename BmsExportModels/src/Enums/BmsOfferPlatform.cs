/*
 * Has one member, EcoStruxure, fixed at 2, so the values 0 and 1 match no member.
 */
namespace BmsExportModels.Enums;

public enum BmsOfferPlatform
{
    EcoStruxure = 2,
}

/*
 * Numbers its four members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsOfferType
{
    Budget = 1,
    Capitolato,
    Gara,
    Esecutivo
}

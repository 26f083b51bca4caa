/*
 * Numbers its four members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsOfferDistance
{
    Da0A100Km = 1,
    Da100A300Km,
    Oltre300Km,
    ViaggioAere0
}

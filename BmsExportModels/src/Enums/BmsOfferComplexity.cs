/*
 * Numbers its four members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsOfferComplexity
{
    ImpiantoCivile = 1,
    ImpiantoIndustrialeNavale,
    ImpiantoFarmaceutico,
    SupervisioniComplesse
}

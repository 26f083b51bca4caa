/*
 * Lists fourteen members numbered 1 to 14 in declaration order, so the default value 0 matches
 * none.
 */
namespace BmsExportModels.Enums;

public enum BmsMarketType
{
    LifeSciences = 1,
    OfficeBuildings,
    Healtcare,
    Education,
    Hospitality,
    DataCenter,
    Retail,
    Transportation,
    FoodBeverage,
    Pharma,
    Telecomunications,
    Governament,
    Residentials,
    Other,
}

/*
 * Numbers its three members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsContractType
{
    Privato = 1,
    Pubblico,
    Internazionale
}

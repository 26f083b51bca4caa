/*
 * Numbers its eight members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsOfferStatus
{
    InCorso = 1,
    Consegnata,
    Aggiudicata,
    Persa,
    Abbandonata,
    Valida,
    Incorporata,
    Servizi,
}

/*
 * Numbers its three members from 1, so the default value 0 matches none.
 */
namespace BmsExportModels.Enums;

public enum BmsSalesProcess
{
    Transactional = 1,
    Consultative,
    Service
}

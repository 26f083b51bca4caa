/*
 * Defines five settable point counts as ints. The second interface adds a settable string Id to
 * the same counts.
 */
namespace BmsExportModels
{
    public interface IBmsIOPoints
    {
        int NumAI { get; set; }
        int NumDI { get; set; }
        int NumAO { get; set; }
        int NumDO { get; set; }
        int NumPL { get; set; }
    }

    public interface IBmsIOPointsWithId : IBmsIOPoints
    {
        string Id { get; set; }
    }
}

/*
 * Keeps rows with a Ref, ids and two double maxima in a list, so one Ref can appear on many rows
 * in insertion order.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblLoa
{
    public int Ref;
    public int coaId;
    public int loaded;
    public int secId;
    public double maxIn;
    public double maxInAl;
}

public class TtCblLoa : List<TeCblLoa> { }
public class TqCblLim { }

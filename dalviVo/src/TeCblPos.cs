/*
 * Maps integer keys to entries of names, integer references and flags; the reference fields are
 * plain ints, so nothing here checks that the values they hold exist anywhere.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblPos
{
    public string name;
    public string desc;
    public int pos2Id;
    public int loaUwoRef;
    public int loaUwiRef;
    public int loaMulRef;
    public bool underground;
    public int k2ref;
    public bool hasLayers;
    public int uniMinCond;
}

public class TtCblPos : Dictionary<int, TeCblPos> { }

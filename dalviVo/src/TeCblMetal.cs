/*
 * Maps integer keys to entries holding a single description string, set by the one-argument
 * constructor.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblMetal
{
    public string desc;

    public TeCblMetal(string d)
    {
        desc = d;
    }
}

public class TtCblMetal : Dictionary<int, TeCblMetal> { }

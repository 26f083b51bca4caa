/*
 * Maps integer keys to entries that carry only a description string, set once through the
 * constructor.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblCoa
{
    public string desc;

    public TeCblCoa(string _desc)
    {
        desc = _desc;
    }
}

public class TtCblCoa : Dictionary<int, TeCblCoa> { }

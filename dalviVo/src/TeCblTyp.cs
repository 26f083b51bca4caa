/*
 * Maps integer keys to entries that carry only a description string, set once through the
 * constructor.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblTyp
{
    public string desc;

    public TeCblTyp(string _desc)
    {
        desc = _desc;
    }
}

public class TtCblTyp : Dictionary<int, TeCblTyp> { }

/*
 * Maps integer keys to entries that carry only a description string, set once through the
 * constructor.
 */
namespace dalviVo;

// Contacts List Functions

public class TeCntTyp
{
    public string desc;

    public TeCntTyp(string _desc)
    {
        desc = _desc;
    }
}

public class TtCntTyp : Dictionary<int, TeCntTyp> { }

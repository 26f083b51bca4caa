/*
 * Maps integer keys to entries attaching a modId, a type string, a pole mask, a priType int and a
 * catB flag, all set by the constructor.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeSwtTyp
{
    public int modId;
    public string type;
    public SwtPoles polMsk;
    public int priType;
    public bool catB;

    public TeSwtTyp(int _modId, string _type, SwtPoles _polMsk, int _priType, bool _catB)
    {
        modId = _modId;
        type = _type;
        polMsk = _polMsk;
        priType = _priType;
        catB = _catB;
    }
}

public class TtSwtTyp : Dictionary<int, TeSwtTyp> { }

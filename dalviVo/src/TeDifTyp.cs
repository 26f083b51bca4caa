// Type definition: module

namespace dalviVo;

// Dif Core List Functions

public class TeDifTyp
{
    public string desc;
    public bool swt;
    public bool iso;

    public TeDifTyp(string _desc, bool _swt, bool _iso)
    {
        desc = _desc;
        swt = _swt;
        iso = _iso;
    }
}

public class TtDifTyp : Dictionary<int, TeDifTyp> { }

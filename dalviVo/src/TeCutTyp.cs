namespace dalviVo;

// Cut Core List Functions

public class TeCutTyp
{
    public string desc;

    public TeCutTyp(string _desc)
    {
        desc = _desc;
    }
}

public class TtCutTyp : Dictionary<int, TeCutTyp> { }

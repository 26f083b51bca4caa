// Type definition: module


namespace dalviVo;

// Switch Core List Functions

public class TeSwtFam
{
    public string name;
    public SwtType type;
    public int pri;
    
    /// <summary>
    /// Family of switches with its name, switch type and a priority value.
    /// </summary>
    public TeSwtFam(string _name, SwtType _type, int _pri)
    {
        name = _name;
        type = _type;
        pri = _pri;
    }
}

public class TtSwtFam : Dictionary<int, TeSwtFam> { }

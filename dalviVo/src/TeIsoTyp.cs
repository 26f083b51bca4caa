// Type definition: module

namespace dalviVo;

// Switch Core List Functions

public class TeIsoTyp
{
    public string desc;
    
}

public class TtIsoTyp : Dictionary<int, TeIsoTyp> { }

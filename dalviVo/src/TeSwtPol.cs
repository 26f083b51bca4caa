// Type definition: modules

using System;
using System.Collections.Generic;

namespace dalviVo;

// Switch Core List Functions

public class TeSwtPol
{
    public string descShort;
    public string descLong;
    
    /// <summary>
    /// Both strings are stored as given; null or empty values are accepted without a check.
    /// </summary>
    public TeSwtPol(string _descShort, string _descLong)
    {
        descShort = _descShort;
        descLong = _descLong;
    }
}

public class TtSwtPol : Dictionary<int, TeSwtPol> { }

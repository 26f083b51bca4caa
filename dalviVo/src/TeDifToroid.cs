/*
 * Maps integer keys to entries that tie a difModRef int to three strings and a priority, all set
 * by the constructor.
 */
namespace dalviVo;

using System.Collections.Generic;
using System.Reflection.Emit;

// Dif Core List Functions

public class TeDifToroid
{
    public int difModRef;
    public int priority;
    public string type;
    public string model;
    public string code;

    //constructor
    public TeDifToroid(int d, string t, string m, string c, int p)
    {
        difModRef = d;
        type = t;
        model = m;
        code = c;
        // priority is the second field declared but the last constructor argument, passed after
        // the three strings.
        priority = p;
    }
}

public class TtDifToroid : Dictionary<int, TeDifToroid> { }

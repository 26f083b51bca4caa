/*
 * Maps integer keys to entries with a double sec and four R4/X4 pairs, each pair held in an
 * instance of the nested TCblRX class.
 */
using System.Collections.Generic;

namespace dalviVo;

// Cable Core List Functions

public class TeCblSec
{
    public double sec;
    /// <summary>
    /// TeCblSec has no constructor, so these four references stay null until assigned.
    /// </summary>
    public TCblRX uni;
    public TCblRX mul;
    public TCblRX uniAl;
    public TCblRX mulAl;

    public class TCblRX
    {
        public double R4;
        public double X4;

        public TCblRX(double _R4, double _X4)
        {
            R4 = _R4;
            X4 = _X4;
        }
    }

}

public class TtCblSec : Dictionary<int, TeCblSec> { }

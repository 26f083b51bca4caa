/*
 * Defines selection rows of dw and uw type, cut and In values plus further doubles, two list types
 * holding those rows, an empty TDBThread class, and an index entry that records start and end ints
 * for one uwSwtTyp and uwSwtCut pair, stored in a dictionary keyed by int.
 */
using System;
using System.Collections.Generic;

namespace dalviVo
{
    public class TeSwtSel
    {
        public int dwSwtTypId;
        public int dwSwtCutId;
        public double dwSwtInMax;
        public double dwSwtIrMax;
        public int uwSwtTypId;
        public int uwSwtCutId;
        public double uwSwtInMax;
        public double isdmul;

        public double ii;
        public double Is;
        public double irOnIr;
        public double imOnIm;
    }

    public class TDBThread
    {
    }

    public class TtSwtSel : List<TeSwtSel> { }
    public class TqSwtSel : List<TeSwtSel> { }

    public class TeSwtSelIdx
    {
        public int uwSwtTyp;
        public int uwSwtCut;
        public int start;
        public int end;

        /// <summary>
        /// type and cut fill uwSwtTyp and uwSwtCut; start and end are stored unchecked, so start
        /// greater than end is accepted.
        /// </summary>
        public TeSwtSelIdx(int type, int cut, int _start, int _end)
        {
            uwSwtTyp = type;
            uwSwtCut = cut;
            start = _start;
            end = _end;
        }
    }

    public class TtSwtSelIdx : Dictionary<int, TeSwtSelIdx> { } // 2nd argument: Type + Current -> 10*Type+Current
}

/*
 * Picks a fuse base from a catalogue by id. IsValid tests one base against a required current, a
 * pole mask and a voltage, and Find scans the dictionary with that test, preferring a requested
 * key.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeFuseBase
    {
        public string name;
        public int In;
        public int Vmax;
        public string linkSize;
        public SwtPoles poles;
        public FuseBaseAux aux;

        public bool IsValid(SwtPoles polMask, double reqIb, int tens)
        {
            // Passes when In covers reqIb, at least one flag in polMask is also in poles, and Vmax
            // is strictly above tens; for example, Vmax 400 with tens 400 fails.
            return In >= reqIb && (polMask & poles) != 0 && Vmax > tens;
        }
    }

    public class TtFuseBase : Dictionary<int, TeFuseBase> 
    {
        /// <summary>
        /// Returns val if that key passes, otherwise the first passing key in enumeration order,
        /// otherwise -1.
        /// </summary>
        public int Find(SwtPoles polMask, double reqIb, int tens, int val)
        {
            int r = -1;
            foreach (var fu in this) 
            {
                if (fu.Value.IsValid(polMask, reqIb, tens))
                {
                    if (fu.Key == val)
                    {
                        return val;
                    }
                    // Only the first passing key is kept as a fallback, and the loop goes on in
                    // case val turns up later.
                    if (r < 0)
                    {
                        r = fu.Key;
                    }
                }
            }
            return r;
        }
    }
}

/*
 * Picks a fuse disconnector by id with the same preference rule as the fuse-base lookup. The
 * validity test adds an icc check whose limit depends on the voltage band, and GetLinkSizes
 * gathers the non-empty link sizes of one record.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeFuseDisconnector
    {
        public string name;
        public SwtPoles poles;
        public int In;
        public int Vmax;
        public int icc415v;
        public int icc500v;
        public int icc690v;
        public string linkSize1;
        public string linkSize2;
        public string linkSize3;
        public FuseDisconnectorAux aux;

        public bool IsValid(SwtPoles polMask, double reqIb, int tens, double icc)
        {
            // Unlike the fuse-base check, Vmax equal to tens passes here.
            if (In < reqIb || (polMask & poles) == 0 || Vmax < tens)
            {
                return false;
            }

            // Bands: tens up to 415 uses icc415v, 416 to 500 uses icc500v, and 501 to 690 uses
            // icc690v; for example, tens 480 with icc 40 passes only if icc500v is at least 40.
            double limit = icc415v;
            if (tens > 415)
            {
                limit = icc500v;
            }
            if (tens > 500)
            {
                limit = icc690v;
            }
            // This runs after the limit is chosen, so any voltage above 690 fails whatever icc is.
            if (tens > 690)
            {
                return false;
            }
            // icc equal to the limit is still accepted.
            if (icc > limit)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Keeps slot order 1, 2, 3 and skips only slots equal to string.Empty.
        /// </summary>
        public List<string> GetLinkSizes()
        {
            List<string> r = new List<string>();
            foreach (var fu in new string[] { linkSize1, linkSize2, linkSize3})
            {
                if (fu != string.Empty)
                {
                    r.Add(fu);
                }                
            }
            return r;
        }
    }

    public class TtFuseDisconnector : Dictionary<int, TeFuseDisconnector>
    {
        /// <summary>
        /// Same search as TtFuseBase.Find: val is returned if it passes, otherwise the first
        /// passing key in enumeration order, otherwise -1.
        /// </summary>
        public int Find(SwtPoles polMask, double reqIb, int tens, double icc, int val)
        {
            int r = -1;
            foreach (var fu in this)
            {
                if (fu.Value.IsValid(polMask, reqIb, tens, icc))
                {
                    if (fu.Key == val)
                    {
                        return val;
                    }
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

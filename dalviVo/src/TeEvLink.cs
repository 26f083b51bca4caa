/*
 * Describes entries with a priority, a phase count, an integer protTyp code, several boolean
 * flags, ratings and description strings, stored in a dictionary keyed by integer id; an
 * integer-to-string dictionary is declared alongside.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeEvLink
    {
        public int pri;
        public int phases;
        public int protTyp;
        public bool com;
        public bool mid;
        public bool mnxOnSwt;
        public bool ac;
        public double pn;
        public double In;
        public double cosPhi;
        public double swtInMin;
        public string desc;
        public string desc_cad;
        public string socket;
        public string code;
        public string techSpecTag;
    }

    public class TtEvLink : Dictionary<int, TeEvLink>
    {
        public TtEvLink() : base()
        { }
    }

    public class TtEvLinkProtTyp : Dictionary<int, string>
    {
        public TtEvLinkProtTyp() : base()
        { }
    }
}

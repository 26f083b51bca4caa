/*
 * Declares fuse-link records, each with a rated current, a maximum voltage, an icuMax value and
 * two curve arrays, kept in a dictionary keyed by integer id, plus a list of limit entries that
 * each carry a fuseId.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeBTFuse
    {
        public string seriesName;
        public string size;
        public string type;
        public int In;
        public int vMax;
        public int icuMax;
        /// <summary>
        /// The x and y arrays are separate fields, and nothing here checks that they have the same
        /// length.
        /// </summary>
        public double[] curvex;
        public double[] curvey;
    }

    public class TtBTFuse : Dictionary<int, TeBTFuse>
    {
        public TtBTFuse() : base()
        { }
    }

    public class TeBTFuseLimits
    {
        public int fuseId;
        public double s;
        public double maxI;
    }

    public class TtBTFuseLimits : List<TeBTFuseLimits>
    {
        public TtBTFuseLimits() : base()
        { }
    }
}

/*
 * Defines engine-related descriptor records, each mostly a desc with sometimes a brief text, kept
 * in int-keyed dictionaries, plus TtEngSiz as a plain list of sizes. TqEngSiz is a list of the
 * same size entries that also keeps a TPar, a value with the same shape as Query's parameters and
 * an equality operator that compares every field.
 */
namespace dalviVo
{
    public class TeEngCooDev
    {
        public string desc;

        public TeEngCooDev(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtEngCooDev : Dictionary<int, TeEngCooDev>
    {
    }

    public class TeEngCooTyp
    {
        public string desc;
        public string brief;

        public TeEngCooTyp(string _desc, string _brief)
        {
            this.desc = _desc;
            this.brief = _brief;
        }
    }

    public class TtEngCooTyp : Dictionary<int, TeEngCooTyp>
    {
    }

    public class TeEngStart
    {
        public string desc;
        public string brief;

        public TeEngStart(string _desc, string _brief)
        {
            this.desc = _desc;
            this.brief = _brief;
        }
    }

    public class TtEngStart : Dictionary<int, TeEngStart>
    {
    }

    public class TeEngType
    {
        public string desc;
        public string brief;

        public TeEngType(string _desc, string _brief)
        {
            this.desc = _desc;
            this.brief = _brief;
        }
    }

    public class TtEngType : Dictionary<int, TeEngType>
    {
    }

    public class TeEngClass
    {
        public string desc;

        public TeEngClass(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtEngClass : Dictionary<int, TeEngClass>
    {
    }

    public class TeEngSiz
    {
        public double size;

        public TeEngSiz(double _size)
        {
            this.size = _size;
        }
    }

    /// <summary>
    /// A List and not a dictionary, so entries are addressed by position and duplicate sizes are
    /// kept.
    /// </summary>
    public class TtEngSiz : List<TeEngSiz>
    {
    }

    public class TqEngSiz : List<TeEngSiz>
    {
        public class TPar
        {
            int dev;
            CutType swtCutTyp;
            int type;
            int start;
            double pow;
            double icc;
            SwtPoles polmask;
            bool allowObsolete;

            /// <summary>
            /// Marks dev, type, start, pow and icc with -1 and swtCutTyp with -1 cast to CutType,
            /// sets polmask to 0 and leaves allowObsolete false, so a default TPar equals a
            /// parameter set only if that set carries the same sentinels.
            /// </summary>
            public TPar()
            {
                this.dev = -1;
                this.swtCutTyp = (CutType)(-1);
                this.type = this.start = -1;
                this.polmask = 0;
                this.pow = -1.0;
                this.icc = -1.0;
            }
            public TPar(int d, CutType sc, int t, int s, double p, double i, SwtPoles pm, bool ao)
            {
                this.dev = d;
                this.swtCutTyp = sc;
                this.type = t;
                this.start = s;
                this.pow = p;
                this.icc = i;
                this.polmask = pm;
                this.allowObsolete = ao;
            }

            /// <summary>
            /// Compares all eight fields, with the doubles compared by exact ==, so values like
            /// 0.1+0.2 and 0.3 count as different. Both operands are dereferenced, so neither may
            /// be null.
            /// </summary>
            public static bool operator ==(TPar cmp, TPar src)
            {
                return (cmp.dev == src.dev) &&
                    (cmp.swtCutTyp == src.swtCutTyp) &&
                    (cmp.type == src.type) &&
                    (cmp.start == src.start) &&
                    (cmp.pow == src.pow) &&
                    (cmp.icc == src.icc) &&
                    (cmp.polmask == src.polmask) &&
                    (cmp.allowObsolete == src.allowObsolete);
            }
            /// <summary>
            /// Defined through == with the operands swapped; since == compares fields
            /// symmetrically, the result is the plain negation.
            /// </summary>
            public static bool operator !=(TPar cmp, TPar src)
            {
                return !(src == cmp);
            }
        }

        /// <summary>
        /// Starts as a default TPar carrying the -1 sentinels.
        /// </summary>
        TPar actPar;

        public TqEngSiz()
        {
            this.actPar = new TPar();
        }

        public void Query(int dev, CutType swtCutTyp, int type, int start, double pow, double icc, SwtPoles polmask, bool allowObsolete)
        {
        }
    }
}

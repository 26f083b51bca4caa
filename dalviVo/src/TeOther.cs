/*
 * Declares plain record types for the coupler, can, tap and coordination tables. Each record is
 * paired with a collection type that is an int-keyed Dictionary or a List and adds no members.
 * Records with constructors copy every argument into a field. TeCanTap and TeTapSwtIso have no
 * constructor, so their fields are set after construction and otherwise keep their defaults (0,
 * null, false).
 */
namespace dalviVo
{
    #region Enginer
    #region Couplers
    public class TeCppTyp
    {
        public string desc;

        public TeCppTyp(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtCppTyp : Dictionary<int, TeCppTyp>
    {
    }

    public class TeCppLoa
    {
        public string desc;

        public TeCppLoa(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtCppLoa : Dictionary<int, TeCppLoa>
    {
    }
    #endregion
    #endregion 

    #region Switchs
    #region Cans
    public class TeCanMod
    {
        public string name;
        public string range;
        public string link;
        public string techSpecTag;
        public double inMax;
        public int vMax;
        public double R1;
        public double R20;
        public double Rb0FN;
        public double Rb1FN;
        public double Rb0FP;
        public double Rb1FP;
        public double X1;
        public double XbFN;
        public double XbFP;
        public int Ref;
        public bool lighting;
        public bool smallDistribution;
        public bool cable;
        public bool obsolete;
        public double maxIbPerFeeder;
        public int pri;

        /// <summary>
        /// Note the double underscore in __name, and that vMax is an int here while TeCtrMod.vMax
        /// is a double. All values are stored exactly as passed, with no range checks.
        /// </summary>
        public TeCanMod(string __name, string _range, string _techSpecTag, double _inMax, int _vMax, double _R1, double _R20, double _Rb0FN, double _Rb1FN, double _Rb0FP,
            double _Rb1FP, double _X1, double _XbFN, double _XbFP, int _ref, bool _lighting, bool _smallDistribution, bool _cable, double _maxIbPerFeeder, int _pri, bool _obsolete, string _link)
        {
            this.name = __name;
            this.range = _range;
            this.techSpecTag = _techSpecTag;
            this.inMax = _inMax;
            this.vMax = _vMax;
            this.R1 = _R1;
            this.R20 = _R20;
            this.Rb0FN = _Rb0FN;
            this.Rb1FN = _Rb1FN;
            this.Rb0FP = _Rb0FP;
            this.Rb1FP = _Rb1FP;
            this.X1 = _X1;
            this.XbFN = _XbFN;
            this.XbFP = _XbFP;
            this.Ref = _ref;
            this.lighting = _lighting;
            this.smallDistribution = _smallDistribution;
            this.cable = _cable;
            this.maxIbPerFeeder = _maxIbPerFeeder;
            this.pri = _pri;
            this.obsolete = _obsolete;
            this.link = _link;
        }
    }

    /// <summary>
    /// Keyed by int; the record's own Ref field is stored separately from the dictionary key.
    /// </summary>
    public class TtCanMod : Dictionary<int, TeCanMod>
    {
    }

    /// <summary>
    /// Carries an int Ref like TeCanMod and TeCanTemp; no member in this file relates the three
    /// tables through it.
    /// </summary>
    public class TeCanIP
    {
        public int Ref;
        public string desc;
        public string ipBase;
        public string ipAcc;
        public double kDecl;

        public TeCanIP(int _ref, string _desc, string _ipBase, string _ipAcc, double _kDecl)
        {
            this.Ref = _ref;
            this.desc = _desc;
            this.ipBase = _ipBase;
            this.ipAcc = _ipAcc;
            this.kDecl = _kDecl;
        }
    }

    public class TtCanIP : Dictionary<int, TeCanIP>
    {
    }

    public class TeCanTemp
    {
        public int Ref;
        public int temp;
        public double mult;

        public TeCanTemp(int _ref, int _temp, double _mult)
        {
            this.Ref = _ref;
            this.temp = _temp;
            this.mult = _mult;
        }
    }

    public class TtCanTemp : Dictionary<int, TeCanTemp>
    {
    }

    /// <summary>
    /// Holds ids and a limit only. canMod and swtTyp are plain ints with no lookup here, so an id
    /// missing from its table is not detected at construction.
    /// </summary>
    public class TeCanSwt
    {
        public int vMax;
        public int canMod;
        public int swtTyp;
        public double iccMax;

        public TeCanSwt(int _vMax, int _canMod, int _swtTyp, double _iccMax)
        {
            this.vMax = _vMax;
            this.canMod = _canMod;
            this.swtTyp = _swtTyp;
            this.iccMax = _iccMax;
        }
    }

    public class TtCanSwt : Dictionary<int, TeCanSwt>
    {
    }
    #endregion

    #region Taps
    /// <summary>
    /// Has no constructor, so every int starts at 0, every string at null, polMask at its default
    /// value and isForFuse at false until set. Per the field notes, IFuse1 and IFuse2 act as 0/1
    /// flags.
    /// </summary>
    public class TeCanTap
    {
        public int Imax;
        public int Icu;
        public int modules;
        public int IFuse1;          // Para los conectores se guarda si se puede instalar Fuse1 : p.ej-> 0 == NO, 1 == Si (sin o con Fuse2, es lo mismo xq siempre hay Fuse1) 
        public int IFuse2;          // Para los conectores se guarda si se puede instalar Fuse2 : p.ej-> 0 == NO, 1 == Si 
        public SwtPoles polMask;     // Para los conectores con fusibles incrustados NO es el número de polos del conector, sino máscara que indica por donde iria el fusible en caso de usarla
        public string desc;
        public string range;
        public string fuseSize;
        public string fuseType1;
        public string fuseType2;
        public string symbol;
        public string descCAD;
        public bool isForFuse;      // Para los conectores se guarda si es para fusible 'true' o Normal 'false'
    }

    public class TtCanTap : Dictionary<int, TeCanTap>
    {
    }
    #endregion

    #region TapSwtIso
    /// <summary>
    /// Also has no constructor: tapId, swtModId and isoModId default to 0, intDif to false and cmd
    /// to the default value of SwtCommand.
    /// </summary>
    public class TeTapSwtIso
    {
        public int tapId;
        public int swtModId;
        public int isoModId;
        public bool intDif;
        public SwtCommand cmd;
    }

    /// <summary>
    /// A List, so duplicate rows are allowed and finding a row means scanning it.
    /// </summary>
    public class TtTapSwtIso : List<TeTapSwtIso>
    {
    }
    #endregion
    #endregion

    #region Coordination
    /// <summary>
    /// TeSwtRul and TeSwtCoo each hold only a desc text and are stored in int-keyed tables.
    /// </summary>
    public class TeSwtRul
    {
        public string desc;

        public TeSwtRul(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtSwtRul : Dictionary<int, TeSwtRul>
    {
    }

    public class TeSwtCoo
    {
        public string desc;

        public TeSwtCoo(string _desc)
        {
            this.desc = _desc;
        }
    }

    public class TtSwtCoo : Dictionary<int, TeSwtCoo>
    {
    }
    #endregion
}

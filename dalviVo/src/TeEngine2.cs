/*
 * Defines the starter and engine coordination records and their tables. TeEngCoo rows carry
 * switch, cut and contactor data as ids and name strings. TtEngCoo.GetClassicSwtMod turns a row's
 * swtMod name into a key of TMemDB.Instance.tSwtMod by matching names, which ties this table to
 * the singleton's switch model table.
 */
namespace dalviVo
{
    public class TeStarter
    {
        public string desc;
        public string ip;
        public string famcode;
        public string techSpecTag;
        public int fitGrpId;
        public double atvPow;
        public double atvCosPhi;


        /// <summary>
        /// The parameter order differs from the field order (techSpecTag comes second), so
        /// positional calls must follow the signature and not the field list.
        /// </summary>
        public TeStarter(string _desc, string _techSpecTag, string _ip, string _famcode, int _fitGrpId, double _atvPow, double _atvCosPhi)
        {
            this.desc = _desc;
            this.techSpecTag = _techSpecTag;
            this.ip = _ip;
            this.famcode = _famcode;
            this.fitGrpId = _fitGrpId;
            this.atvPow = _atvPow;
            this.atvCosPhi = _atvCosPhi;
        }
    }

    public class TtStarter : Dictionary<int, TeStarter>
    {
    }

    public class TeEngCoo
    {
        public int dev;
        public CutType swtCutTyp;
        public int type;
        public int start;
        public int engType;
        public double iccMax;
        public double pow;
        public double ib;
        public double iq;
        public string swt;
        public string swtMod;
        public string swtTyp;
        public string cut;
        public int starterId;
        public double In;
        public double im;
        public int ctrId;
        public int terId;
        public double regMin;
        public double regMax;
        public int swtFitGrpId;
        public int swtCoilGrpId;
        public bool obsolete;


        /// <summary>
        /// In and im are filled from _in and _im, which sit between _starterId and _ctrId in the
        /// signature.
        /// </summary>
        public TeEngCoo(int _dev, CutType _swtCutTyp, int _type, int _start, int _engType, double _iccMax, double _pow, double _ib, double _iq, string _swt, string _swtMod, string _swtTyp, string _cut, int _starterId, double _in, double _im, int _ctrId, int _terId, double _regMin, double _regMax, int _swtFitGrpId, int _swtCoilGrpId, bool _obsolete)
        {
            this.dev = _dev;
            this.swtCutTyp = _swtCutTyp;
            this.type = _type;
            this.start = _start;
            this.engType = _engType;
            this.iccMax = _iccMax;
            this.pow = _pow;
            this.ib = _ib;
            this.iq = _iq;
            this.swt = _swt;
            this.swtMod = _swtMod;
            this.swtTyp = _swtTyp;
            this.cut = _cut;
            this.starterId = _starterId;
            this.ctrId = _ctrId;
            this.terId = _terId;
            this.In = _in;
            this.im = _im;
            this.regMin = _regMin;

            this.regMax = _regMax;
            this.swtFitGrpId = _swtFitGrpId;
            this.swtCoilGrpId = _swtCoilGrpId;
            this.obsolete = _obsolete;
        }
    }

    public class TtEngCoo : Dictionary<int, TeEngCoo>
    {
        public TSwtId FindSwt(int type, int start, double pow, double icc, SwtPoles polmask, bool allowObsolete)
        {
            TSwtId sId = new TSwtId();
            return sId;
        }

        /// <summary>
        /// Returns -1 when engCooId is absent or when no switch model's name equals the row's
        /// swtMod; otherwise returns the first matching key in tSwtMod enumeration order. The match
        /// uses exact, case-sensitive string equality, so a trailing space in either name prevents
        /// a match.
        /// </summary>
        public int GetClassicSwtMod(int engCooId)
        {
            if (!this.ContainsKey(engCooId))
                return -1;

            TeEngCoo deEngCoo = this[engCooId];

            foreach (int key in TMemDB.Instance.tSwtMod.Keys) {
                if (TMemDB.Instance.tSwtMod[key].name == deEngCoo.swtMod)
                    return key;
            }

            return -1;
        }
    }

    /// <summary>
    /// A list of coordination rows and not a keyed table, so rows keep insertion order and carry no
    /// id.
    /// </summary>
    public class TqEngCoo : List<TeEngCoo>
    {
    }
}

/*
 * Defines entry records for three related tables and their lookups. TtCtrMod picks a model by
 * required current, pole mask and flags. TtTerMod picks a model that TtCtrTer, reached through
 * TMemDB.Instance, pairs with a given ctrId. TtCtrTer answers whether such a pair exists. Both
 * Find methods return the caller's id val as soon as it passes every filter, fall back to a chosen
 * candidate otherwise, and return -1 when nothing qualifies.
 */
using System.Linq;
using System.Security.Cryptography;

namespace dalviVo
{
    /// <summary>
    /// The constructor's parameter order does not follow the field order (techSpecTag and the two
    /// group ids come early), so positional calls must follow the signature.
    /// </summary>
    public class TeCtrMod
    {
        public string name;
        public string nameE;
        public string nameSCAD;
        public string polesE;
        public string comE;
        public string link;
        public string techSpecTag;
        public double inAC1;
        public double inAC3;
        public double inAC7a;
        public double inAC7b;
        public double inAC21;
        public double inAC22;
        public double vMax;
        public int polMsk;
        public int fitGrpId;
        public int coilGrpId;
        public bool tl;
        public bool acti9com;
        public int auxcom;
        public int priority;
        public bool obsolete;
        public bool photovoltaic_OK;

        public TeCtrMod(string _name, string _nameE, string _techSpecTag, int _fitGrpId, int _coilGrpId, string _nameSCAD, string _polesE, string _comE, double _inAC1, double _inAC3, double _inAC7a, double _inAC7b, double _inAC21, double _inAC22, double _vMax, int _polMsk, bool _tl, bool _acti9com, int _auxcom, int _priority, bool _obsolete, string _link, bool _photovoltaic)
        {
            this.name = _name;
            this.nameE = _nameE;
            this.techSpecTag = _techSpecTag;
            this.fitGrpId = _fitGrpId;
            this.coilGrpId = _coilGrpId;
            this.nameSCAD = _nameSCAD;
            this.polesE = _polesE;
            this.comE = _comE;
            this.inAC1 = _inAC1;
            this.inAC3 = _inAC3;
            this.inAC7a = _inAC7a;
            this.inAC7b = _inAC7b;
            this.inAC21 = _inAC21;
            this.inAC22 = _inAC22;
            this.vMax = _vMax;
            this.polMsk = _polMsk;
            this.tl = _tl;
            this.acti9com = _acti9com;
            this.auxcom = _auxcom;
            this.priority = _priority;
            this.obsolete = _obsolete;
            this.link = _link;

            this.photovoltaic_OK = _photovoltaic;
        }
    }

    public class TtCtrMod : Dictionary<int, TeCtrMod>
    {
        /// <summary>
        /// Scans Values in dictionary enumeration order. A model survives only if its tl matches,
        /// it is not obsolete unless allowObsolete, it is photovoltaic_OK when photovoltaicPln, its
        /// polMsk shares a bit with the request, its inAC3 reaches reqIb when engine or
        /// photovoltaicPln, and some other listed rating reaches reqIb. Among survivors, the lowest
        /// priority number wins.
        /// </summary>
        public int Find(double reqIb, bool engine, int polMsk, bool tl, int val, bool allowObsolete, bool photovoltaicPln)
        {
            int fId = -1;
            int fPr = -1;

            // A reqIb of exactly -1.0 is treated as no request and yields -1 without scanning.
            if (reqIb == -1.0)
                return fId;

            foreach (TeCtrMod deCtrMod in this.Values)
            {
                if (deCtrMod != null)
                {
                    if (deCtrMod.tl != tl)
                        continue;

                    if (deCtrMod.obsolete && !allowObsolete)
                        continue;

                    if (photovoltaicPln && !deCtrMod.photovoltaic_OK)
                        continue;

                    // Bitwise overlap test: a request of 0b0110 passes a model mask of 0b0100 and
                    // fails one of 0b0001.
                    if ((polMsk & deCtrMod.polMsk) == 0)
                        continue;

                    if (engine)
                        if (deCtrMod.inAC3 < reqIb)
                            continue;

                    if (photovoltaicPln)
                        if (deCtrMod.inAC3 < reqIb)
                            continue;

                    // inAC3 is not in this list, so when engine and photovoltaicPln are false, a
                    // model whose only adequate rating is inAC3 is skipped.
                    if ((deCtrMod.inAC1 < reqIb) && (deCtrMod.inAC7a < reqIb) && (deCtrMod.inAC7b < reqIb) &&
                        (deCtrMod.inAC21 < reqIb) && (deCtrMod.inAC22 < reqIb))
                        continue;

                    // Recovers the key by a linear search over the pairs, so each survivor costs
                    // another pass over the table.
                    int idx = this.First(x => x.Value == deCtrMod).Key;

                    // fId < 0 accepts the first survivor whatever its priority; after that, only a
                    // strictly smaller priority replaces it. For example, priorities 3 then 1
                    // select the second, and ties keep the first.
                    if ((fId < 0) || (fPr > deCtrMod.priority))
                    {
                        fId = idx;
                        fPr = deCtrMod.priority;
                    }

                    // The caller's current id wins once it qualifies, even when a lower priority
                    // number was already kept or appears later.
                    if (idx == val)
                        return idx;
                }
            }

            return fId;
        }
    }
    #region Terminals
    public class TeTerMod
    {
        public string name;
        public string nameE;
        public int fitGrpId;
        public double regMin;
        public double regMax;
        public bool obsolete;

        public TeTerMod(string _name, string _nameE, int _fitGrpId, double _min, double _max, bool _obsolete)
        {
            this.name = _name;
            this.nameE = _nameE;
            this.fitGrpId = _fitGrpId;
            this.regMin = _min;
            this.regMax = _max;
            this.obsolete = _obsolete;
        }
    }

    public class TtTerMod : Dictionary<int, TeTerMod>
    {
        /// <summary>
        /// Returns val if that terminal passes, or else the first passing one in enumeration order,
        /// or -1. Validity is checked against TMemDB.Instance.tCtrTer, so the pairs must be loaded
        /// in the singleton.
        /// </summary>
        public int Find(int ctrId, int val, bool allowObsolete)
        {
            int fId = -1;

            foreach (TeTerMod deTerMod in this.Values)
            {
                if (deTerMod != null)
                {
                    if (deTerMod.obsolete && !allowObsolete)
                        continue;

                    int idx = this.First(x => x.Value == deTerMod).Key;

                    if (!TMemDB.Instance.tCtrTer.Valid(ctrId, idx))
                        continue;

                    if (fId < 0)
                        fId = idx;

                    if (val == idx)
                        return idx;
                }
            }

            return fId;
        }
    }
    #endregion

    public class TeCtrTer
    {
        public int ctr;
        public int ter;

        public TeCtrTer(int _ctr, int _ter)
        {
            ctr = _ctr;
            ter = _ter;
        }
    }

    public class TtCtrTer : Dictionary<int, TeCtrTer>
    {
        /// <summary>
        /// Linear scan that returns true at the first entry pairing ctrId with terId, so duplicate
        /// pairs are harmless.
        /// </summary>
        public bool Valid(int ctrId, int terId)
        {
            foreach (TeCtrTer deCtrTer in this.Values)
                if (deCtrTer != null)
                    if ((deCtrTer.ctr == ctrId) && (deCtrTer.ter == terId))
                        return true;

            return false;
        }
    }
}

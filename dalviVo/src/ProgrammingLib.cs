/*
 * Defines mutable record classes with public fields that group numeric totals: a group descriptor
 * with first and last column references, a set of user-side requested totals, a set of fourteen
 * balance values, and several plain sets of doubles, masks and indices. Only TColSumBal has
 * arithmetic. It can be zeroed, copied, added to in place with Add, and scaled into a new instance
 * with the * operator, so callers build totals by starting from a zeroed or copied value and
 * adding others. TColSumUsr offers a partial copy. TColSumSwt and TColSumIso create their TId2
 * group fields on construction.
 */
using System;

namespace dalviVo
{
    public class TPowGrpInfo
    {
        public TPowGrp grp;
        public TDistrMode dm;
        public TColType type;
        public Int32 num;
        public Int32 max;
        public Int32 act;
        public TElColData frst;
        public TElColData last;
        public TColType swtType;

        /// <summary>
        /// Both arguments default to their None values. The constructor always sets type to cNon;
        /// frst, last, swtType and the three counters keep their default values (null or zero).
        /// </summary>
        public TPowGrpInfo(TPowGrp _grp = TPowGrp.powGrpNone, TDistrMode _dm = TDistrMode.dmNone)
        {
            grp = _grp;
            dm = _dm;
            type = TColType.cNon;
        }
    }

    public class TColSumUsr
    {
        public Double reqP;
        public Double reqPmotors;
        public Double reqQ;
        public Double reqQmotors;
        public Double reqIb;
        public Double reqIbR;
        public Double reqIbS;
        public Double reqIbT;
        public Double cosPhi;
        public Double cosPhiNoPha;
        public Double reqQNoPha;
        public Double maxDv;
        public Int32 tens;
        public Double appliedKc;
        public Int32 numMotors;
        public Boolean isProduction;

        /// <summary>
        /// Copies only the power, current, motor count and cosPhi values. cosPhiNoPha, reqQNoPha,
        /// maxDv, tens, appliedKc and isProduction on this instance stay as they were, so a caller
        /// that needs a full copy must set those separately.
        /// </summary>
        public void CopyPowAndCurrentFrom(TColSumUsr sum)
        {
            this.reqP = sum.reqP;
            this.reqQ = sum.reqQ;
            this.reqPmotors = sum.reqPmotors;
            this.reqQmotors = sum.reqQmotors;
            this.numMotors = sum.numMotors;
            this.cosPhi = sum.cosPhi;
            this.reqIb = sum.reqIb;
            this.reqIbR = sum.reqIbR;
            this.reqIbS = sum.reqIbS;
            this.reqIbT = sum.reqIbT;
        }
    }

    public class TColSumBal
    {
        public Double prst;
        public Double qrst;
        public Double pr;
        public Double qr;
        public Double ps;
        public Double qs;
        public Double pt;
        public Double qt;
        public Double prs;
        public Double qrs;
        public Double prt;
        public Double qrt;
        public Double pst;
        public Double qst;
        public void Zero()
        {
            // The chained assignment sets all fourteen fields to 0.0, which matches the state of a
            // freshly constructed instance.
            prst = qrst = pr = qr = ps = qs = pt = qt = prs = qrs = prt = qrt = pst = qst = 0.0;
        }
        /// <summary>
        /// Every field starts at 0.0, which is the starting point for adding values with Add.
        /// </summary>
        public TColSumBal()
        {
        }

        /// <summary>
        /// Copies each of the fourteen values, so later Add calls on the copy leave c1 unchanged.
        /// </summary>
        public TColSumBal(TColSumBal c1)
        {
            prst = c1.prst;
            qrst = c1.qrst;
            pr = c1.pr;
            qr = c1.qr;
            ps = c1.ps;
            qs = c1.qs;
            pt = c1.pt;
            qt = c1.qt;
            prs = c1.prs;
            qrs = c1.qrs;
            prt = c1.prt;
            qrt = c1.qrt;
            pst = c1.pst;
            qst = c1.qst;
        }
        /// <summary>
        /// Adds c2 into this instance field by field and does not change c2. For example, pr 2.0
        /// plus c2.pr 3.5 leaves pr at 5.5.
        /// </summary>
        public void Add(TColSumBal c2)
        {
            prst += c2.prst;
            qrst += c2.qrst;
            pr += c2.pr;
            qr += c2.qr;
            ps += c2.ps;
            qs += c2.qs;
            pt += c2.pt;
            qt += c2.qt;
            prs += c2.prs;
            qrs += c2.qrs;
            prt += c2.prt;
            qrt += c2.qrt;
            pst += c2.pst;
            qst += c2.qst;
        }

        /// <summary>
        /// Returns a new instance with every field multiplied by kc and leaves c1 untouched. With
        /// kc 0.5, a prst of 10.0 becomes 5.0. Combine it with Add to sum scaled parts, as in
        /// total.Add(part * kc).
        /// </summary>
        public static TColSumBal operator *(TColSumBal c1, Double kc)
        {
            return new TColSumBal() { prst = c1.prst * kc, qrst = c1.qrst * kc, pr = c1.pr * kc, qr = c1.qr * kc, ps = c1.ps * kc, qs = c1.qs * kc, pt = c1.pt * kc, qt = c1.qt * kc, prs = c1.prs * kc, qrs = c1.qrs * kc, prt = c1.prt * kc, qrt = c1.qrt * kc, pst = c1.pst * kc, qst = c1.qst * kc };
        }
    }

    public class TColSumPow
    {
        public Double dV;
        public Double iccMaxF;
        public Double iccMaxN;
        public Double rUp;
        public Double xUp;
        public Boolean validRX;
        public Double r;
        public Double rCEI021;
        public Double x;
        public Double xCEI021;
        public Double kt;
    }

    public class TColSumSwt
    {
        public Double IcuMax;
        public Double Imax;
        public Double IsizPreIo;
        public Double Isiz;
        public Double Ireg;
        public Double Isd;
        public Double Idn;
        public DifCat difCatMsk;
        public Int32 ioRef;
        public Int32 irRef;
        public Int32 iiRef;
        public Double fuseIn;
        public Double fuseIcu;
        /// <summary>
        /// Both TId2 fields are created with a new instance, so they are not null on a fresh
        /// object, unlike the Double fields, which start at 0.0.
        /// </summary>
        public TId2 difModGrp = new TId2();
        public TId2 difClsGrp = new TId2();
    }

    public class TColSumIso
    {
        public TElColData swtCoo;
        public Int32 polMsk;
        public Double Isiz;
        public Double Icc;
        public Double Idn;
        public DifCat difCatMsk;
        /// <summary>
        /// Created with the object, as in TColSumSwt, so difClsGrp is usable right after
        /// construction.
        /// </summary>
        public TId2 difClsGrp = new TId2();
    }

    public class TColSumCbl
    {
        public Double kTot;
        public Double Iz;
        public Double R20F;
        public Double R20N;
        public Double R20P;
        public Double XF;
        public Double XN;
        public Double XP;
        public Double dV;
    }
}

/*
 * Concrete holder of I/O counts. Each abstract count from HVACIOBase is backed by a private int
 * with a plain getter and setter. There is no range check, so negative values are stored as given.
 * UIOtot is computed on every read as the sum of the five UIO counts, so it has no setter and
 * cannot drift from them.
 */
namespace dalviVo
{
    public class HVACIO : HVACIOBase
    {

        #region attributes
        /// <summary>
        /// All fields start at zero, so a new instance reports IsEmpty as true.
        /// </summary>
        int numDI;
        int numDO;
        int numAIaA;
        int numAIaB;
        int numAIp;
        int numAO;
        int numPL;
        /// <summary>
        /// These five UIO fields feed UIOtot; the other counts do not.
        /// </summary>
        int numUIOasp;
        int numUIOa;
        int numUIOb;
        int numUIOmpc;
        int numUIOip;
        #endregion

        #region properties
        /// <summary>
        /// The getter and setter pass straight through to the field, and every count below follows
        /// the same pattern.
        /// </summary>
        public override int DI
        {
            get
            {
                return numDI;
            }
            set
            {
                numDI = value;
            }
        }
        public override int DO
        {
            get
            {
                return numDO;
            }
            set
            {
                numDO = value;
            }
        }
        public override int AIaA
        {
            get
            {
                return numAIaA;
            }
            set
            {
                numAIaA = value;
            }
        }
        public override int AIaB
        {
            get
            {
                return numAIaB;
            }
            set
            {
                numAIaB = value;
            }
        }
        public override int AIp
        {
            get
            {
                return numAIp;
            }
            set
            {
                numAIp = value;
            }
        }
        public override int AO
        {
            get
            {
                return numAO;
            }
            set
            {
                numAO = value;
            }
        }
        public override int PL
        {
            get
            {
                return numPL;
            }
            set
            {
                numPL = value;
            }
        }
        public override int UIOasp
        {
            get
            {
                return numUIOasp;
            }
            set
            {
                numUIOasp = value;
            }
        }
        public override int UIOa
        {
            get
            {
                return numUIOa;
            }
            set
            {
                numUIOa = value;
            }
        }
        public override int UIOb
        {
            get
            {
                return numUIOb;
            }
            set
            {
                numUIOb = value;
            }
        }
        public override int UIOmpc
        {
            get
            {
                return numUIOmpc;
            }
            set
            {
                numUIOmpc = value;
            }
        }
        public override int UIOip
        {
            get
            {
                return numUIOip;
            }
            set
            {
                numUIOip = value;
            }
        }
        /// <summary>
        /// Example: UIOasp 2, UIOa 1, UIOb 0, UIOmpc 3 and UIOip 4 give 10. The sum is plain int
        /// arithmetic, so it wraps on overflow in the default unchecked context.
        /// </summary>
        public override int UIOtot
        {
            get
            {
                return numUIOasp + numUIOa + numUIOb + numUIOmpc + numUIOip;
            }
        }
        #endregion
    }
}

/*
 * Abstract contract for a set of I/O counts, with a shared emptiness test built on the abstract
 * getters.
 */
namespace dalviVo
{
    //classe a base dell'HVACIO
    public abstract class HVACIOBase
    {
        public abstract int DI { get; set; }
        public abstract int DO { get; set; }
        public abstract int AIaA { get; set; }
        public abstract int AIaB { get; set; }
        public abstract int AIp { get; set; }
        public abstract int AO { get; set; }
        public abstract int PL { get; set; }
        public abstract int UIOasp { get; set; }
        public abstract int UIOa { get; set; }
        public abstract int UIOb { get; set; }
        public abstract int UIOmpc { get; set; }
        public abstract int UIOip { get; set; }
        public abstract int UIOtot { get; }
        /// <summary>
        /// Only DI, DO, AIaA, AIaB, AIp and AO are checked, so counts only in PL or UIO still read
        /// as empty. A zero or negative count counts as none.
        /// </summary>
        public bool IsEmpty()
        {
            return AIaA <= 0 && AIaB <= 0 && AIp <= 0 && DI <= 0 && AO <= 0 && DO <= 0;
        }
    }
}

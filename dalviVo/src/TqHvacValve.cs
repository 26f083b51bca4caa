/*
 * Keeps valve entries as an ordered list of id and valve pairs, so order is kept and repeated ids
 * are allowed. It also defines the calculation modes and the pressure-drop bounds.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TqHvacValve : List<KeyValuePair<int, TeHvacValve>>
    {
        public enum CalcType
        {
            DeltaP = 0, 
            MaxFlow = 1,
            DN = 2,
        }
        
        // calculation range
        public const double MIN_DELTA_P = 1.0;  // m.c.a.
        public const double MAX_DELTA_P = 2.0;  // m.c.a.

        // extended calculation range
        public const double SUB_OPTIMAL_MIN_DELTA_P = 0.6;  // [m.c.a.]
        public const double SUB_OPTIMAL_MAX_DELTA_P = 2.4;  // [m.c.a.]

        public const double RHO = 1000.0;
    }
}

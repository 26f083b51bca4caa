/*
 * Defines device-count limits: a per-bus maximum map, and a list of per-controller records that
 * each hold an overall maximum and their own per-bus maxima.
 */
using System.Collections.Generic;

namespace dalviVo
{
    // bus -> max total devices
    public class TtHvacBusLimits : Dictionary<HvacBus, int>
    {
        public TtHvacBusLimits()
            : base()
        { }
    }

    // controller -> (tot | bus) max
    public class TeHvacCtrlLimits
    {
        public int ctrlId;
        public int maxTotDevices;
        /// <summary>
        /// Not initialized here, so it stays null until a caller assigns it.
        /// </summary>
        public Dictionary<HvacBus, int> busLimits;
    }

    public class TtHvacCtrlLimits : List<TeHvacCtrlLimits>
    {
        public TtHvacCtrlLimits() : base()
        { }
    }
}

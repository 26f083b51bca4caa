/*
 * Declares an immutable measure-device record whose IO property bundles its I/O counts and code
 * into an HVACDeviceDbIO, and a dictionary of these records keyed by integer id.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public record TeHvacMeasure(string desc, string descLong, string cadcode, string code, string energyOrFlowRate,
        string fluid, string flow, string dimensions, string bus, int AIaA, int AIaB, int AIp, int DI, int AO, int DO,
        int PL, int busNodes, HvacBus busType, HvacUsage usage, int watt, string xaml, List<(int, string)> pelnoviaExportPNs,
        bool obsolete) : IHVACDeviceDbIO, IHVACPelnoviaExportPartNumber
    {
        /// <summary>
        /// Built once from the positional parameters at construction; a with-expression that
        /// changes a count copies IO unchanged.
        /// </summary>
        public HVACDeviceDbIO IO { get; init; } = new HVACDeviceDbIO(AIaA, AIaB, AIp, DI, AO, DO, PL, busNodes, code);
    }

    public class TtHvacMeasure : Dictionary<int, TeHvacMeasure>
    {
        public TtHvacMeasure() : base()
        { }
    }
}

/*
 * Describes HVAC signal types as immutable records carrying I/O point counts, a bus mask, a node
 * count and drawing references, stored in an int-keyed table.
 */
namespace dalviVo;

public record TeHvacSignal(string type,
                            string desc,
                            string descLong,
                            int AIaA,
                            int AIaB,
                            int AIp,
                            int DI,
                            int AO,
                            int DO,
                            int PL,
                            HvacBus busMask,
                            int nodes,
                            string xaml,
                            string dwg_sysambient,
                            HvacUsage usage) : IHVACDeviceDbIO
{
    /// <summary>
    /// Unlike actuators, this passes nodes and desc as the last arguments. It is computed at
    /// construction and is not recomputed by with-copies.
    /// </summary>
    public HVACDeviceDbIO IO { get; init; } = new HVACDeviceDbIO(AIaA, AIaB, AIp, DI, AO, DO, PL,
                                                                 nodes,
                                                                 desc);
}

public class TtHvacSignal : System.Collections.Generic.Dictionary<int, TeHvacSignal>;

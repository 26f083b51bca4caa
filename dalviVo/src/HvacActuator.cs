/*
 * Holds actuator designs as immutable records with their I/O point counts, power draw, drawing
 * references and part-number mapping, kept in an int-keyed table, plus a list linking valve ids to
 * actuator ids.
 */
using System.Collections.Generic;

namespace dalviVo;

public record TeHvacActuator(string model,
                    string desc,
                    string descLong,
                    string cadcode,
                    bool isForValves,
                    int voltage,
                    ActuatorType type,
                    HvacUsage usage,
                    int AIaA, int AIaB, int AIp, int DI, int AO, int DO, int PL,
                    int watt,   // Electrical power consumption
                    string xaml,
                    string dwg_sysambient,
                    List<(int userVal, string partNumber)> pelnoviaExportPNs,  // mapping PELNOVIA Slot number vs Export PN for PELNOVIA
                    bool obsolete) : IHVACDeviceDbIO, IHVACPelnoviaExportPartNumber
{
    /// <summary>
    /// Built once from the primary-constructor counts, with 0 and model as the last arguments.
    /// Because it is init, an object initializer can replace it, and a with-copy keeps the old
    /// value even when the counts change.
    /// </summary>
    public HVACDeviceDbIO IO { get; init; } = new HVACDeviceDbIO(AIaA, AIaB, AIp, DI, AO, DO, PL,
                                                                 0,
                                                                 model);
}


public class TtHvacActuator : Dictionary<int, TeHvacActuator>; // Actuator designs

//****************************************
// Valve - Actuator relations

public class TexValveActuator(int _valveId, int _actuatorId, bool _preferred)
{
    /// <summary>
    /// Each entry pairs one valve id with one actuator id; the list allows several actuators per
    /// valve.
    /// </summary>
    public int valveId = _valveId;
    public int actuatorId = _actuatorId;
    public bool preferred = _preferred;
}

public class TtxValveActuator : List<TexValveActuator>;

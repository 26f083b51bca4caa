/*
 * Describes one HVAC sensor catalog entry as an immutable record. When the record is built, up to
 * four type strings become a set of measured quantities, and the channel counts become an IO
 * object. The Is* flags read that set. TtHvacSensor collects the entries under an int key.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace dalviVo {
    /// <summary>
    /// Record T per i sensors
    /// </summary>
    /// <param name="pri">Priorita' di accesso dal quale dedurre l'indirizzo assoluto</param>
    /// <param name="type1">Tipo di sensor (e.g. Temperatura)</param>
    /// <param name="type2">Tipo di sensor (e.g. Umidita')</param>
    public record TeHvacSensor(
        int pri, string desc, string descLong, string cadcode, string code, string install, 
        string type1, string type2, string type3, string type4,
        int AIaA, int AIaB, int AIp, int DI, int AO, int DO, int PL, int busNodes,
        HvacBus busType, HvacUsage usage, string xaml, string dwg_sysambient, 
        List<(int userVal, string partNumber)> pelnoviaExportPNs, bool obsolete
    ) : IHVACDeviceDbIO, IHVACPelnoviaExportPartNumber {

        /// <summary>
        /// These labels must match the type strings exactly, using ordinal, case-sensitive
        /// comparison. Any other string maps to Other.
        /// </summary>
        public const string TEMPERATURE_LABEL = "Temperatura";
        public const string HUMIDITY_LABEL = "Umidita'";
        public const string CO2_LABEL = "CO2";
        public const string VOC_LABEL = "VOC";
        public const string FLOW_LABEL = "Flusso";

        /// <summary>
        /// Insieme di tipi a partire dalla stringa(e)
        /// </summary>
        public HashSet<HvacSensorType> Measures { get; init; } = new List<string> { type1, type2, type3, type4 }
            .TakeWhile(x => !string.IsNullOrEmpty(x))
            .Select(x => string.Equals(x, TEMPERATURE_LABEL) ? HvacSensorType.Temperature :
                                    string.Equals(x, HUMIDITY_LABEL) ? HvacSensorType.Humidity :
                                    string.Equals(x, CO2_LABEL) ? HvacSensorType.CO2 :
                                    string.Equals(x, VOC_LABEL) ? HvacSensorType.VOC :
                                    string.Equals(x, FLOW_LABEL) ? HvacSensorType.Flow :
                                    HvacSensorType.Other)
            .Where(x => x != HvacSensorType.None)
            .ToHashSet();

        /// <summary>
        /// Reads Measures, so an init that replaces Measures changes every flag.
        /// </summary>
        public bool IsTemperature => Measures.Contains(HvacSensorType.Temperature);

        public bool IsHumidity => Measures.Contains(HvacSensorType.Humidity);

        public bool IsCO2 => Measures.Contains(HvacSensorType.CO2);

        public bool IsVOC => Measures.Contains(HvacSensorType.VOC);

        public bool IsFlow => Measures.Contains(HvacSensorType.Flow);

        /// <summary>
        /// Built once from the constructor values. A with-expression copies it as it is, so changed
        /// channel counts there do not rebuild it.
        /// </summary>
        public HVACDeviceDbIO IO { get; init; } = new HVACDeviceDbIO(AIaA, AIaB, AIp, DI, AO, DO, PL, busNodes, code);
    }

    /// <summary>
    /// A plain dictionary of entries keyed by an int.
    /// </summary>
    public class TtHvacSensor : Dictionary<int, TeHvacSensor> {
    }
}

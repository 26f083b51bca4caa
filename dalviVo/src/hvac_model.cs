/*
 * Holds in-memory catalog entries for building-automation and electrical products, such as HVAC
 * objects, lamps, self-powered lamps, cable marks, typicals, fittings, coils, KNX parts and
 * valves. Each "Te" type is a single entry made of public fields, and each matching "Tt" type
 * derives from an int-keyed Dictionary or a List of those entries without adding members. The
 * types share no state, and their constructors only copy arguments into fields. Two static
 * extension classes turn HvacBus and HvacUsage values into display text, and BusPriority ranks a
 * set of bus flags.
 */
using System.Collections.Generic;
using dalviVo;

namespace dalviVo
{
    /// <summary>
    /// One HVAC catalog object, with the counts of each I/O point kind it uses and the tags that
    /// link it to typicals and technical specifications.
    /// </summary>
    public class TeSpcObj
    {
        public int obj;               // object priority (THERMALPLANT, DEVICE, COL/VALVE, MASTER, SENSOR, ACTUATOR, SUPPLY, METER, GENERIC, PERIPHERAL, BMS, SOFTWARE, ...)
        public int priority;          // number priority for pelnovia export
        public int idForIQ;           // id used for iQ part number
        public int DI;                // Digital Input
        public int DO;                // Digital Output
        public int AI;                // Analog Input
        public int AO;                // Analog Output
        public string type;           // "DDC Controllers", "Field Device", "Generic Devices", "HVAC Peripherals", "Meter", "Software", "Supply"
        public string model;          // canonic part search name/model (end-user code)
        public string code;           // cad code: {model}.{ide|eng|gen|opt}#.{count}
        public string udilVal;
        public string opc;            // esempio: AAC//££AAA?MCM/H0/A.1.1//////BA4P/D/P1//RT/RT/1/1/1
        public string famCode;
        public string dwg;
        public string emf;
        public string cadDesc;
        public string typicalTag;
        public string techSpecTag;
    }

    /// <summary>
    /// Keyed by an int id and adds nothing to Dictionary, so the indexer throws
    /// KeyNotFoundException for an unknown id and Add throws on a duplicate id.
    /// </summary>
    public class TtSpcObj : Dictionary<int, TeSpcObj> { }

    /// <summary>
    /// A lamp category that holds only its text.
    /// </summary>
    public class TeLampCat
    {
        public string cat;

        public TeLampCat(string c)
        {
            cat = c;
        }

        /// <summary>
        /// Returns the category text unchanged, so a list or combo box bound to these entries shows
        /// that text.
        /// </summary>
        public override string ToString()
        {
            return cat;
        }
    }

    public class TtLampCat : List<TeLampCat> { }

    /// <summary>
    /// Stores two ints exactly as given, and the constructor does not check that begin is not
    /// greater than end.
    /// </summary>
    public class TeLampIdx
    {
        public int begin;
        public int end;
        public TeLampIdx(int b, int e)
        {
            begin = b;
            end = e;
        }
    }

    public class TtLampIdx : Dictionary<int, TeLampIdx> { }

    /// <summary>
    /// One lamp entry with its electrical values, a LampCalc in linear and flags for the supply
    /// kind; fields left unset keep their defaults (0, false, null).
    /// </summary>
    public class TeLamp
    {
        public string desc;
        public string code;
        public string descCad;
        public int catId;
        public double pn;
        public double preal;
        public double cosphi;
        public double mld_ac;
        public double mld_dc;
        public double mld_i2t;
        public LampCalc linear;
        public int priority;
        public bool system;
        public bool warn;
        public bool ac;
        public bool dc;
        public bool control;
        public double In;
    }

    public class TtLamp : Dictionary<int, TeLamp> { }

    /// <summary>
    /// A self-powered lamp entry; every distance and autonomy value is kept as text, not as a
    /// number.
    /// </summary>
    public class TeSelfLamp
    {
        public bool emergency;
        public bool obsolete;
        public bool smart;
        public string version;
        public string type;
        public string autonomy;
        public string distance;
        public string distanceSE;
        public string distanceSA;
        public string desc;
        public string code;
        public string code2;
        public string code3;
        public string emf;
        public string dwg;
        public string descCad;
        public string techSpecTag;
        public double watt;
        public double cosPhi;
        public int priority;
    }

    public class TtSelfLamps : Dictionary<int, TeSelfLamp> { }

    public class TeAcl
    {
        public string desc;
        public string udilVal;
        public double reg1;
        public double reg2;
        public double reg3;
        public double sens;
    }

    public class TtAcl : Dictionary<int, TeAcl> { }

    /// <summary>
    /// Pairs two ints with an i2t value and a description; TeLamp holds mld_ac, mld_dc and mld_i2t
    /// as doubles.
    /// </summary>
    public class TeMld
    {
        public int ac;
        public int dc;
        public double i2t;
        public string desc;
    }

    public class TtMld : Dictionary<int, TeMld> { }

    /// <summary>
    /// One roombox entry; the four zone fields are separate strings, not a collection.
    /// </summary>
    public class TeRoombox
    {
        public int bus;
        public int net;
        public string code;
        public string desc;
        public string dwg;
        public string swt;
        public string zonea;
        public string zoneb;
        public string zonec;
        public string zoned;
    }

    public class TtRoombox : Dictionary<int, TeRoombox> { }

    /// <summary>
    /// The cblMetalId field has the type CblMetal, not int.
    /// </summary>
    public class TeCblMark
    {
        public int typ;
        public int coa;
        public int priority;
        public string mark;
        public string dwg1;
        public string dwg2;
        public CblMetal cblMetalId;
        public bool isCpr;
    }

    public class TtCblMark : Dictionary<int, TeCblMark> { }

    public class TeTecSpec
    {
        public string tag;
        public string name;
        public string wordDocName;
        public int priority;
    }

    public class TtTecSpec : List<TeTecSpec> { }

    /// <summary>
    /// A typical drawing entry, created only through its constructor because it has no
    /// parameterless one.
    /// </summary>
    public class TeTypical
    {
        public string name;
        public string dwg;
        public string tag;
        public int siz;
        public int row;

        /// <summary>
        /// Parameter order (n, d, s, r, t) differs from field order, with the tag passed last, so a
        /// swapped string argument would not be caught by the compiler.
        /// </summary>
        public TeTypical(string n, string d, int s, int r, string t)
        {
            name = n;
            dwg = d;
            siz = s;
            row = r;
            tag = t;
        }
    }

    public class TtTypical : Dictionary<int, TeTypical> { }

    public class TeTypicalTag
    {
        public string tagTypical;
        public string tagProduct;
        public string rule;

        /// <summary>
        /// Maps a typical tag to a product tag under a rule string, taken in that order.
        /// </summary>
        public TeTypicalTag(string t, string p, string r)
        {
            tagTypical = t;
            tagProduct = p;
            rule = r;
        }
    }

    public class TtTypicalTag : List<TeTypicalTag> { }

    public class TeFitting
    {
        public int groupId;
        public int choice;
        public string desc;
        public string varEx;
        public string emf;
        public string dwg;

        /// <summary>
        /// Both description strings come before the emf and dwg strings, so two adjacent strings
        /// swapped at a call site would still compile.
        /// </summary>
        public TeFitting(int g, int c, string d, string v, string e, string _dwg)
        {
            groupId = g;
            choice = c;
            desc = d;
            varEx = v;
            emf = e;
            dwg = _dwg;
        }
    }

    public class TtFitting : Dictionary<int, TeFitting> { }

    public class TeCoil
    {
        public int groupId;
        public int pri;
        public int vMin;
        public int vMax;
        public string tens;
        public string tensDwg;  // tension dwg replacement for long-voltage coils

        /// <summary>
        /// The two voltage strings are passed before the int range, while the fields declare vMin
        /// and vMax first; nothing checks that v1 is not greater than v2.
        /// </summary>
        public TeCoil(int g, int p, string t, string t2, int v1, int v2)
        {
            groupId = g;
            pri = p;
            tens = t;
            tensDwg = t2;
            vMin = v1;
            vMax = v2;
        }
    }

    public class TtCoil : Dictionary<int, TeCoil> { }

    public class TeKnxCat
    {
        public string desc;
        public int priority;
        public bool isCoupler;    // is KNX coupler
        public bool isPsu;        // is KNX power supply
        public bool isSlave;      // slave module is present

        /// <summary>
        /// Only the category carries isSlave; TeKnxFam copies the coupler and power-supply flags
        /// but has no slave flag.
        /// </summary>
        public TeKnxCat(string _desc, int _pri, bool _isCoupler, bool _isPsu, bool _isSlave)
        {
            desc = _desc;
            priority = _pri;
            isCoupler = _isCoupler;
            isPsu = _isPsu;
            isSlave = _isSlave;
        }
    }

    public class TtKnxCat : Dictionary<int, TeKnxCat> { }

    public class TeKnxFam
    {
        public int catId;
        public int priority;
        public bool isCoupler;
        public bool isPsu;
        public string desc;

        /// <summary>
        /// The description comes second and the priority third, unlike the field order in
        /// TeKnxCat's constructor.
        /// </summary>
        public TeKnxFam(int _catId, string _desc, int _priority, bool _isCoupler, bool _isPsu)
        {
            catId = _catId;
            desc = _desc;
            priority = _priority;
            isCoupler = _isCoupler;
            isPsu = _isPsu;
        }
    }

    public class TtKnxFam : Dictionary<int, TeKnxFam> { }

    /// <summary>
    /// A KNX module entry; sensor has no initializer and stays null until assigned.
    /// </summary>
    public class TeKnxMod
    {
        public bool modular;          // modular or bus one
        public bool knxBus;           // bus KNX compatibility (or similar)
        public int famId;
        public int priority;
        public int contacts;
        public int maxDevicesPerPSU;
        public int xamlHeight;
        public double contactIb;
        public string desc;
        public string codeEx;
        public string famCode;
        public string xaml;
        public string dwg;
        public string techSpecTag;
        public string[] sensor;
        public bool obsolete;
    }

    public class TtKnxMod : Dictionary<int, TeKnxMod> { }

    /// <summary>
    /// A KNX contact entry with a description and a current value.
    /// </summary>
    public class TeKnxCnt { public string desc; public double In; public TeKnxCnt(string _desc, double _In) { desc = _desc; this.In = _In; } }

    public class TtKnxCnt : Dictionary<int, TeKnxCnt> { }

    /// <summary>
    /// Links a master id to two slave ids; with no constructor, any id not set stays 0.
    /// </summary>
    public class TeKnxSlave { public int masterId; public int slave1Id; public int slave2Id; }

    public class TtKnxSlave : List<TeKnxSlave> { }

    public static class HvacBusExtensions {
        /// <summary>
        /// Matches the exact enum value, so any value that fits none of the listed arms returns an
        /// empty string instead of a name.
        /// </summary>
        public static string Name(this HvacBus bus) => bus switch {
            HvacBus.None => "No Bus",
            HvacBus.BacNet485 => "BACnet RS485",
            HvacBus.BacNetIP => "BACnet IP",
            HvacBus.Enocean => "EnOcean",
            HvacBus.Lon => "Lonworks",
            HvacBus.MBus => "M-Bus",
            HvacBus.ModBus485 => "Modbus RS485",
            HvacBus.ModBusIP => "Modbus IP",
            HvacBus.Zigbee => "ZigBee",
            HvacBus.RoomBus => "RoomBus",
            HvacBus.SensorBus => "SensorBus",
            _ => ""
        };

        // Bus priority for attached component matches
        public static int BusPriority(HvacBus bus) {
            // The checks run in a fixed order and the first flag found decides the result. For
            // example, a value holding both ModBus485 and BacNetIP returns 1, not 4. RoomBus and
            // SensorBus have no check of their own.
            if (bus.HasFlag(HvacBus.BacNetIP)) return 1;
            if (bus.HasFlag(HvacBus.ModBusIP)) return 2;
            if (bus.HasFlag(HvacBus.BacNet485)) return 3;
            if (bus.HasFlag(HvacBus.ModBus485)) return 4;
            if (bus.HasFlag(HvacBus.Zigbee)) return 5;
            if (bus.HasFlag(HvacBus.Lon)) return 6;
            if (bus.HasFlag(HvacBus.Enocean)) return 7;
            if (bus.HasFlag(HvacBus.MBus)) return 8;
            if (bus.HasFlag(HvacBus.None)) return 9;
            return 0;
        }
    }

    public static class HvacUsageExtensions {
        /// <summary>
        /// Returns the Italian label unless eng is true; UTA is the same in both languages, and any
        /// usage not listed gives an empty string.
        /// </summary>
        public static string Name(this HvacUsage usage, bool eng = false) => usage switch {
            HvacUsage.Ambient => (!eng ? "Ambiente" : "Ambient"),
            HvacUsage.ThermalPlant => (!eng ? "CT" : "TP"),
            HvacUsage.UTA => "UTA",
            HvacUsage.SysAmbient => (!eng ? "Sistema ambiente" : "Ambient system"),
            _ => ""
        };
    }

    /// <summary>
    /// Positional record, so two instances with the same counts and description compare equal.
    /// </summary>
    public record HVACDeviceDbIO(int AIaA, int AIaB, int AIp, int DI, int AO, int DO, int PL, int BusNodes, string IODescription) {
    };

    /// <summary>
    /// Value equality covers the pelnoviaExportPNs list by reference only. Two valves built from
    /// separate lists with the same part numbers are therefore unequal.
    /// </summary>
    public record TeHvacValve(
        string model, string desc, string descLong, string cadcode, string type, int ways, double Kv, double flowRateMin, double flowRateMax,
        double dn, ValveConnection connection, HvacUsage usage, string xaml, string dwg_sysambient, List<(int userVal, string partNumber)> pelnoviaExportPNs, bool obsolete
        ) : IHVACPelnoviaExportPartNumber;

    /// <summary>
    /// Valves keyed by an int id; because TeHvacValve is a record, comparing two entries compares
    /// their members, not their references.
    /// </summary>
    public class TtHvacValve : Dictionary<int, TeHvacValve> { }

}

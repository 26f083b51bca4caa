/*
 * Defines the enumerations that describe switchgear and other plant items: poles, trip unit codes,
 * fuses and their auxiliaries, commands, HVAC buses and usages, cable options, KNX topology and
 * board kinds. Enums marked [Flags] give each member its own bit, so several options combine in
 * one value with bitwise OR and are tested with a mask or HasFlag. The other enums hold a single
 * choice. Several of them still use bit values, so their members never overlap even without
 * [Flags].
 */
using System;
using selriLia;
using VelbeTro;

namespace dalviVo
{
    /// <summary>
    /// Poles of a switch, one bit each; bit 5 belongs to no swtPol member.
    /// </summary>
    [Flags]
    public enum SwtPoles
    {
        swtPol1P = 1 << 0,
        swtPol1PN = 1 << 1,
        swtPol2P = 1 << 2,
        swtPol3P = 1 << 3,

        swtPol3PN = 1 << 4,
        swtPol4P = 1 << 6,

        // NOTE.: same values as above //
        cutRel3N = 1 << 4,
        /// <summary>
        /// cutRel3N2 is 32, the one bit no swtPol member uses. cutRel3N equals swtPol3PN (16) and
        /// cutRel4 equals swtPol4P (64), so a mask test for one name also matches its twin, and
        /// ToString may print either name.
        /// </summary>
        cutRel3N2 = 1 << 5,
        cutRel4 = 1 << 6
    };

    public enum CutType
    {
        cutTypMagTer = 0,
        cutTypMag = 1
    }

    /// <summary>
    /// One bit per trip unit code, with 14 codes in bits 0 to 13, so a set of codes fits in one
    /// int: M1 | D1 is 3, and D5 alone is 8192.
    /// </summary>
    [Flags]
    public enum CutDigMod
    {
        M1 = 1 << 0,  // M1 = Thermal + Magnetic
        D1 = 1 << 1,  // D1 = Thermal + Electronic RMS
        D2 = 1 << 2,  // D2 = Thermal + Electronic RMS + LOAD/NEUTRAL
        D3 = 1 << 3,  // D3 = Thermal + Electronic RMS + G
        M2 = 1 << 4,  // M2 = Thermal + Magnetic Adjustable
        P1 = 1 << 5,  // P1 = Thermal + Electronic RMS + LSI (Long-time, Short time, Instantaneous) 
        P2 = 1 << 6,  // P2 = Thermal + Electronic RMS + LSI + LOAD/NEUTRAL
        P3 = 1 << 7,  // P3 = Thermal + Electronic RMS + LSI + G
        P4 = 1 << 8,  // P4 = Thermal + Electronic RMS + LSIG
        D4 = 1 << 9,  // D4 = Thermal + Electronic RMS + LOAD/NEUTRAL + SOURCE GROUND ON LOAD SIDE
        P5 = 1 << 10, // P5 = Thermal + Electronic RMS + LSI + ENERGY MEASURER
        P6 = 1 << 11, // P6 = Thermal + Electronic RMS + LSI + LOAD/NEUTRAL + ENERGY MEASURER
        P7 = 1 << 12, // P7 = Thermal + Electronic RMS + LSI + AMPEROMETRIC PROTECTION
        D5 = 1 << 13, // D5 = Thermal + Electronic RMS + LOAD/NEUTRAL + ENERGY MEASURER
    }

    public enum CntType
    {
        cntTypNor = 0,
        cntTypTer = 1
    }

    public enum CtrCat
    {
        ctrCatAC1 = 0,
        ctrCatAC3 = 1,
        ctrCatAC7a = 2,
        ctrCatAC7b = 3,
        ctrCatAC21 = 4,
        ctrCatAC22 = 5
    }

    public enum SwtFuseType
    {
        fuseBase = 0,
        fuseDisconnector = 1
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1712:DoNotPrefixEnumValuesWithTypeName", Justification = "<Pending>")]
    [Flags]
    public enum FuseBaseAux
    {
        earlyBreakBlownFuseNC = 1,
        earlyBreakNO = 1 << 1,
        earlyBreakNO_NO = 1 << 2,
        earlyBreakNO_NC = 1 << 3,
        blownFuseCO = 1 << 4
    }

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1712:DoNotPrefixEnumValuesWithTypeName", Justification = "<Pending>")]
    [Flags]
    public enum FuseDisconnectorAux
    {
        OF = 1,
        OFTest = 1 << 1,
        test = 1 << 2,
        blown = 1 << 3,
        monitor = 1 << 4,
        OFTestEarly = 1 << 5,
        CAM = 1 << 6,
        CAO = 1 << 7,
        CAF = 1 << 8
    }

    /// <summary>
    /// Thirteen auxiliary bits, from 1 through 4096, that combine in one value.
    /// </summary>
    [Flags]
    public enum SwtAux
    {
        swtAuxMX = 1 << 0,
        swtAuxMN = 1 << 1,
        swtAuxMX1 = 1 << 2,
        swtAuxMX2 = 1 << 3,
        swtAuxXF = 1 << 4,
        swtAuxPF = 1 << 5,
        swtAuxSDE = 1 << 6,
        swtAuxSD = 1 << 7,
        swtAuxOF = 1 << 8,
        swtAuxMNRIT = 1 << 9,
        swtAuxMNREG = 1 << 10,
        swtAuxMXOF = 1 << 11,
        swtAuxMNX = 1 << 12
    };

    /// <summary>
    /// Bit values without [Flags]. A combined value still works in masks, but ToString shows a
    /// number, so auxComOFSD24 | auxComIATL24 prints 3.
    /// </summary>
    public enum AuxCom
    {
        auxComOFSD24 = 1,
        auxComIATL24 = 1 << 1,
        auxComIACT24 = 1 << 2
    }

    public enum SwtCoord
    {
        swtCooNon = 0,
        swtCooSelTot = 1,
        swtCooSelPar = 2,
        swtCooFil = 3,
        swtCooSelLog = 4
    }

    public enum SwtRule
    {
        swtRulDom = 0,
        swtRulInd = 1
    }

    /// <summary>
    /// No member is zero, so 0 means that no command option is set, and it has no name.
    /// </summary>
    [Flags]
    public enum SwtCommand
    {
        swtCmdStd = 1,
        swtCmdRem = 1 << 1,
        swtCmdRot = 1 << 2,
        swtCmdRca = 1 << 3,
        swtCmdRcaCom = 1 << 4
    };

    [Flags]
    public enum SwtExe
    {
        swtExeFAA = 1,
        swtExeFAP = 1 << 1,
        swtExeEST = 1 << 2,
        swtExeRIM = 1 << 3,
        swtExeFIX = 1 << 4
    };

    /// <summary>
    /// Twelve distinct bits without [Flags]; combined values follow the same ToString rule as
    /// AuxCom.
    /// </summary>
    public enum SwtCom
    {
        swtComIFM = 1,
        swtComFDM = 1 << 1,
        swtComBSCM = 1 << 2,
        swtComComStd = 1 << 3,
        swtComComOpt = 1 << 4,
        swtComIFE = 1 << 5,
        swtComIO = 1 << 6,
        swtComSDOF = 1 << 7,
        swtComEIFE = 1 << 8,
        swtComFDM128 = 1 << 9,
        swtComIFEGW = 1 << 10,
        swtComSDOFWireless = 1 << 11
    }

    /// <summary>
    /// All is 2047, which is 2^11 − 1, covering bits 0 to 10 and so every member from None through
    /// SensorBus. None is bit 0 rather than zero, so All includes it, and a value of 0 has no name.
    /// </summary>
    [Flags]
    public enum HvacBus
    {
        All = 2047,
        None = 1,
        Lon = 1 << 1,
        ModBus485 = 1 << 2,
        ModBusIP = 1 << 3,
        BacNetIP = 1 << 4,
        BacNet485 = 1 << 5,
        Enocean = 1 << 6,
        Zigbee = 1 << 7,
        MBus = 1 << 8,
        RoomBus = 1 << 9,
        SensorBus = 1 << 10
    }

    /// <summary>
    /// None is 0, so HasFlag(HvacUsage.None) is true for any value; to test for no usage, compare
    /// with == None.
    /// </summary>
    [Flags]
    public enum HvacUsage
    {
        None = 0,
        Ambient = 1,
        ThermalPlant = 1 << 1,
        UTA = 1 << 2,
        SysAmbient = 1 << 3,
        SysAmbInlet = 1 << 4,
        SysAmbOutlet = 1 << 5,
        SysAmbZoneAmbient = 1 << 6,
        SysAmbBattery = 1 << 7,
        SysAmbFanCoil = 1 << 8,
        SysAmbRadiantFloor = 1 << 9
    }

    [Flags]
    public enum SwtPriorities
    {
        OldPriorities = 1,
        NSXmFirst = 1 << 1,
        NWLast = 1 << 2
    }

    [System.Reflection.Obfuscation(Exclude = true)]
    public enum EvCEBalanceMode
    {
        Static = 0,
        Dynamic = 1
    }

    public enum LampCalc
    {
        lampCalcLinear = 0,
        lampCalc8W = 1,
        lampCalcSlim = 2
    }

    public enum SpdType
    {
        spdLimTyp1 = 1,
        spdLimTyp12 = 1 << 1,
        spdLimTyp2 = 1 << 2
    }
    public enum SpdRisk
    {
        spdRiskLow = 1,
        spdRiskMed = 1 << 1,
        spdRiskHi = 1 << 2,
        spdRiskAdd = 1 << 3
    }

    #region Diif
    public enum DifType
    {
        difTypNon = 0,
        difTypInt = 1,
        difTypExt = 2,
        difTypIso = 3,
        difTypIntML = 4
    }

    [Flags]
    public enum DifCat
    {
        difCatIst = 1,
        difCatSel = 1 << 1,
        difCatReg = 1 << 2
    }

    public enum SelDifUw
    {
        selDifUwVigirex = 1,
        selDifUwAny = 1 << 1
    }
    #endregion

    #region Cblcules
    public enum CppType
    {
        cppTypIll = 1 << 0,
        cppTypCpp = 1 << 1
    }

    public enum CppLoad
    {
        cppLoaBal = 0,
        cppLoaEnd = 1
    }

    public enum IsoType
    {
        isoTypCoo = 0,
        isoTypUnc = 1
    }

    /// <summary>
    /// Declared with no access modifier, so it is internal, unlike the public enums around it.
    /// </summary>
    enum IsoRule
    {
        isoRulDom = 1,
        isoRulInd = 1 << 1
    }

    //--------------------------
    public enum CblLay
    {
        cblLayNea = 0,
        cblLayFar = 1
    }

    public enum CblMetal
    {
        cblMetalCu = 0,
        cblMetalAl = 1
    }

    public enum CblCoat
    {
        cblCoaPVC = 0,
        cblCoaEPR = 1
    }

    public enum CblType
    {
        cblTypUwo = 0,
        cblTypUwi = 1,
        cblTypMul = 2
    }
    #endregion

    public enum EngType
    {
        engTypeSimple = 0,
        engTypePump = 1,
        engTypeComplex = 2,
        engTypePumpProcess = 3,
        engTypeMove = 4,
        engTypePumpProcessHD = 5,
        engTypeMoveHD = 6
    }

    public enum EngStart
    {
        engStartNorm = 0,
        engStartHeav = 1,
        engStartSpec = 2
    }

    public enum EngCooTyp
    {
        engCooTyp1 = 0,
        engCooTyp2 = 1,
        engCooTypTot = 2,
    }

    public enum EngCooDev
    {
        engCooDevStd = 0,
        engCooDevATS = 1,
        engCooDevATV = 2,
    }
    #region KNX
    public enum KnxCommMedia
    {
        TP = 0,
        IP
    }
    /// <summary>
    /// Members count up from 0 in declaration order, from Backbone 0 to Device 4, so inserting or
    /// reordering members changes their numbers.
    /// </summary>
    public enum KnxItemType
    {
        Backbone = 0,
        Area,
        Line,
        ExtendedLine,
        Device,
    }
    #endregion
    public enum PowerTag
    {
        powerTagNone = 0,
        powerTagUpward = 1,
        powerTagDownward = 2
    }

    public enum PlantType
    {
        PAN_PRISMA = 0,
        PAN_PBLOC = 1,
        PAN_SCHYLLER = 2,
        PAN_COREOS = 3,
        PAN_ENVEL = 4,
        PAN_MT_LITE = 5,
        PAN_MT_STD = 6,
        PAN_KAEDRA = 7,
        PAN_G125 = 8,
        PAN_PBLOCPLUS = 9,
        PAN_SAREL = 10,
        PAN_ICABLING = 11,
        PAN_PACK160 = 12,
        PAN_KAEDRANSX = 13,
        PAN_PRISMASET = 14,
        PAN_MT_NEWRELAIS = 15,
        PAN_PRISMASET_S = 16,
        PAN_EASYSET = 17,
        /// <summary>
        /// Numbers are explicit and skip 18–19 and 22–49, so each member keeps its value whatever
        /// its position.
        /// </summary>
        PAN_CAN_LINE = 20,
        PAN_CAN_ILL = 21,
        PAN_UPS = 50,
        PAN_UPS2 = 51,
        PAN_SOC = 52,
        PAN_SOC2 = 53,
        PAN_MRG = 54,
        PAN_ROOMBOX = 55,
        PAN_SOCDC = 56,
        PAN_MRGDC = 57,
        PAN_CANALIS = 58,
        // Objects that are not boards (notes and plant notes); they never join a group.
        PNOTE_BEGIN = 100,
        PNOTE_END = 149,
        /// <summary>
        /// These two lie outside PNOTE_BEGIN..PNOTE_END (100–149), so a range test between those
        /// bounds leaves them out.
        /// </summary>
        PNO_PHOTOVOLTAICPLANT = 150,
        PNO_SCREENNOTE = 199
    }

    /// <summary>
    /// Implicit values from 0 to 6 in declaration order, so Sensor is the default.
    /// </summary>
    public enum HVACDeviceType
    {
        Sensor,
        Valve,
        Measure,
        Actuator,
        GenericSignal,
        FanCoil,
        JollyDevice,
    };

    public enum ActuatorType
    {
        OnOff,
        ThreePoints,
        Modulating
    };

    /// <summary>
    /// None is 6 and Other is 0, so an unset HvacSensorType field reads as Other, not None.
    /// </summary>
    public enum HvacSensorType
    {
        Other,
        Temperature,
        Humidity,
        CO2,
        VOC,
        Flow,
        None,
    };
}

using dalviVo.ICabling.Models.Properties;
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace dalviVo
{
    // Special setting of column distribution type
    // Relevant to the initial reasoning for fixing distribution type
    public enum TDistrMode : int
    {
        /// <summary>
        /// dmNone is -1 so the valid modes dmFN..dmFFFNpen run 0..5 and can index arrays sized by
        /// nDm.
        /// </summary>
        dmNone = -1,  // Do not set in the special phase, as one Wattnode is referenced  by a column distribution with different types
        dmFN = 0,
        dmFNpen = 1,
        dmFF = 2,
        dmFFF = 3,
        dmFFFN = 4,
        dmFFFNpen = 5,
        /// <summary>
        /// nDm is a count sentinel, not a mode: it equals the number of real modes (6) and must
        /// stay last.
        /// </summary>
        nDm = 6
    }

    public enum TNeutralMode
    {
        nmTNS, nmTNC, nmTT
    }

    public enum TPNMode
    {
        /// <summary>
        /// pnNone sits below zero so pnPe and pnPen keep values 0 and 1; nPn is their count (2).
        /// </summary>
        pnNone = -1,
        pnPe, // NormalPe
        pnPen, // NormalPen
        nPn
    }

    public enum TPeMode
    {
        pnPE,
        pnPEN
    }



    public enum TRepMode
    {
        repAll = 0,
        repOne,
        repNone
    }



    /// <summary>
    /// Power type of object   
    /// </summary>
    public enum TPowGrp : int
    {
        /// <summary>
        /// powGrpNone is -1 so powGrpMain..powGrpJoin are 0..2 and nPowGrps (3) counts them for
        /// array sizing.
        /// </summary>
        powGrpNone = -1,
        /// <summary>
        /// Main distribution
        /// </summary>
        powGrpMain,
        /// <summary>
        /// Power reserved distribution
        /// </summary>
        powGrpRsrv,
        /// <summary>
        /// Join distribution
        /// </summary>
        powGrpJoin,
        /// <summary>
        /// Finish
        /// </summary>
        nPowGrps
    }

    public enum TSearchMode
    {
        /// <summary>
        /// Scopes widen in order from one column to every plant in memory; code comparing values
        /// relies on this order.
        /// </summary>
        searchThisCol = 0, // Only this col
        searchThisBar, // This col + subtree 
        searchThisPlant, // Whole plant
        searchAllPlants // All plants in memory
    }

    // Pushbutton Status
    public enum TProStatus
    {
        proNA = 0,
        proOk,
        proNok
    }

    public enum ValveConnection
    {
        Thread, Flanged
    }

    // Column objects types - General
    public enum TColType : int
    {
        /// <summary>
        /// cNon is 0, so a default-initialized field means no object type.
        /// </summary>
        cNon = 0,
        cPowLin,
        cPowTra,
        cPowGen,
        cPowUps,
        cSwt,
        cCtrCnt,
        cCtrIso,
        cMea,

        cEndUsr,
        cEndEng,
        cEndPha,
        cEndPln,
        cEndCpp,

        cCblNor,
        cCblPow,
        cCblDis,
        cCtrTL,

        cFuse,
        cAmp,
        cVolt,
        cLamp,
        cSwtClockNight,
        cSwtDischarger,

        cTraBT,
        cSwtClock,
        cSwtNight,
        cSwtDiscQuick,
        cExtDif,

        /// <summary>
        /// Members are numbered by position, so new types go just before nObjs; inserting earlier
        /// shifts every later value.
        /// </summary>
        cMulti,

        cEndUps,

        cSwtAcl,
        cSwtMcl,
        cSwtMcp,
        cMrgLamp,

        cDardo,
        cNeutral,

        cEgx,
        cRoombox,
        cEgxPsu,
        cStarter,
        cCounter,

        cThermRel,
        cCtrKNX,
        cCtrPureDiff,
        cSwtDif,
        cSwtVigi,
        cEndHvac,
        cSelfLampMrg,
        cSelfLampSig,
        cSwtMld,
        cMMO, // Muliti Measuring Object (Fast/RetroFit)
        cSwtFuse,
        cEgx230V,
        cHeatTag, // Heating Tag Manager
        cSwtAFDD,
        cTransferPact,
        cEndEvLink, // Endpoint EV (EV charger) linked to system
        cEndEvCE, // Endpoint EV (EV charger) corresponding electrical panel (quadro) linked to system
        cInverter,
        cACBattery,
        cInterfaceProtection,
        cLanSwitch,
        /// <summary>
        /// nObjs counts the object types and must remain the last member.
        /// </summary>
        nObjs
    }

    /// <summary>
    /// Power Module Section (searchance by TypeSection)
    /// </summary>
    public enum TColSec : int
    {
        colSecAll = 0, // Search all kind of column
        colSecPow, // Search only power colmn (Hdr, Pow, Dst, Bar)
        colSecEle // Search only electronic column (not power)
    }

    /// <summary>
    /// Search mode for columns in column tree
    /// </summary>   
    public enum TColKind
    {
        ckNon = -1,
        /// <summary>
        /// ckNon is -1 so the real kinds start at 0 with ckHdr.
        /// </summary>
        ckHdr = 0,
        ckPow,
        ckDst,
        ckBar
    }


    public enum TVisState
    {
        visOk = 0,
        visHidden
    }

    public enum TValState
    {
        /// <summary>
        /// valOk is 0, so a default value reads as valid.
        /// </summary>
        valOk = 0,
        valCalc,
        valFail,
        valOrph,
        valNone
    }

    /// <summary>
    /// Severity of an error (RED or YELLOW)
    /// </summary>
    public enum TErrorSeverity
    {
        /// <summary>
        /// Values rise with severity, so Red (2) compares greater than Yellow (1).
        /// </summary>
        None = 0,
        Yellow,
        Red
    }

    public enum TClcMeth
    {
        clcInhe = 0,
        clcAuto,
        clcUsrV,
        clcUsrC
    }

    public enum SwtType : int
    {
        swtTypMod = 0, // Use with AdbKey (is or not modular)
        swtTypSca = 1, // Use with swtKey (S201/S203 Scatolati)
        swtTypApe = 2, // Use with swtKey (S201/S203 Aperti / Modulari)
        swtTypNSXm = 3 // Use with swtKey (Interruttori ABB=> NSXm)

    }

    /// <summary>
    /// T_CoilKind Describes the construction type of a coil. This type is applicable only to transformers.
    /// </summary>
    public enum TrafoType
    {
        ResA0Ak,
        ResA0Bk,
        Oil
    }

    /// <summary>
    /// T_PijmOfColLab Describes the status of each phase mapping.
    /// </summary>
    [Flags]
    internal enum TColPha
    {
        /// <summary>
        /// Single-bit values combine; all three phases give 0x07.
        /// </summary>
        phaR = 0x01,
        phaS = 0x02,
        phaT = 0x04,
    }


    /// <summary>
    /// Expert Word to enable/disable module code insertion by user decision. 
    /// </summary>
    [Flags]
    public enum TExpWrdFlags : int
    {
        /// <summary>
        /// Each module has its own bit, so several can be set at once; for example Power plus Cable
        /// gives 0x22.
        /// </summary>
        expWrdCov = 0x00000001,    // Coverage
        expWrdPow = 0x00000002,    // Power Module
        expWrdPln = 0x00000004,    // Plant Module
        expWrdCol = 0x00000008,    // Column Module
        expWrdPha = 0x00000010,    // Power Phase Module
        expWrdCbl = 0x00000020,    // Cable Module
        expWrdSwt = 0x00000040,    // Switch Module
        expWrdCoo = 0x00000080,    // Coordination Module
        expWrdVer = 0x00000100,    // Verfication of Insulate Circuits Module
        expWrdEng = 0x00000200,    // Engineering Module
        expWrdGnd = 0x00000400,    // Ground Module
        /// <summary>
        /// Bits 0x0800 to 0x8000 are marked Ignore in their comments.
        /// </summary>
        expWrdDK = 0x00000800,    // Ignore:DK Standard
        expWrdAT7 = 0x00001000,    // Ignore:Moulded Standard
        expWrdAEEG = 0x00002000,    // Ignore:AEEG Module
        expWrdS20 = 0x00004000,    // Ignore:S20 Module
        expWrdS40 = 0x00008000,    // Ignore:S40 Module
        expWrdMan = 0x00010000,    // Manager 
        expWrdSpd = 0x00020000     // Force Spark/Surge
    }

    [Flags]
    public enum TPowLineSource
    {
        /// <summary>
        /// None is 0 so that an empty combination tests as no source; the other members are single
        /// shifted bits.
        /// </summary>
        None = 0,
        StdLine = 1 << 0,
        RsvLine = 1 << 1,
        UpsLine = 1 << 2,
        SocLine = 1 << 3,
        PowGenLine = 1 << 4
    }

}

using System;
using selriLia;

/// <summary>
/// Declared outside any namespace, so it is visible everywhere without a using directive.
/// </summary>
public enum UdilValType
{
    VT_UNDEFINED = 0,
    VT_STRING = 1,
    VT_INT = 2,
    VT_FLOAT = 3
}

namespace VelbeTro
{
    #region Diif
    /// <summary>
    /// Explicit values 0 to 6, with DisNone as the default.
    /// </summary>
    public enum DiscountMode
    {
        DisNone = 0,
        DisBuyUni = 1,
        DisBuyTab = 2,
        DisSellUni = 3,
        DisSellTab = 4,
        DisChargeUni = 5,
        DisChargeTab = 6
    }

    /// <summary>
    /// Values step by 2, and the IQ members 36 and 38 sit after 34, so declaration order differs
    /// from numeric order.
    /// </summary>
    public enum NodeImage
    {
        OFFER_NODE_CLOSE = 0,
        OFFER_NODE_OPEN = 2,
        PROJECT_NODE_CLOSE = 4,
        PROJECT_NODE_OPEN = 6,
        PLANT_NODE_CLOSE_RED = 8,
        PLANT_NODE_OPEN_RED = 10,
        PLANT_NODE_CLOSE_YELLOW = 12,
        PLANT_NODE_OPEN_YELLOW = 14,
        PLANT_NODE_CLOSE_GREEN = 16,
        PLANT_NODE_CLOSE_GREEN_IQ = 36,
        PLANT_NODE_OPEN_GREEN = 18,
        PLANT_NODE_OPEN_GREEN_IQ = 38,
        COM_NODE_CLOSE_RED = 20,
        COM_NODE_CLOSE_YELLOW = 22,
        COM_NODE_CLOSE_GREEN = 24,
        ITEM_NODE_CLOSE = 26,
        FOLDER_NODE_CLOSE = 28,
        FOLDER_NODE_OPEN = 30,
        USER_NODE_CLOSE = 32,
        TECHDOC_NODE_CLOSE = 34,
        /// <summary> eBuilder : sales channel</summary>
        CATEG_NODE_CLOSE = 40,
        /// <summary>eBuilder : sales family </summary>
        SUBCATEG_NODE_CLOSE = 42,
        /// <summary>eBuilder : sales product</summary>
        FAMILY_NODE_CLOSE = 44,
    }

    public enum PlantDeploy
    {
        deplFree = 0,
        deplWallRear = 1,
        deplWallAside = 2,
        deplWallAround = 3
    };

    [Flags]
    public enum useCounters
    {
        useNone = 0,
        useC1 = 1 << 0,
        useC2 = 1 << 1,
        useC3 = 1 << 2,
        useC4 = 1 << 3
    };

    [Flags]
    public enum SarelLine
    {
        sarRngSM = 1 << 0,   // vitotress modrange 100 
        sarRngSMX = 1 << 1,  // vitotress modrange 200 
        sarRngSF = 1 << 2,   // vitotress openrange 100 
        sarRngSFX = 1 << 3,  // vitotress openrange 200 
        sarRngS3D = 1 << 4,  // vitovolt modrange 100 
        sarRngS3XEX = 1 << 5,// vitovolt modrange 200 
        sarRngS3HF = 1 << 6, // vitovolt openrange 100 
        sarRngS3X304L = 1 << 7,  // vitovolt openrange 200 304L line
        sarRngSD = 1 << 8,
        sarRngSDX = 1 << 9,
        sarRngPLM = 1 << 10, // vitomax modrange 100 
        sarRngPLMEX = 1 << 11,// vitomax modrange 200 
        sarRngPLA = 1 << 12, // vitomax openrange 100 
        sarRngCRN = 1 << 13, // corner sys 
        sarRngS3X316L = 1 << 14, // vitovolt openrange 200 316L LINE 
        sarRngS3DEX = 1 << 15,// vitovolt modrange 200 flowrate 
        sarRngSFP = 1 << 16, // vitotress ventpre 200 
    };

    [Flags]
    public enum SarelMode
    {
        sarUseAI = 1,
        sarUseMod = 2,
        sarUseR19 = 4,
        sarUseCube = 8,
        sarUseDistr = 16
    }

    [Flags]
    public enum iqMonitors
    {
        iqDevNone = 0,
        iqDevWeb = 1 << 0,
        iqDevCloud = 1 << 1,
        iqDevOther = 1 << 2,
        iqDevSmartHMI = 1 << 3,
    };
    #endregion
}

namespace selriLia
{
    [Flags]
    public enum RepFlag
    {
        repOn = 1,
        repOffCop = 1 << 1,
        repOffSum = 1 << 2,
        repPrjDoc = 1 << 3,
        repPrjCop = 1 << 4,
        repPrjNot = 1 << 5,
        repPlnCop = 1 << 6,
        repPlnFrq = 1 << 7,
        repPlnSch = 1 << 8,
        repPlnDtt = 1 << 9,
        repPlnDti = 1 << 10,
        repPlnCod = 1 << 11,
        repPlnCd1 = 1 << 12,
        repPlnCd2 = 1 << 13,
        repPlnCd3 = 1 << 14,
        repPlnCd4 = 1 << 15,
        repPlnCd5 = 1 << 16,
        repPlnSum = 1 << 17,
        repCodCd1 = 1 << 18,
        repCodCd2 = 1 << 19,
        repCodCd3 = 1 << 20,
        repCodCd4 = 1 << 21,
        repCodCd5 = 1 << 22,
        repPlnCom = 1 << 23,
        repPlnVT = 1 << 24,
        repPlnCd6 = 1 << 25,
        // Plants and kits start with their report on, as they were imported.
        rpImport = repOn,
        // The sections an offer's projects print by default; offers print them all.
        REP_FLAGS_OFFER = repOn | repOffCop | repOffSum,
        REP_FLAGS_ALL = (1 << 26) - 1
    }

    /// <summary>
    /// Kind of an offer project (MD_PLANT...) or of one of its plants (vs...).
    /// </summary>
    public enum NodeType
    {
        MD_PLANT,
        BT_PLANT,
        MDI_PLANT,
        CSP_PLANT,
        vsElectricPanel,
        vsCanalisSystem,
        vsBusBarSystem,
        vsCanaline
    }

    /// <summary>
    /// Sub type of an offer plant.
    /// </summary>
    public enum PlantType
    {
        SARELMOD,
        LINEARBUS,
        ptSarel
    }
}

/*
 * Declares only enumerations, with no methods or shared state: one enum of even values, one of
 * four consecutive values, and three bit-flag enums whose members combine with bitwise OR.
 */
using System;

namespace VelbeTro
{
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
        /// <summary>
        /// Declared out of numeric order, between 16 and 18; with 38, it follows TECHDOC at 34,
        /// keeping every value even and distinct.
        /// </summary>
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
        CATEG_NODE_CLOSE = 40,
        SUBCATEG_NODE_CLOSE = 42,
        FAMILY_NODE_CLOSE = 44

    }

    public enum PlantDeploy
    {
        deplFree = 0,
        deplWallRear = 1,
        deplWallAside = 2,
        deplWallAround = 3
    }  

    /// <summary>
    /// Each member is one distinct bit from 1 to 65536, so sarRngSM | sarRngSF gives 5 and HasFlag
    /// tests each line separately.
    /// </summary>
    [Flags]
    public enum SarelLine
    {
        sarRngSM = 1,
        sarRngSMX = 2,
        sarRngSF = 4,
        sarRngSFX = 8,
        sarRngS3D = 16,
        sarRngS3XEX = 32,
        sarRngS3HF = 64,
        sarRngS3X304L = 128,
        sarRngSD = 256,
        sarRngSDX = 512,
        sarRngPLM = 1024,
        sarRngPLMEX = 2048,
        sarRngPLA = 4096,
        sarRngCRN = 8192,
        sarRngS3X316L = 16384,  
        sarRngS3DEX = 32768,
        sarRngSFP = 65536
    }

    /// <summary>
    /// iqDevNone is zero, the empty combination, so HasFlag(iqDevNone) returns true for any value.
    /// </summary>
    [Flags]
    public enum iqMonitors
    {
        iqDevNone = 0,
        iqDevWeb = 1,
        iqDevCloud = 2,
        iqDevOther = 4,
        iqDevSmartHMI = 8
    }

    /// <summary>
    /// useC1 through useC4 fill the low four bits, so all four combined give 15.
    /// </summary>
    [Flags]
    public enum useCounters
    {
        useNone = 0,
        useC1 = 1,
        useC2 = 2,
        useC3 = 4,
        useC4 = 8
    }
}

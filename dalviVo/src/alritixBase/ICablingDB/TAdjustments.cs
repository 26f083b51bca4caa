/*
 * Declares plain records for cabinets, cables and connectors, each with a matching List subclass
 * for collections of them. Members are public fields annotated with DefaultValue and Description
 * attributes from System.ComponentModel, and the classes hold no logic.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace alritixBase.ICablingDB
{
    #region Cabinets
    public class TeICabCuCabinet
    {
        /// <summary>
        /// DefaultValue is metadata only and does not initialize the field, so string members start
        /// as null and numbers as 0 until assigned.
        /// </summary>
        [DefaultValue("")]
        [DescriptionAttribute("Cabinet part number")]
        public string PartNumber;
        [DefaultValue(0)]
        [DescriptionAttribute("Rack units")]
        public int RackUnits;
        [DefaultValue("")]
        [DescriptionAttribute("Cabinet description")]
        public string Type;
        /// <summary>
        /// Dimensions are plain integers, with no unit fixed by this code.
        /// </summary>
        [DefaultValue(0)]
        [DescriptionAttribute("Cabinet height")]
        public int Height;
        [DefaultValue(0)]
        [DescriptionAttribute("Cabinet width")]
        public int Width;
        [DefaultValue(0)]
        [DescriptionAttribute("Cabinet depth")]
        public int Depth;
        /// <summary>
        /// Integer identifier of a related frame object; nothing here checks that it refers to one.
        /// </summary>
        [DefaultValue(0)]
        [DescriptionAttribute("Pointing fo Frame Object")]
        public int FrameObjId;
        [DefaultValue("")]
        [DescriptionAttribute("Cabinet description")]
        public string Description;
    }
    /// <summary>
    /// Subclass of List with no added members, giving the collection its own type name.
    /// </summary>
    public class TtICabCabinets : List<TeICabCuCabinet>
    {
    }
    #endregion
    #region Cables
    /// <summary>
    /// Cable entry whose Class, Category and CableType are free strings, with no set of allowed
    /// values defined here.
    /// </summary>
    public class TeICabCuCable
    {
        [DefaultValue("")]
        [DescriptionAttribute("Cable class")]
        public string Class;
        [DefaultValue("")]
        [DescriptionAttribute("Cable category")]
        public string Category;
        [DefaultValue("")]
        [DescriptionAttribute("Cable shield")]
        public bool Shielded;
        [DefaultValue("")]
        [DescriptionAttribute("Cable type")]
        public string CableType;
        [DefaultValue("")]
        [DescriptionAttribute("Cable part number")]
        public string PartNumber;
        [DefaultValue("")]
        [DescriptionAttribute("Cable description")]
        public string Description;
        [DefaultValue("")]
        [DescriptionAttribute("Cable technical sheet TAG")]
        public string techSpecTag;
    }
    public class TtICabCuCables : List<TeICabCuCable>
    {
    }
    #endregion
    #region Connectors
    /// <summary>
    /// Connector entry with the same shielded flag, part number and description fields as a cable,
    /// but no class or type.
    /// </summary>
    public class TeICabCuConnector
    {
        [DefaultValue("")]
        [DescriptionAttribute("Connector category")]
        public string Category;
        [DefaultValue("")]
        [DescriptionAttribute("Connector shield")]
        public bool Shielded;
        [DefaultValue("")]
        [DescriptionAttribute("Connector part number")]
        public string PartNumber;
        [DefaultValue("")]
        [DescriptionAttribute("Connector description")]
        public string Description;
    }
    public class TtICabCuConnectors : List<TeICabCuConnector>
    {
    }
    #endregion
}

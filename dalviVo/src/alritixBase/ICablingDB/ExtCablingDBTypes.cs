/*
 * Defines plain catalogue record types. Each entry class has only public fields and is paired with
 * a collection type that is a List of those entries, with no behavior of its own. The Cu and Fo
 * entries are kept only by position in their lists. The misc part numbers sit in a dictionary
 * keyed by the nested ItemType enum, so each ItemType holds at most one entry.
 */
using System;
using System.Data.OleDb;
using System.Collections.Generic;

namespace alritixBase.ICablingDB
{
    public class TeICabCuOutlet
    {
        public String PartNumber;
        public Int32 NumPorts;
        public String Color;
        public String Description;
    }
    /// <summary>
    /// Deriving from List adds no members; the named type only gives this collection its own type
    /// name.
    /// </summary>
    public class TtICabCuOutlets : List<TeICabCuOutlet>
    {
    }

    public class TeICabCuPanel
    {
        public String Category;
        public Boolean Shielded;
        public String PartNumber;
        public Int32 RackHeight;
        public Int32 NumPorts;
        public String Description;
    }
    public class TtICabCuPanels : List<TeICabCuPanel>
    {
    }

    public class TeICabCuPathCord
    {
        public String Category;
        public Boolean Shielded;
        public String PartNumber;
        /// <summary>
        /// Length is the only fractional measure among these records; the other sizes and counts
        /// are Int32.
        /// </summary>
        public Double Length;
        public Boolean CanGoInRack;
        public Boolean CanGoInWorkspace;
        public String Description;
    }
    public class TtICabCuPathCords : List<TeICabCuPathCord>
    {
    }

    public class TeICabFoCable
    {
        public Int32 Priority;
        public String Laying;
        public String Class;
        public String Diameter;
        public Int32 NumConnections;
        public String Connection;
        public String PartNumber;
        public String Description;
        public String Application;
        public String WaveLen;
        public Int32 MaxCableLen;
    }
    public class TtICabFoCables : List<TeICabFoCable>
    {
    }

    public class TeICabFoConnector
    {
        public String FoDiameter;
        public String FoConnector;
        public String PartNumber;
        public String Description;
    }
    public class TtICabFoConnectors : List<TeICabFoConnector>
    {
    }

    public class TeICabFoLink
    {
        public String FoDiameter;
        public String FoConnector;
        public String PartNumber;
        public String Description;
    }
    public class TtICabFoLinks : List<TeICabFoLink>
    {
    }

    /// <summary>
    /// Describes two parts in one record: the plate, and a cable adapter with its own part number
    /// and description, with NumCableAdapter giving the adapter count.
    /// </summary>
    public class TeICabFoPanelPlate
    {
        public String FoDiameter;
        public String FoConnector;
        public String PartNumber;
        public Int32 RackHeight;
        public Int32 NumPorts;
        public Int32 NumCableAdapter;
        public String CableAdapterPartNumber;
        public String Description;
        public String CableAdapterDescription;
    }
    public class TtICabFoPanelsPlates : List<TeICabFoPanelPlate>
    {
    }

    public class TeICabFoPigTail
    {
        public String FoDiameter;
        public String FoConnector;
        public String PartNumber;
        public String Description;
    }
    public class TtICabFoPigTails : List<TeICabFoPigTail>
    {
    }

    public class TeICabMiscPartNumber
    {
        /// <summary>
        /// These enum values are the keys of TtICabMiscPartNumbers. Reading a key that has no
        /// stored entry through the dictionary indexer throws KeyNotFoundException.
        /// </summary>
        public enum ItemType { FOCassettoOttico, RackVentole, RackBandeAlimentazione, RackPassacavi, RackPianiDiSupporto, KitPortTag, TermostatoVentolaRack };
        /// <summary>
        /// Item repeats the dictionary key, so the two should match when an entry is stored.
        /// </summary>
        public ItemType Item;
        public String PartNumber;
        public String FamCode;
        public String UdilValue;
        public String Description;
    }
    /// <summary>
    /// Keys make each ItemType unique: Add with an existing key throws ArgumentException, while
    /// assigning through the indexer replaces the stored entry.
    /// </summary>
    public class TtICabMiscPartNumbers : Dictionary<TeICabMiscPartNumber.ItemType, TeICabMiscPartNumber>
    {
    }
}

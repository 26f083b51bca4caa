/*
 * Defines an abstract serializable KNX item holding ten column-property fields, a child collection
 * of further items, and descriptive properties, followed by the memberless property types those
 * fields use.
 */
using System.Collections.ObjectModel;
using System.Runtime.Serialization;

namespace dalviVo
{
    // ############################
    // KnxItem
    [DataContract(IsReference = true)]
    public abstract class KnxItem
    {
        /// <summary>
        /// colName, colName2 and colName3 share one type, so they differ only by field name.
        /// </summary>
        [DataMember] public KnxColPropColName colName;

        [DataMember] public KnxColPropColName colName2;

        [DataMember] public KnxColPropColName colName3;

        [DataMember] public KnxColPropColPln colPln;

        [DataMember] public KnxColPropColFieldPos fieldPos;

        [DataMember] public KnxColPropCatId catId;

        [DataMember] public KnxColPropFamId famId;

        [DataMember] public KnxColPropModId modId;

        [DataMember] public KnxColPropModCode modCode;

        [DataMember] public KnxColPropLocalAddr magLocalAddress;

        /// <summary>
        /// Children are KnxItem too, so items nest into a tree; with IsReference, an item reached
        /// twice is written once.
        /// </summary>
        [DataMember]
        public ObservableCollection<KnxItem> Items { get; set; }

        /// <summary>
        /// Virtual so a subclass can redeclare it, as KnxDevice does with its own auto-property.
        /// </summary>
        [DataMember]
        public virtual KnxCommMedia CommMedia { get; set; }

        [DataMember]
        public virtual int LocalAddress { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public KnxItemType ItemType { get; set; }

        [DataMember]
        public bool IsVisible { get; set; }
    }

    // ############################
    // KnxItem definition
    public class KnxColPropColName : ElPropStr
    {
    }


    public class KnxColPropColPln : ElPropObj
    {
    }

    public class KnxColPropColFieldPos : ElPropStr
    {
    }

    public class KnxColPropCatId : ElPropInt
    {
    }

    public class KnxColPropFamId : ElPropInt
    {
    }


    public class KnxColPropModId : ElPropInt
    {
    }

    public class KnxColPropModCode : ElPropStr
    {
    }


    [DataContract(IsReference = true)]
    public class KnxColPropLocalAddr : ElPropInt
    {
    }
}

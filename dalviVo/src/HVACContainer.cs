/*
 * Abstract base for containers, holding a typical schematic name, notes, a project link and a list
 * of schematic items. hvacProject has no DataMember attribute, so the data contract does not
 * serialize it.
 */
using dalviVo;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace dalviVo
{
    //container è il controllore
    [DataContract(IsReference = true)]
    public abstract class HVACContainer : HVACBase
    {

        //contiene lo schema tipologico del controllore
        [DataMember]
        public string TypicalSch
        {
            get;
            set;

        }
       
        [DataMember]
        public string notes; //appunti
        public HVACProject hvacProject;
        [IgnoreDataMember]
        private List<TypicalItem> typlicalSchematics = new List<TypicalItem>();//dettaglio schema tipologico file name e descrizione
        /// <summary>
        /// The list is serialized through this property; its setter replaces the reference, so a
        /// caller holding the old list will not see later changes.
        /// </summary>
        [DataMember]
        public List<TypicalItem> TyplicalSchematics
        {
            get
            {
                return typlicalSchematics;
            }
            set
            {
                typlicalSchematics = value;
            }
        }

        /// <summary>
        /// Defaults to false; setting it on a type that does not override the setter throws
        /// InvalidOperationException.
        /// </summary>
        public virtual bool IsEthernet
        {
            get
            {
                return false;
            }
            set
            {
                throw new InvalidOperationException();
            }
        }
    }
}

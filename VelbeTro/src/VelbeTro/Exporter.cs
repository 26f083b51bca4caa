using System;
using System.Linq;
using System.IO;
using System.Runtime.Serialization;
using selriLia;

namespace VelbeTro
{
    public class Exporter
    {
        Offer currentOffer;

        /** 
         * Create a new empty offer with the default projects
         * @return the new offer object
         */
        private Offer CreateNewOffer()
        {
            // Start and end dates are both today as a yyyyMMdd integer; the four projects are
            // fixed, one per plant family.
            Offer newoff = new Offer
            {
                off_desc = "Nuova offerta",
                off_code = "01",
                off_startdate = Convert.ToInt32(GenDate.ToDay()),
                off_enddate = Convert.ToInt32(GenDate.ToDay()),

                off_iquadro_enabled = true,
                off_iquadro_wizard_ran = false,
                off_iquadro_monitor_devs = iqMonitors.iqDevNone,

                projects = {
                    new Project("Media Tensione", NodeType.MD_PLANT),
                    new Project("Bassa Tensione", NodeType.BT_PLANT),
                    new Project("Sistema di Installazione", NodeType.MDI_PLANT),
                    new Project("Condotti Sbarre Prefabbricati", NodeType.CSP_PLANT)
                }
            };
            return newoff;
        }

        /** 
         * Save all offer member to file
         * @param fn file name to save
         * @return true on success
         */
        public bool SaveOffer(string fn)
        {
            StreamWriter ws; Type[] tipi; DataContractSerializer ds;

            try
            {
                // Serializer with all known types
                tipi = new Type[] {
                typeof(Project),        typeof(PlantNode), 
                typeof(Component),      typeof(Folder),
                typeof(UserCodeList),   typeof(ItemCodeList), typeof(Discount),
                typeof(UdilJournal),    typeof(UdilJournalList), typeof(UdilJournalItem) 
                };
                // preserveObjectReferences writes shared objects once with ids, so back references
                // such as component parent do not recurse forever.
                ds = new DataContractSerializer(typeof(Offer), tipi, int.MaxValue, false, true/*preserveObjectReferences*/, null);
                // Overwrites any existing file at fn.
                ws = new StreamWriter(fn);
                ds.WriteObject(ws.BaseStream, currentOffer);
                // Close is skipped when WriteObject throws, leaving the file open until the writer
                // is finalized.
                ws.Close();
            }
            catch
            {
                // Any failure, including a null currentOffer or a bad path, is reported only as
                // false.
                return false;
            }
            return true;
        }

        /** 
         * Create an offer.
         * @param name description
         * @param code offer code
         * @param createDate offer creation date
         * @param expireDate offer expire date
         * @return opened offer handle
         */
        public Offer CreateOffer(string name, string code, long createDate, long expireDate)
        {
            // Replaces the current offer; the dates passed in are ignored and today is used.
            currentOffer = CreateNewOffer();
            currentOffer.off_desc = name;
            currentOffer.off_code = code;
            return currentOffer;
        }

        /**
         * Create a plant node. Needs what offer returned. 
         * pln_type derives from 'MDNode', 'BTNode' etc..
         * pln_sub_type indicates the sub family (ex 'sezionatore' or 'quadro esterno')
         * @param prj project
         * @param code code
         * @param desc description
         * @param type node type
         * @param subType sub type
         * @param date node datetime
         * @return plant node created
         */
        public PlantNode CreatePlantNode(Project prj, string code, string desc, int type, int subType, long date)
        {
            PlantNode n;

            n = new PlantNode();
            n.pln_code = code;
            n.pln_desc = desc;
            n.pln_type = (NodeType)type;
            // Integers are cast without range checks, so unknown values become unnamed enum
            // members.
            n.pln_sub_type = (PlantType)(subType);

            if (n.pln_sub_type == PlantType.SARELMOD)
            {
                // Only this sub type gets a default line set; others keep the field default.
                n.pln_sarel_line = SarelLine.sarRngSM | SarelLine.sarRngSF;
            }
            prj.plantnodes.Add(n);
            return n;
        }

        /** 
         * Create one component on folder or plnaodes object
         * @param parent father parent object
         * @param name ronmponent name
         * @param model component model
         * @param idx index
         * @return component object created
         */
        public Component CreateComponent(object parent, string name, string model, int idx)
        {
            Component c = new Component();

            c.com_name = name;
            c.com_fam_step_code = model;
            c.com_id = idx;

            // Exact type test: any parent that is not exactly Folder is cast to PlantNode, and a
            // wrong type gives null and then a NullReferenceException.
            if (parent.GetType() == typeof(Folder))
            {
                Folder f = parent as Folder;
                c.parent = f;
                f.components.Add(c);
            }
            else
            {
                PlantNode p = parent as PlantNode;
                c.parent = p;
                p.components.Add(c);
            }
            return c;
        }

        /** 
         * Create one udil node
         * @param parent father parent object
         * @param method method identifies 'MainMt' or 'MainLt'
         * @param date node datetime
         * @return udil object created
         */
        public UdilEntry CreateUdilEntry(UdilParent parent, string method, long date)
        {
            UdilEntry p = new UdilEntry();
            p.ude_method_name = method;
            parent.udils.Add(p);
            return p;
        }

        /** 
         * Create one udil variable in one udil entry
         * @param ude udil object
         * @param var var name
         * @param value variable value
         */
        public void CreateUdilVar(UdilEntry ude, string var, string value)
        {
            // Variables are always stored as strings whatever their content; date and the
            // duplicate names are not checked.
            ude.vars.Add(new TVar(UdilValType.VT_STRING, var, value));
        }

        /** 
         * Create one item codelist in one udil node
         * @param ude udil object
         * @param code iteem code
         * @param qty quantity
         */
        public void CreateUdilCode(UdilEntry ude, string code, int qty)
        {
            ude.codes.Add(new TSelCode(code, qty));
        }


        /** 
         * Create a folder node on plantNode or project object
         * @param parent father parent object
         * @param name folder name
         * @return the folder created
         */
        public Folder CreateFolder(object parent, string name)
        {
            Folder n = new Folder();
            n.fol_name = name;

            // Any parent other than exactly PlantNode is treated as Project; an unrelated type
            // fails at Add with a null reference.
            if (parent.GetType() == typeof(PlantNode))
            {
                PlantNode p = parent as PlantNode;
                p.folders.Add(n);
            }
            else
            {
                Project proj = parent as Project;
                proj.folders.Add(n);
            }
            return n;
        }

        /** 
         * Create one item code in parent folder
         * @param parent parent folder
         * @param code item code
         * @param qty quantity 
         * @return item codelist created
         */
        public ItemCodeList CreateItemCodeList(Folder parent, string code, int qty)
        {
            ItemCodeList icl = new ItemCodeList();
            icl.icl_itm_code = code;
            // Quantities beyond the short range wrap silently on the cast.
            icl.icl_quantity = (short)qty;
            parent.itemcodes.Add(icl);
            return icl;
        }

        public Project GetBTProject()
        {
            // Returns the first matching project, or null if the offer has none of that type.
            foreach (Project p in currentOffer.projects)
            {
                if (p.prj_type == NodeType.BT_PLANT) { return p; }
            }
            return null;
        }

        public Project GetMDAlriTix()
        {
            foreach (Project p in currentOffer.projects)
            {
                if (p.prj_type == NodeType.MDI_PLANT) { return p; }
            }
            return null;
        }

    }
}

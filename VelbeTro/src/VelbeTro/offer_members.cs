using System.Collections.Generic;
using System.Runtime.Serialization;
using selriLia; // for Enumerates Codes

namespace VelbeTro
{
    [DataContract(IsReference = true)]
    public class Discount
    {
        [DataMember]
        public string dis_code;
        [DataMember]
        public string dis_desc { get; set; }
        [DataMember]
        public float[] dis_down;
        [DataMember]
        public float[] dis_up;
        [DataMember]
        public float dis_charge;
        [DataMember]
        public bool dis_visible;
        [DataMember]
        public bool dis_user;

        /**
         * Create a new discount
         * @param code code
         * @param desc description
         * @param visible true if shuld be visible on 'globaldis' file
         * @param user true if create during execution (not used)
         */
        public Discount(string code, string desc, bool visible, bool user)
        {
            // Fixed arrays of four values each, set both here and in the default constructor.
            dis_up = new float[4];
            dis_down = new float[4];
            dis_code = code;
            dis_desc = desc;
            dis_visible = visible;
            dis_user = user;
        }
        public Discount()
        {
            dis_up = new float[4];
            dis_down = new float[4];
            dis_code = "";
            dis_desc = "";
            dis_visible = true;
            dis_user = false;
        }

        /**
         * Is it empty?
         * @return ture if no code inserted
         */
        public bool IsNone()
        {
            // A null code is not empty here, so IsNone returns false for it.
            return dis_code == string.Empty;
        }
    }

    public class Offer
    {
        public string off_code;
        public string off_desc;
        public long off_startdate;
        public long off_enddate;
        public string off_creator;
        public DiscountMode off_discount_type;
        public float off_total_discount;
        public DiscountMode off_charge_type;
        public float off_extra_charge;
        public float off_total_charge;
        public float off_total_recharge;
        public short off_open_node;
        public RepFlag off_rep_flags;
        public string off_order_num;
        public long off_order_flag;
        public long off_listdate;
        public bool off_iquadro_enabled;
        public bool off_iquadro_wizard_ran;
        public iqMonitors off_iquadro_monitor_devs;
        public string off_reg_code;
        public useCounters off_useCtr;
        public List<Project> projects;
        public List<Discount> localdis;
        public string notes;

        public Offer()
        {
            projects = new List<Project>();
            localdis = new List<Discount>();
            // New offers include all report sections by default, while projects default to
            // offer-level flags.
            off_rep_flags = RepFlag.REP_FLAGS_ALL;
        }

        public override string ToString()
        {
            return string.Format("[{0}] {1} - {2}", off_startdate, off_code, off_desc);
        }

        public NodeImage GetNodeImage(bool open)
        {
            if (open)
                return NodeImage.OFFER_NODE_OPEN;

            return NodeImage.OFFER_NODE_CLOSE;
        }
    }

    public class Project
    {
        public string prj_name;
        public NodeType prj_type;
        public DiscountMode prj_charge_type;
        public float prj_extra_charge;
        public float prj_total_charge;
        public short prj_open_node;
        public long prj_id;
        public RepFlag prj_rep_flags;
        public List<PlantNode> plantnodes;
        public List<Folder> folders;
        public string notes;

        public Project()
        {
            plantnodes = new List<PlantNode>();
            folders = new List<Folder>();
            prj_rep_flags = RepFlag.REP_FLAGS_OFFER;
        }

        public Project(string n, NodeType t)
        {
            plantnodes = new List<PlantNode>();
            folders = new List<Folder>();
            prj_rep_flags = RepFlag.REP_FLAGS_OFFER;        
            prj_name = n;
            prj_type = t;
        }

        public override string ToString()
        {
            return prj_name;
        }

        public NodeImage GetNodeImage(bool open)
        {
            if (open) { return NodeImage.PROJECT_NODE_OPEN; }
            return NodeImage.PROJECT_NODE_CLOSE;
        }
    }

    [DataContract(IsReference = true)]
    public class UdilParent
    {
        [DataMember] public List<UdilEntry> udils;

        public UdilParent() { udils = new List<UdilEntry>(); }

        /** 
         * @return first method to exec
         */
        public string Main()
        {
            // Order matters: an executed Main wins, then executed MainLt, then the linear bus
            // rule, then any existing entry, and finally Main as the default.
            Component cmp;
            PlantNode pl;
            if (IsExec("Main"))
            {
                return "Main";
            }
            if (IsExec("MainLt"))
            {
                return "MainLt";
            }
            // Additional condition added for Linear buses
            if (GetType() == typeof(Component))
            {
                cmp = this as Component;
                // Assumes a component always has a parent; a null parent throws here.
                if (cmp.parent.GetType() == typeof(PlantNode))
                {
                    pl = cmp.parent as PlantNode;
                    if (pl.pln_sub_type == PlantType.LINEARBUS) { return "MainLt"; }
                }
            }


            if(FindMethod("Main", false) != null) { return "Main"; }
            if(FindMethod("MainLt", false) != null) { return "MainLt"; }

            return "Main";
        }

        /** 
         * 
         * @param attr variable name to search
         * @param method method name. null for any
         * @param res [out] result string
         * @retrun true on success
         */
        public bool GetAttr(string attr, string method, out string res)
        {
            res = ""; 

            foreach (UdilEntry ude in udils)
            {
                // A null or empty method matches every entry, returning the first variable with
                // that name in list order.
                if (method == null || method == string.Empty || ude.ude_method_name == method)
                {
                    foreach (TVar tv in ude.vars)
                    {
                        if (tv.name == attr)
                        {
                            res = tv.value;
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /** 
         * 
         * @param attr attribute name
         * @param type value type
         * @param value new string value
         * @param precision not used
         * @param method method to be set
         * @retrun true on success
         * Set new variable and value on this (the parent) variables
         * if method exist, it will be searched to save the var
         */
        public bool SetAttr(string attr, UdilValType type, string value, int precision, string method)
        {
            UdilEntry ude = null;

            foreach (UdilEntry u in udils)
            {
                // A null method matches only an entry whose name is also null.
                if (u.ude_method_name == method)
                {
                    ude = u; break;
                }
            }
            // if 'method' (ude) is not found, a new one must be created
            if (ude == null)
            {
                ude = new UdilEntry();
                ude.ude_method_name = method;
                udils.Add(ude);
            }

            // search the variable within the udil related to method
            {
                TVar tv = null;
                foreach (TVar t in ude.vars)
                {
                    if (t.name == attr)
                    {
                        tv = t; break;
                    }
                }
                // An existing variable keeps its original type; only its value is replaced.
                if (tv == null)
                {
                    tv = new TVar(type, attr, value);
                    ude.vars.Add(tv);
                }
                else
                {
                    tv.value = value;
                }
                return true;
            }
        }

        /** 
         * search method and returns its handle
         * @param method name
         * @param create if true creates the method if not present
         * @return udil node handle or null on error
         */
        public UdilEntry FindMethod(string method, bool create = false)
        {
            UdilEntry ude = null;
            foreach (UdilEntry u in udils)
            {
                // Returns the first entry with that name; duplicates after it are never found.
                if (u.ude_method_name == method)
                {
                    ude = u;
                    break;
                }
            }
            if (ude == null)
            {
                if (create)
                {
                    ude = new UdilEntry();
                    ude.ude_method_name = method;
                    udils.Add(ude);
                }
            }
            return ude;
        }

        public bool FindMethod(string method, out UdilEntry ude, bool create = false)
        {
            ude = FindMethod(method, create);
            return ude != null;
        }

        public bool SaveJournal(string method, ref List<TVar> vars, ref List<TSelCode> codes, ref UdilJournal journal)
        {
            // Creates the entry if missing, so saving always succeeds.
            UdilEntry ude = FindMethod(method, true);  // create if not present
            // deep copy memory: Saves a 'logged' status
            // (vars, codes are 'released' after eventual changes)
            List<TVar> vs = new List<TVar>();
            List<TSelCode> cds = new List<TSelCode>();

            // given vars and codes
            if (vars != null) { foreach (TVar o in vars) { vs.Add(new TVar(o)); } }
            // Only code and count are copied; desc and discount are dropped.
            if (codes != null) { foreach (TSelCode c in codes) { cds.Add(new TSelCode(c.code, c.count)); } }

            // given journal
            UdilJournal jrn = new UdilJournal();
            // journal must not be null, unlike vars and codes, which may be null and give empty
            // lists.
            foreach (UdilJournalList tl in journal.lists) { jrn.lists.Add(new UdilJournalList(tl)); }

            // Erase old contents first
            ude.codes.Clear();
            ude.vars.Clear();
            // Fresh copies are assigned so the caller's lists can change later without touching
            // the saved state.
            ude.codes = cds;
            ude.vars = vs;
            ude.journal = jrn;
            return true;
        }

        /** 
         * 
         * @param method
         * @param vars
         * @param codes
         * @param journal
         * @return true on success
         */
        public bool GetJournal(string method, out List<TVar> vars, out List<TSelCode> codes, out UdilJournal journal)
        {
            List<TVar> vs = new List<TVar>();
            List<TSelCode> cds = new List<TSelCode>();
            UdilJournal jrn = new UdilJournal();
            vars = null;
            codes = null;
            journal = null;

            // A missing method leaves all outputs null and returns false.
            UdilEntry ude = FindMethod(method, false);
            if (ude == null) { return false; }
            // deep copy memory: release 'logged' status
            foreach (TVar tv in ude.vars) { vs.Add(new TVar(tv)); }
            foreach (TSelCode tc in ude.codes) { cds.Add(new TSelCode(tc.code, tc.count)); }
            // Assumes the entry journal is not null; an entry never saved through SaveJournal may
            // throw here.
            foreach (UdilJournalList tl in ude.journal.lists) { jrn.lists.Add(new UdilJournalList(tl)); }
            vars = vs;
            codes = cds;
            journal = jrn;
            return true;
        }

        /** 
         * 
         * @param method
         * @return a copy of the journal, null if method not found
         */
        public UdilJournal GetJournal(string method)
        {
            UdilJournal jrn = new UdilJournal();
            UdilEntry ude = FindMethod(method, false);
            if (ude == null) { return null; }
            foreach (UdilJournalList tl in ude.journal.lists) { jrn.lists.Add(new UdilJournalList(tl)); }
            return jrn;
        }

        /** 
         * Removes all udil entries
         */
        public void EraseUdilMembers()
        {
            udils.Clear();
        }

        /** 
         * Removes the method node inside
         * @param method method to removes
         */
        public void EraseUdilMethod(string method)
        {
            UdilEntry ude = FindMethod(method, false);
            if (ude != null)
            {
                udils.Remove(ude);
            }
        }

        public bool IsExec(string method)
        {
            UdilEntry ude = FindMethod(method, false);    // do not create even if not present
            if (ude == null)
            {
                return false;
            }
            // An entry counts as executed when it has history, variables or codes; a null history
            // also counts as executed.
            return (ude.history != string.Empty) || (ude.vars.Count > 0) || (ude.codes.Count > 0);
        }
    }
}

/*
 * Holds a serializable tree model and a small date helper. A Folder holds lists of Component,
 * ItemCodeList and UserCodeList entries. A Component nests sub-components and inherits a list of
 * UdilEntry records from UdilParent, and each record holds TVar and TSelCode lists. DataContract
 * with IsReference = true lets the serializer keep shared and circular references, such as a
 * component's parent link back to its container. The Duplicate methods form a chain:
 * Folder.Duplicate copies components recursively and points each copy's parent at its new owner,
 * while the flat classes use member-wise copies. GenDate converts between eight-digit yyyyMMdd
 * numbers or strings, dd/MM/yyyy text and DateTime.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using alritixBase;
using System.Runtime.Serialization;
using selriLia;

namespace VelbeTro
{
    [DataContract(IsReference = true)]
    public class CanLine
    {
        [DataMember] public Int32 In;
        /// <summary>
        /// Sized to three to match the three flags the constructor takes. Index 0 holds q1 and
        /// index 2 holds q3.
        /// </summary>
        [DataMember] public Boolean[] questions = new Boolean[3];

        public CanLine(Boolean q1, Boolean q2, Boolean q3, Int32 _In)
        {
            questions[0] = q1;
            questions[1] = q2;
            questions[2] = q3;
            In = _In;
        }
    }

    class GenDate
    {
        /// <summary>
        /// Builds an eight-digit yyyyMMdd string from the local clock. Zero-padding keeps month and
        /// day at two digits, so these strings sort in date order and parse back through Date_S_DT.
        /// </summary>
        public static String ToDay()
        {
            DateTime cur = DateTime.Now;
            return String.Format("{0:0000}{1:00}{2:00}", cur.Year, cur.Month, cur.Day);
        }

        /// <summary>
        /// Converts a yyyyMMdd number to dd/MM/yyyy text by cutting its decimal string at the fixed
        /// offsets 0-4, 4-6 and 6-8. A value with fewer than eight digits returns an empty string
        /// instead of reaching Substring, and any digits after the eighth are ignored.
        /// </summary>
        public static String Date_S_V(long dt)
        {
            String wrk = dt.ToString();
            if (wrk.Length < 8) return "";
            Int32 y = Convert.ToInt32(wrk.Substring(0, 4));
            Int32 m = Convert.ToInt32(wrk.Substring(4, 2));
            Int32 d = Convert.ToInt32(wrk.Substring(6, 2));
            return String.Format("{0:00}/{1:00}/{2:0000}", d, m, y);
        }

        /// <summary>
        /// Passes the number's decimal text to the string overload, so the same offsets and
        /// exceptions apply.
        /// </summary>
        public static DateTime Date_S_DT(long dt)
        {
            return Date_S_DT(dt.ToString());
        }

        /// <summary>
        /// Splits s at the same fixed offsets as Date_S_V and builds a DateTime at midnight. A
        /// string shorter than eight characters makes Substring throw ArgumentOutOfRangeException.
        /// A month or day out of range makes the DateTime constructor throw.
        /// </summary>
        public static DateTime Date_S_DT(String s)
        {
            Int32 y = Convert.ToInt32(s.Substring(0, 4));
            Int32 m = Convert.ToInt32(s.Substring(4, 2));
            Int32 d = Convert.ToInt32(s.Substring(6, 2));
            return new DateTime(y, m, d);
        }

        /// <summary>
        /// Parses the text with Convert.ToDateTime, which follows the current culture, and returns
        /// the yyyyMMdd form that Date_S_DT reads. Text that cannot be parsed throws
        /// FormatException.
        /// </summary>
        public static String Date_V_S(String p)
        {
            DateTime wrk = new DateTime();
            wrk = Convert.ToDateTime(p);
            return String.Format("{0:0000}{1:00}{2:00}", wrk.Year, wrk.Month, wrk.Day);
        }

        public static String GetCurrTime()
        {
            // The result uses a 24-hour clock, because DateTime.Hour runs from 0 to 23.
            DateTime cur = DateTime.Now;
            return String.Format("{0:00}:{1:00}:{2:00}", cur.Hour, cur.Minute, cur.Second);
        }

        /// <summary>
        /// Reports whether p parses as a date under the current culture, without throwing. Callers
        /// can use it to check text before passing it to Date_V_S, which throws on failure.
        /// </summary>
        public static Boolean CheckDateVis(String p)
        {
            DateTime wrk;
            return DateTime.TryParse(p, out wrk);
        }
    }

    [DataContract(IsReference = true)]
    public class Discount
    {
        [DataMember] public String dis_code;
        [DataMember] public String dis_desc { set; get; }
        [DataMember] public Single[] dis_down;
        [DataMember] public Single[] dis_up;
        [DataMember] public Single dis_charge;
        [DataMember] public Boolean dis_visible;
        [DataMember] public Boolean dis_user;

        /// <summary>
        /// Both percentage arrays get four slots, the same count as DIS_PERC_COLS in selriLia.
        /// dis_charge starts at 0.
        /// </summary>
        public Discount(String code, String desc, Boolean visible, Boolean user)
        {
            dis_up = new Single[4];
            dis_down = new Single[4];
            dis_code = code;
            dis_desc = desc;
            dis_visible = visible;
            dis_user = user;
        }

        /// <summary>
        /// The empty code marks the placeholder that IsNone detects. By default the placeholder is
        /// visible and not user-defined.
        /// </summary>
        public Discount()
        {
            dis_up = new Single[4];
            dis_down = new Single[4];
            dis_code = "";
            dis_desc = "";
            dis_visible = true;
            dis_user = false;
        }

        /// <summary>
        /// Returns true for the empty code that the parameterless constructor assigns.
        /// </summary>
        public Boolean IsNone()
        {
            return dis_code == String.Empty;
        }
    }

    [DataContract(IsReference = true)]
    public class UdilParent
    {
        [DataMember] public List<UdilEntry> udils;

        /// <summary>
        /// Each instance gets its own empty list, so subclasses such as Component start with no
        /// entries.
        /// </summary>
        public UdilParent()
        {
            udils = new List<UdilEntry>();
        }
    }

    [DataContract(IsReference = true)]
    public class Component : UdilParent
    {
        [DataMember] public String com_reference { set; get; }
        [DataMember] public String com_name { set; get; }
        [DataMember] public String com_fam_step_code { set; get; }
        [DataMember] public DiscountMode com_charge_type;
        [DataMember] public Single com_extra_charge;
        [DataMember] public Single com_total_charge;
        [DataMember] public Int64 com_id;
        [DataMember] public Int16 com_w_type;
        [DataMember] public Int16 com_w_k;
        [DataMember] public Boolean com_reserve;
        [DataMember] public Object parent;
        [DataMember] public List<Component> subComponents;

        /// <summary>
        /// Sets the defaults com_w_k 100, com_w_type 1 and charge type DisSellTab. The base
        /// UdilParent constructor runs first and creates udils.
        /// </summary>
        public Component()
        {
            com_w_k = 100;
            com_w_type = 1;
            subComponents = new List<Component>();
            com_charge_type = DiscountMode.DisSellTab;
        }

        /// <summary>
        /// MemberwiseClone copies the scalar fields and the parent reference. Both lists are then
        /// replaced so the copy shares no list with the original. Each UdilEntry is copied through
        /// its copy constructor, and each sub-component is duplicated recursively and re-parented
        /// to the new component. The top-level copy keeps the original's parent, and
        /// Folder.Duplicate overwrites that for its own components.
        /// </summary>
        public Component Duplicate()
        {
            Component result = (Component)this.MemberwiseClone();
            result.udils = new List<UdilEntry>();
            foreach (UdilEntry entry in udils)
                result.udils.Add(new UdilEntry(entry));
            result.subComponents = new List<Component>();
            foreach (Component sub in subComponents)
            {
                Component New = sub.Duplicate();
                New.parent = result;
                result.subComponents.Add(New);
            }
            return result;
        }

        /// <summary>
        /// Adds the parent's name in front only when the parent's runtime type is exactly
        /// Component, giving "Parent - Child". A Folder parent, or a parent of a subclass of
        /// Component, yields only com_name. A null parent makes GetType throw.
        /// </summary>
        public String FullName()
        {
            if (parent.GetType() == typeof(Component))
            {
                Component wrk = (Component)parent;
                return String.Format("{0} - {1}", wrk.com_name, com_name);
            }
            else
                return com_name;
        }
    }

    [DataContract(IsReference = true)]
    public class OtherComp
    {
        [DataMember] public String ocp_name;
        [DataMember] public String ocp_mark;
        [DataMember] public Int64 ocp_w_diss;
        [DataMember] public Int16 ocp_w_type;
        [DataMember] public Int16 ocp_w_k;
        [DataMember] public Int16 ocp_frameId;

        /// <summary>
        /// A shallow copy is enough because every field is a string or a number.
        /// </summary>
        public OtherComp Duplicate()
        {
            return (OtherComp)this.MemberwiseClone();
        }
    }

    [DataContract(IsReference = true)]
    public class ItemCodeList
    {
        [DataMember] public String icl_itm_code;
        [DataMember] public Int64 icl_date;
        [DataMember] public Int32 icl_quantity;
        [DataMember] public DiscountMode icl_charge_type;
        [DataMember] public Single icl_extra_charge;
        [DataMember] public Single icl_total_charge;

        /// <summary>
        /// A member-wise copy gives an independent entry, since all fields are strings, numbers or
        /// an enum.
        /// </summary>
        public ItemCodeList Duplicate()
        {
            return (ItemCodeList)this.MemberwiseClone();
        }

        /// <summary>
        /// Returns constant results: these entries never report as movable, and GetNodeImage below
        /// ignores open.
        /// </summary>
        public Boolean CanMove()
        {
            return false;
        }

        public NodeImage GetNodeImage(Boolean open)
        {
            return NodeImage.ITEM_NODE_CLOSE;
        }
    }

    [DataContract(IsReference = true)]
    public class UserProd
    {
        [DataMember] public string upr_code { set; get; }
        [DataMember] public string upr_desc { set; get; }
        [DataMember] public string upr_discountCat { set; get; }
        [DataMember] public string upr_discountDesc { set; get; }
        
        public Boolean IsNone()
        {
            return upr_code == String.Empty;
        }
    }

    [DataContract(IsReference = true)]
    public class UserCodeList
    {
        [DataMember] public String ucl_code { set; get; }
        [DataMember] public String ucl_desc { set; get; }
        [DataMember] public String ucl_prod_code { set; get; }
        [DataMember] public String ucl_prod_discountCat { set; get; }
        [DataMember] public Int16 ucl_quantity;
        [DataMember] public DiscountMode ucl_charge_type;
        [DataMember] public Single ucl_extra_charge;
        [DataMember] public Single ucl_total_charge;
        [DataMember] public Double ucl_price_eu { set; get; }

        public UserCodeList()
        {
        }

        /// <summary>
        /// A member-wise copy is enough: the fields, and the backing fields of the auto-properties,
        /// are strings, numbers or an enum.
        /// </summary>
        public UserCodeList Duplicate()
        {
            return (UserCodeList)this.MemberwiseClone();
        }

        public Boolean CanMove()
        {
            return false;
        }

        /// <summary>
        /// For example, code "A1", description "x" and quantity 3 give "[A1] x (3)". A null code or
        /// description prints as empty.
        /// </summary>
        public override String ToString()
        {
            return String.Format("[{0}] {1} ({2})", ucl_code, ucl_desc, ucl_quantity);
        }

        public NodeImage GetNodeImage(Boolean open)
        {
            return NodeImage.USER_NODE_CLOSE;
        }
    }

    [DataContract(IsReference = true)]
    public class UdilEntry
    {
        [DataMember] public Int64 ude_id;
        [DataMember] public String ude_method_name;
        [DataMember] public Int64 ude_exec_date;
        [DataMember] public String history;
        [DataMember] public List<TVar> vars;
        [DataMember] public List<TSelCode> codes;
        [DataMember] public UdilJournal journal;

        /// <summary>
        /// Creates all three collections here and sets history to an empty string, so none of them
        /// is null on a new entry.
        /// </summary>
        public UdilEntry()
        {
            vars = new List<TVar>();
            codes = new List<TSelCode>();
            journal = new UdilJournal();
            history = "";
        }

        /// <summary>
        /// Used by Component.Duplicate. Copies the scalar fields and history, then fills new lists
        /// with copies of each TVar and TSelCode made through their own copy constructors, so
        /// changes to the copy's lists do not reach src.
        /// </summary>
        public UdilEntry(UdilEntry src)
        {
            ude_id = src.ude_id;
            ude_method_name = src.ude_method_name;
            ude_exec_date = src.ude_exec_date;
            vars = new List<TVar>();
            codes = new List<TSelCode>();
            history = src.history;
            foreach (TVar var in src.vars)
                vars.Add(new TVar(var));
            foreach (TSelCode code in src.codes)
                codes.Add(new TSelCode(code));
        }
    }

    [DataContract(IsReference = true)]
    public class Folder
    {
        [DataMember] public String fol_name;
        [DataMember] public DiscountMode fol_charge_type;
        [DataMember] public Single fol_extra_charge;
        [DataMember] public Single fol_total_charge;
        [DataMember] public Int16 fol_open_node;
        [DataMember] public RepFlag fol_rep_flags;
        [DataMember] public List<Component> components;
        [DataMember] public List<ItemCodeList> itemcodes;
        [DataMember] public List<UserCodeList> usercodes;

        public override String ToString()
        {
            return fol_name;
        }

        /// <summary>
        /// Starts with three empty child lists and fol_rep_flags set to repOn.
        /// </summary>
        public Folder()
        {
            components = new List<Component>();
            itemcodes = new List<ItemCodeList>();
            usercodes = new List<UserCodeList>();
            fol_rep_flags = RepFlag.repOn;
        }

        /// <summary>
        /// Makes a deep copy. Components are duplicated recursively and re-parented to the new
        /// folder, so FullName on a copied top-level component finds a Folder parent and returns
        /// only its own name. Item-code and user-code entries are copied member-wise.
        /// </summary>
        public Folder Duplicate()
        {
            Folder result = (Folder)this.MemberwiseClone();
            result.components = new List<Component>();
            result.itemcodes = new List<ItemCodeList>();
            result.usercodes = new List<UserCodeList>();
            foreach (Component c in components)
            {
                Component New = c.Duplicate();
                New.parent = result;
                result.components.Add(New);
            }
            foreach (ItemCodeList c in itemcodes)
                result.itemcodes.Add(c.Duplicate());
            foreach (UserCodeList c in usercodes)
                result.usercodes.Add(c.Duplicate());
            return result;
        }
    }
}

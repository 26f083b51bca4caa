/*
 * Declares record shapes whose field-name prefixes match the VelbeTro model classes (dis_, com_,
 * ocp_, icl_, ucl_, ude_, fol_, upr_), plus shapes for customers, offers, phones, projects and
 * plant nodes. Most classes have only private fields and declare no constructors or methods that
 * read or write them. Only plantnode and userprod expose public fields. The one shared value,
 * DIS_PERC_COLS, sizes the percentage arrays in discount and localdis.
 */
using System;
using alritixBase;
using System.Data.Common;
using System.Data.OleDb;
using VelbeTro;

namespace selriLia
{
    class dbCliDef
    {
        /// <summary>
        /// Sets the width of every down and up percentage array in this file. VelbeTro.Discount
        /// allocates the same count, 4, as a literal, so keeping the two equal means changing both.
        /// </summary>
        public const Int32 DIS_PERC_COLS = 4;
    }

    class cli_version
    {
        String cli_ver_version;
        String cli_ver_userkey;
        String cli_ver_company;
        String cli_ver_address;
        String cli_ver_depart;
        String cli_ver_chief_name;
        Int64 cli_ver_last_code;
        Int16 cli_ver_warn_mb;
        Int16 cli_ver_stop_mb;
        Int64 cli_ver_install_date;
        String cli_ver_key;
        Int16 cli_ver_key_ins_fail;
        Int64 cli_ver_id_counter;
        String cli_ver_save_dir;
        String cli_ver_dummy;
    }

    class discount
    {
        String dis_code;
        String dis_desc;
        /// <summary>
        /// Both arrays are allocated with the object, with DIS_PERC_COLS slots that all start at 0.
        /// </summary>
        Single[] dis_down = new Single[dbCliDef.DIS_PERC_COLS];
        Single[] dis_up = new Single[dbCliDef.DIS_PERC_COLS];
        Single dis_charge;
        /// <summary>
        /// Stored here as Int16, while VelbeTro.Discount keeps dis_visible as a Boolean and adds
        /// dis_user.
        /// </summary>
        Int16 dis_visible;
        String dis_dummy;
    }

    class freetext
    {
        string txt_value;
        string txt_dummy;
    }

    class customer
    {
        String cus_code;
        String cus_name;
        String cus_fiscode;
        String cus_pariva;
        String cus_address;
        String cus_city;
        String cus_area;
        Int64 cus_zip;
        String cus_email;
        String cus_order_no;
        Int64 cus_order_flag;
        String cus_dummy;
    }

    class offer
    {
        String off_code;
        String off_desc;
        Int64 off_startdate;
        Int64 off_enddate;
        String off_creator;
        Int16 off_discount_type;
        Single off_total_discount;
        Int16 off_charge_type;
        Single off_extra_charge;
        Single off_total_charge;
        Single off_total_recharge;
        Int16 off_open_node;
        Int64 off_rep_flags;
        String off_order_num;
        Int64 off_order_flag;
        Int64 off_listdate;
        String off_dummy;
    }

    class phones
    {
        String pho_number;
        String pho_type;
        String pho_desc;
        String pho_dummy;
    }

    class localdis
    {
        /// <summary>
        /// Uses the same percentage-array layout and charge field as discount, without a code or
        /// description.
        /// </summary>
        Single[] loc_down = new Single[dbCliDef.DIS_PERC_COLS];
        Single[] loc_up = new Single[dbCliDef.DIS_PERC_COLS];
        Single loc_charge;
        String loc_dummy;
    }

    class project
    {
        String prj_name;
        Int16 prj_type;
        Int16 prj_charge_type;
        Single prj_extra_charge;
        Single prj_total_charge;
        Int16 prj_open_node;
        Int64 prj_id;
        Int64 prj_rep_flags;
        String prj_dummy;
    }

    /// <summary>
    /// Its fields are public, so other code can set them directly without a constructor.
    /// </summary>
    class plantnode
    {
        public String pln_code;
        public String pln_desc;
        public Int16 pln_type;
        public Int64 pln_startdate;
        public Int16 pln_ip;
        public Int16 pln_icc;
        public Int16 pln_in;
        public Int16 pln_charge_type;
        public Single pln_extra_charge;
        public Single pln_total_charge;
        public Int16 pln_open_node;
        public Int64 pln_id;
        public Int16 pln_sub_type;
        public Int64 pln_rep_flags;
        public Int16 pln_w_deploy;
        public Int16 pln_w_bar_incr;
        public Int32 pln_w_bar_calc_mode;
        public Int16 pln_verified;
        public Int32 pln_can_ser;
        public Boolean pln_mcc;
        public Double pln_mount_time_coeff;
        public Double pln_mount_extra_cost;
        public Double pln_mount_hour_rate;
    }

    /// <summary>
    /// Besides fields named as in VelbeTro.Component, this shape adds com_uf_pos, com_row and
    /// com_col. It stores charge type and reserve as Int16 rather than an enum and a Boolean, and
    /// has no com_reference.
    /// </summary>
    class component
    {
        String com_name;
        String com_fam_step_code;
        Int16 com_charge_type;
        Single com_extra_charge;
        Single com_total_charge;
        Int64 com_id;
        Int16 com_uf_pos;
        Int16 com_row;
        Int16 com_col;
        Int16 com_w_type;
        Int16 com_w_k;

        Int16 com_reserve;
        String com_dummy;
    }

    /// <summary>
    /// Matches VelbeTro.OtherComp field for field in names and types.
    /// </summary>
    class othercomp
    {
        String ocp_name;
        String ocp_mark;
        Int64 ocp_w_diss;
        Int16 ocp_w_type;
        Int16 ocp_w_k;
        Int16 ocp_frameId;
    }

    class fqblob
    {
        String fq_slice1;
    }

    /// <summary>
    /// icl_quantity is Int16 here but Int32 in VelbeTro.ItemCodeList, and the charge type is an
    /// Int16 rather than DiscountMode.
    /// </summary>
    class itemcodelist
    {
        String icl_itm_code;
        Int64 icl_date;
        Int16 icl_quantity;
        Int16 icl_charge_type;
        Single icl_extra_charge;
        Single icl_total_charge;
        String icl_dummy;
    }

    /// <summary>
    /// Holds only quantity and charge values; unlike VelbeTro.UserCodeList, it has no code,
    /// description or price.
    /// </summary>
    class usercodelist
    {
        Int16 ucl_quantity;
        Int16 ucl_charge_type;
        Single ucl_extra_charge;
        Single ucl_total_charge;
        String ucl_dummy;
    }
    
    /// <summary>
    /// Uses the same upr_code and upr_desc names as VelbeTro.UserProd, but as plain fields rather
    /// than properties, and without the discount category members.
    /// </summary>
    public class userprod
    {
        public string upr_code;
        public string upr_desc;
        public string upr_dummy;
    }

    class usercode
    {
        String usr_code;
        String usr_desc;
        Int64 usr_price_it;
        Single usr_price_eu;
        String usr_dummy;
    }

    /// <summary>
    /// Holds only the id, method name and execution date, without the history, variable, code and
    /// journal members of VelbeTro.UdilEntry.
    /// </summary>
    class udilentry
    {
        Int64 ude_id;
        String ude_method_name;
        Int64 ude_exec_date;
        String ude_dummy;
    }

    class journal1
    {
        String jou_slice1;
    }

    /// <summary>
    /// fol_rep_flags is an Int64 here, while VelbeTro.Folder keeps a RepFlag, and this shape has no
    /// child lists.
    /// </summary>
    class folder
    {
        String fol_name;
        Int16 fol_charge_type;
        Single fol_extra_charge;
        Single fol_total_charge;
        Int16 fol_open_node;
        Int64 fol_rep_flags;
        String fol_dummy;
    }
}

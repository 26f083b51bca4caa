/*
 * Reads a text file into records of circuit marking and active power, then labels drawing blocks
 * with that power. loadData splits the file into blocks that each start at an .ECOL line and keeps
 * the MARCATURA, CAV_SIGLA and POT_ATTIVA values of each block. execute walks the given entities
 * and reads the CIRC_NUM attribute of each matching block. It looks up the power for that marking
 * and inserts a label block at the same point, with the value in its C_P attribute.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;

namespace soltaRa
{
    /// <summary>
    /// One parsed block of the file. cav_sigla_exist is true when any CAV_SIGLA= line appeared in
    /// the block, whatever its value.
    /// </summary>
    class clPotAttiva_Record
    {
        public string marcatura = "";
        public string ecol = "";
        public bool   cav_sigla_exist;
        public string first_ecom = "";
        public string pot_attiva = "";

        public clPotAttiva_Record(string marc, string ecol, bool cavsig, string fecom, string pa)
        {
            this.marcatura = marc;
            this.ecol = ecol;
            this.cav_sigla_exist = cavsig;
            this.first_ecom = fecom;
            this.pot_attiva = pa;
        }
    }

    class clPotAttiva
    {
        private List<clPotAttiva_Record> m_loadedData;
        private string m_exeFolder = "";


        /// <summary>
        /// Compares marcatura exactly and keeps the last match, so a marking listed twice yields
        /// the later record's power. Returns an empty string when nothing matches.
        /// </summary>
        private string getPotAttivaFromData(string num)
        {
            string ret = "";

            foreach (clPotAttiva_Record r in m_loadedData)
                if (r.marcatura == num)
                    ret = r.pot_attiva;

            return ret;
        }

        private void loadData(string eluFileName)
        {
            string[] sa = File.ReadAllLines(eluFileName);
            string ecol = "";
            string marc = "";
            string ls = "";
            bool cav_sigla = false;
            string pot_attiva = "";

            m_loadedData = new List<clPotAttiva_Record>();

            foreach (string s in sa)
            {
                // A block is closed by the next .ECOL line or by an .END PRJD line, so data after
                // the last .ECOL is stored only if .END PRJD follows. Example: ".ECOL L1" starts
                // block "L1".
                if ((s.Length > 6 && s.Substring(0, 6) == ".ECOL ") || (s.Length > 8 && s.Substring(0, 9) == ".END PRJD"))
                {
                    // pot_attiva is reset with the other fields, so a block without a POT_ATTIVA
                    // line is not stored.
                    if (ecol != "" && pot_attiva != "0" && pot_attiva != "")
                        m_loadedData.Add(new clPotAttiva_Record(marc, ecol, cav_sigla, ls, pot_attiva));

                    ecol = s.Substring(6);
                    marc = "";
                    ls = "";
                    cav_sigla = false;
                    pot_attiva = "";
                }

                // Prefix tests are case-sensitive and take the rest of the line unchanged, so
                // MARCATURA=Q1 gives "Q1". A later line with the same key in one block overwrites
                // the earlier value.
                if (s.Length > 10 && s.Substring(0, 10) == "MARCATURA=")
                    marc = s.Substring(10);

                if (s.Length > 10 && s.Substring(0, 10) == "CAV_SIGLA=")
                    cav_sigla = true;

                if (s.Length > 11 && s.Substring(0, 11) == "POT_ATTIVA=")
                    pot_attiva = s.Substring(11);

            }

        }

        /// <summary>
        /// Parses the file during construction, so a missing or unreadable file makes
        /// File.ReadAllLines throw here.
        /// </summary>
        public clPotAttiva(string eluFileName, string exeFolder)
        {
            loadData(eluFileName);
            m_exeFolder = exeFolder;
        }

        public void execute(SeldeVia.Document icadDoc, List<clEntityRef> ents)
        {
            SeldeVia.BlockInsert b = null;
            SeldeVia.BlockInsert bins = null;
            SeldeVia.Point pt;

            clUtility cu = new clUtility();

            string bname;
            string cnum;
            string pa;
            double x, y;

            // The label block path is lower-cased, and any bin or cad folder before blocchi is
            // dropped.
            string exe_folder = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\BLK_POT_ATTIVA.dwg");

            // Block names are upper-cased before the lookup, so lower-case names in the drawing
            // also match.
            List<string> l = new List<string>(new string[] {"IMT", "IM", "IMTD", "IMD", "ID", "IME", 
                                                            "IMTE", "LINEAEME", "IS", "IMTS", "ISX", "INX" });

            foreach (clEntityRef r in ents)
            {
                b = new SeldeVia.BlockInsert(r.Entity);
                bname = b.Name.ToUpper();

                if (l.Contains(bname))
                {
                    cnum = cu.getAttributeValueInBlock(b, "CIRC_NUM");
                    pa = getPotAttivaFromData(cnum);

                    if (pa != "")
                    {
                        x = b.InsertionPoint.x;
                        y = b.InsertionPoint.y;
                        pt = icadDoc.Library.CreatePoint(x, y);
                        // Inserted at unit scale with no rotation, which puts the label on the
                        // source block's insertion point.
                        bins = icadDoc.ModelSpace.InsertBlock(pt, exe_folder, 1.0, 1.0, 1.0, 0.0);
                        cu.setAttributeInBlock(bins, "C_P", pa);

                        pa = "";
                    }
                }
            }
        }
    }
}

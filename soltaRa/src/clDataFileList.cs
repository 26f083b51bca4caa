/*
 * Classifies a list of file names by sheet type and answers lookups on that classification.
 * setDataFileList must run first: it reads each ListBox entry, takes the type from the extension
 * or, for selected drawings, from the drawing itself, and appends the pair to m_files.
 * getTypeByFileName and IsFirstFileByType then search m_files by lowercased name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using SeldeVia;

namespace soltaRa
{
    public class clDataFileList
    {
        /// <summary>
        /// Entries are appended without clearing, and IsFirstFileByType relies on their insertion
        /// order.
        /// </summary>
        private List<clFileInfos> m_files = new List<clFileInfos>();

        public void setDataFileList(ListBox lst, string additionalFolder,SeldeVia.Application objcad)
        {
            string nome, estensione;
            SheetManagerType fileType;

            // determina le caratteristiche del file
            for (int i = 0; i < lst.Items.Count; i++)
            {
                nome = lst.Items[i].ToString().Trim().ToLower();
                fileType = SheetManagerType.Null;
                estensione = Path.GetExtension(nome); ;
                // Exactly ".elu" gives Elu, while a longer extension starting with ".elu" (such as
                // ".elu3") gives EluN; other extensions and unselected drawings stay Null.
                if (estensione == ".elu")
                    fileType = SheetManagerType.Elu;
                else if (estensione.Length >= 4 && estensione.Substring(0, 4) == ".elu")
                    fileType = SheetManagerType.EluN;
                else if (estensione == ".mtu")
                    fileType = SheetManagerType.Mtu;
                else if (estensione == ".mtb")
                    fileType = SheetManagerType.Mtb;
                else if (estensione == ".knx")
                    fileType = SheetManagerType.Knx;
                else if (estensione == ".dwg")
                    if (lst.SelectedIndices.Contains(i))
                    {
                        // Only selected drawings get the folder prefix, so lookups for them must
                        // pass the folder-qualified name.
                        nome = additionalFolder.ToLower() + "\\" + nome;
                        // A drawing that can't be read keeps the Null type; its conversion reports it.
                        try
                        {
                            objcad.Documents.Open(additionalFolder + "\\" + lst.Items[i].ToString().Trim());
                            // The stored type comes from the drawing's USERI5 integer variable.
                            fileType = (SheetManagerType)(int)objcad.ActiveDocument.GetVariable("USERI5");
                        }
                        catch { }
                        objcad.Documents.CloseAll();
                    }
                        
                m_files.Add(new clFileInfos() { FileName = nome, FileType = fileType });
            }

        }

        public SheetManagerType getTypeByFileName(string fileName)
        {
            SheetManagerType rit = SheetManagerType.Null;
            string l_fileName = fileName.ToLower();

            foreach (clFileInfos f in m_files)
            {
                if (f.FileName == l_fileName)
                {
                    rit = f.FileType;
                    break;
                }
            }

            return rit;
        }

        /// <summary>
        /// Returns true only when fileName comes before any other entry of its type. With a.elu
        /// then b.elu, both Elu, a.elu gives true and b.elu false, since count is already 1 when
        /// b.elu is reached. A name not in the list gives false.
        /// </summary>
        public bool IsFirstFileByType(string fileName, bool EluUasElu)
        {
            bool rit = false;
            int count = 0;
            string l_fileName = fileName.ToLower();
            SheetManagerType fType = getTypeByFileName(fileName);

            // Only the queried file is mapped: an EluU file compares as Elu, while list entries
            // stored as EluU still count as EluU.
            if (EluUasElu && fType == SheetManagerType.EluU)            
                fType = SheetManagerType.Elu;

            foreach (clFileInfos f in m_files)
            {

                if (f.FileName == l_fileName && count == 0)
                {
                    rit = true;
                    break;
                }

                if (f.FileType == fType) count++;
            }
            return rit;

        }

        

    }
}

/*
 * Developer tools that turn data files into other text formats. ConvertXlsxToParialResx takes the
 * key/value strings that clUtility reads from the spreadsheet and writes them as resx data entries
 * to a side file. ConvertSchneiderFileToXML reads a dot-prefixed line format and writes XML line
 * by line. Dot lines open or close elements, key=value lines become attributes, and each new
 * element closes the previous tag with a leading '>'.
 */
using System;
using System.Collections.Generic;
using System.Text;
using soltaRa;
using System.IO;

using System.Windows.Forms;
using System.Linq;

namespace soltaRa
{

    public class clDevUtilities
    {
        //un dizionario che conterrà le stringhe prese dall'lxls files
        Dictionary<string, string> m_XlsxStrings;




        public void ConvertXlsxToParialResx()
        {

            clUtility myClass = new clUtility();
            StreamWriter sw;
            string testo = "";
            string testofile = "  <data name=\"{0}\" xml:space=\"preserve\">\r\n    <value>{1}</value>\r\n  </data>\r\n";

            m_XlsxStrings = myClass.GetResourceStrings();

            // The output goes next to the spreadsheet, named as its path plus ".resxP", and
            // overwrites any earlier file.
            sw = new StreamWriter(myClass.GetXlsxPath() + ".resxP", false, System.Text.Encoding.UTF8);

            foreach (System.Collections.Generic.KeyValuePair<string, string> a in m_XlsxStrings)
            {
                // Only '&' is escaped in values, and keys go in as they stand; entries with an
                // empty key are left out.
                string valore = a.Value.Replace("&", "&amp;");
                if (a.Key != "")
                    testo += string.Format(testofile, a.Key, valore);
            }




            sw.Write(testo);
            sw.Close();

            MessageBox.Show( "Provedura conclusa.\n E' stato creato il file di risorse :\n\n" + myClass.GetXlsxPath() +
                             ".resxP" + "\n\nE' ora necessario copiare il contenuto di questo file nel file di risorse della lingua");

        }

        public void ConvertSchneiderFileToXML(string fname,string fnameXml)
        {
            string wStr, wStr2;
            int ix, ix2;
            string attr;
            int conta = 0;
            string endCode;

            //-- Open Read and Write Files
            StreamReader inputFile = new StreamReader(fname, System.Text.Encoding.UTF8);
            StreamWriter outputFile = new StreamWriter(fnameXml, false, System.Text.Encoding.UTF8);

            outputFile.WriteLine("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");

            //-- loop for each line and scring Write Files
            while (inputFile.Peek() >= 0)
            {


                wStr = "";
                wStr2 = inputFile.ReadLine();
                wStr2 = wStr2.TrimStart();
                //-- start with "."
                if (wStr2.Length > 0 && wStr2.Substring(0, 1) == ".")
                {

                    wStr = "<";

                    //---------------------------------------------------------------
                    //-- end
                    if (wStr2.Contains(".END "))
                    {

                        // For .END lines, the element name runs from index 5, just past ".END ",
                        // to the next space or the line end. For example, ".END ITEM extra" gives
                        // ix2 9 and endCode "item", which is written as "</item".
                        ix = wStr2.IndexOf(' ');
                        ix2 = wStr2.IndexOf(' ', ix + 1);

                        if (ix2 > -1)
                        {
                            attr = wStr2.Substring(ix2 + 1);
                        }
                        else
                        {
                            ix2 = wStr2.Length;
                            attr = "";
                        }

                        wStr += "/";

                        //----> Code
                        endCode = wStr2.Substring(5, ix2 - 5).ToLower();
                        wStr += endCode;


                    } //-- end

                    //---------------------------------------------------------------
                    //-- no end
                    else
                    {

                        ix = wStr2.IndexOf(' ');

                        if (ix > -1)
                        {
                            attr = wStr2.Substring(ix + 1);
                        }
                        else
                        {
                            ix = wStr2.Length;
                            attr = "";
                        }

                        // Without attribute text, ix points at the last character, so Substring(1,
                        // ix) takes the whole name: ".ITEM" gives ix 4 and "ITEM". With text, the
                        // part taken ends with the separating space.
                        if (attr == "") { ix = wStr2.Length - 1; }

                        //----> Attribute
                        attr = attr.Replace("&", "&amp;");
                        // '&' is replaced first so that the ampersands of the entities added after
                        // it are not escaped again.
                        attr = attr.Replace("\"", "&quot;");
                        attr = attr.Replace("<", "&lt;");
                        attr = attr.Replace(">", "&gt;");

                        // For example, ".ITEM Foo bar" writes <item  description="Foo bar" and
                        // leaves the tag open for the attribute lines that follow.
                        wStr = wStr + wStr2.Substring(1, ix).ToLower() + " description=\"" + attr + "\"";

                    } // ——> no end

                    // A leading '>' closes the previous line's open tag. conta counts every line
                    // read, blank ones included, so only an element on the very first line is
                    // written without it.
                    if (conta > 0) { wStr = ">" + wStr; }

                    //-- do not start with "."
                }
                else
                {

                    // A line with '=' becomes name="value" with the value escaped; a line without
                    // '=' is written as an empty line.
                    ix = wStr2.IndexOf('=');

                    if (ix > -1)
                    {
                        string attrCls = wStr2.Substring(0, ix + 1);
                        attr = wStr2.Substring(ix + 1);
                        attr = attr.Replace("&", "&amp;");
                        attr = attr.Replace("\"", "&quot;");
                        attr = attr.Replace("<", "&lt;");
                        attr = attr.Replace(">", "&gt;");

                        wStr = attrCls + "\"" + attr + "\"";

                    }

                }

                outputFile.WriteLine(wStr);
                conta++;

            }

            //-- close last tag
            outputFile.WriteLine(">");

            inputFile.Close();
            outputFile.Close();



        }






    }



    



}

/*
 * Lets the user pick DWG drawings from one folder and set their order before PDF generation. The
 * constructor lists every *.dwg file in the given folder. The up and down buttons move one
 * selected entry by one place. The PDF button copies the selected paths, in list order, into the
 * public dwgsList and closes the form. The caller reads dwgsList after the form closes, and it
 * stays empty if the form is closed with the close button.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace soltaRa
{
    public partial class FormDWGtoPDF : Form
    {
        string m_searchFolder;
        bool m_onlyOnePDF, m_colorPDF;
        public List<string> dwgsList = new List<string>();

        FormDWGtoPDF()
        {
        }

        private void fillDwgFile()
        {
            // Searches only the top level of the folder, not its subfolders, and lists full paths
            // in the order the file system returns them.
            string[] files = System.IO.Directory.GetFiles(m_searchFolder, "*.dwg");

            foreach (string s in files)
                listDwgFiles.Items.Add(s);

        }

        /// <summary>
        /// InitializeComponent must run before the text box and the list are used, so the fields
        /// are set first and the list is filled last.
        /// </summary>
        public FormDWGtoPDF(string searchFolder, bool onePDF, bool colorPDF)
        {
            m_onlyOnePDF = onePDF;
            m_colorPDF = colorPDF;
            m_searchFolder = searchFolder;
            InitializeComponent();
            textSearchFolder.Text = m_searchFolder;
            fillDwgFile();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        private void buttonUp_Click(object sender, EventArgs e)
        {
            string s;
            int i;

            clUtility u = new clUtility();

            if (listDwgFiles.SelectedItems.Count == 1)
            {
                i = listDwgFiles.SelectedIndex;

                // Index 0 is already first, so nothing moves there. Example: the item at index 3
                // is removed, inserted again at 2 and selected there.
                if (i > 0)
                {
                    s = listDwgFiles.SelectedItem.ToString();
                    listDwgFiles.Items.RemoveAt(i);
                    listDwgFiles.Items.Insert(i - 1, s);
                    // Removing the item drops its selection, so it is selected again at its new
                    // index and the button can be clicked repeatedly.
                    listDwgFiles.SelectedIndex = i - 1;
                }
            }
            else if (listDwgFiles.SelectedItems.Count > 1)
                MessageBox.Show(u.GetResourceString("MoveElement"));
        }

        private void buttonDown_Click(object sender, EventArgs e)
        {
            string s;
            int i;

            clUtility u = new clUtility();

            if (listDwgFiles.SelectedItems.Count == 1)
            {

                i = listDwgFiles.SelectedIndex;

                if (i < (listDwgFiles.Items.Count - 1))
                {
                    s = listDwgFiles.SelectedItem.ToString();
                    listDwgFiles.Items.RemoveAt(i);
                    listDwgFiles.Items.Insert(i + 1, s);
                    listDwgFiles.SelectedIndex = i + 1;
                }
            }
            else if (listDwgFiles.SelectedItems.Count > 1)
                MessageBox.Show(u.GetResourceString("MoveElement"));

        }

        private void buttonPDf_Click(object sender, EventArgs e)
        {
            string s;

            // SelectedIndices holds positions in ascending order, so the order set with the move
            // buttons becomes the conversion order.
            foreach(int i in listDwgFiles.SelectedIndices)
            {
                s = listDwgFiles.Items[i].ToString();

                dwgsList.Add(s);
            }

            this.Close();
        }

        private void FormDWGtoPDF_Load(object sender, EventArgs e)
        {
            clUtility u = new clUtility();
            // Replaces the designer texts with localized strings. The title and the PDF button
            // share one key.
            this.Text = u.GetResourceString("MakePDF");

            label1.Text = u.GetResourceString("SearchPath");
            buttonDown.Text = u.GetResourceString("MoveDown");
            buttonUp.Text = u.GetResourceString("MoveUp");
            buttonPDF.Text = u.GetResourceString("MakePDF");
            buttonClose.Text = u.GetResourceString("Close");
        }
    }
}

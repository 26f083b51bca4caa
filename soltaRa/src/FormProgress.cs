/*
 * A progress window with setters for its label, its status text and its bar. Set the maximum
 * before the value, because the bar rejects values above its maximum.
 */
using System.Windows.Forms;

namespace soltaRa
{
    public partial class FormProgress : Form
    {
        public FormProgress()
        {
            clUtility u = new clUtility();
            InitializeComponent();
            this.Text = u.GetResourceString("Processing");
        }


        public void setLabel(string str)
        {
            label1.Text = str;
        }

        public void setText(string str)
        {
            textBox1.Text = str;
        }

        public void setProgress(int i)
        {
            progressBar1.Value = i;
        }

        public void setProgressMax(int i)
        {
            progressBar1.Maximum = i;
        }
    }

}

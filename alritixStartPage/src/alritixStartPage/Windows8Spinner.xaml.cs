using System.Windows;
using System.Windows.Controls;

namespace alritixStartPage
{
    /// <summary>
    /// Interaction logic for Windows8Spinner.xaml
    /// </summary>
    public partial class Windows8Spinner : UserControl
    {
        /// <summary>
        /// The spinner's look and animation are defined entirely in its XAML.
        /// </summary>
        public Windows8Spinner()
        {
            InitializeComponent();
        }
    }
}

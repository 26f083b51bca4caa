/*
 * Runs a start-page window that launches an external executable and shows remote content cards.
 * The constructor fills RecentProjects from per-user registry values before the components are
 * initialized. Card lists are fetched only when their tab is selected and the matching property is
 * still null. GetItemsListAsync downloads and parses a JSON array for each list, and each property
 * setter raises PropertyChanged so the bound view refreshes. The new and open buttons pass a
 * switch or a file path to startAlriTix, and the window closes only when the launch did not throw.
 * LinearConversion is a binding converter that applies a linear mapping and its inverse.
 */
using dalviVo;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Threading.Tasks;
using System.Web;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Navigation;

namespace alritixStartPage
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Backing fields for the card lists. A null value means the list has not been fetched, or
        /// that the last fetch returned null, and the tab handler tests for null before
        /// downloading.
        /// </summary>
        List<StartPageCardItem> tutorials;
        List<StartPageCardItem> technicalHelp;
        List<StartPageCardItem> documentation;
        List<StartPageCardItem> prescriptions;
        List<StartPageCardItem> software;
        List<StartPageCardItem> prm1;
        List<StartPageCardItem> prm2;
        List<StartPageCardItem> prm3;

        /// <summary>
        /// Downloads a JSON array from uri and turns each element into a StartPageCardItem, keeping
        /// only items that pass isValid. It returns null when the download or the parse fails, so
        /// the caller's null checks try again on a later tab selection. If an element lacks one of
        /// the four keys, the indexer yields null and ToString throws. The items collected up to
        /// that point are returned, or null if there are none. Example: three elements, where the
        /// second has a one-character title, give a list of two.
        /// </summary>
        public static async Task<List<StartPageCardItem>> GetItemsListAsync(string uri)
        {
            JsonNode? rootNode = null;
            List<StartPageCardItem> list = new List<StartPageCardItem>();

            // 1. DOWNLOAD SECTION
            try
            {
                using (var client = new System.Net.Http.HttpClient())
                {
                    // ConfigureAwait(false) lets the rest of this method run off the UI thread,
                    // which is fine because it touches no UI objects. The caller's own await still
                    // resumes on its original context.
                    string jsonRaw = await client.GetStringAsync(uri).ConfigureAwait(false);

                    // AllowTrailingCommas lets input such as [{...},] parse instead of throwing.
                    var options = new JsonDocumentOptions
                    {
                        AllowTrailingCommas = true
                    };

                    rootNode = JsonNode.Parse(jsonRaw, null, options);
                }
            }
            catch (Exception)
            {
                // Connection, HTTP or parse error -> returns null
                return null;
            }

            // 2. PARSING SECTION
            try
            {
                // AsArray throws when the root is not an array, and a root of JSON null throws
                // here too. Both cases reach the catch with an empty list, so the method returns
                // null.
                var jsonArray = rootNode.AsArray();

                foreach (var node in jsonArray)
                {
                    var startPageItem = new StartPageCardItem();
                    startPageItem.Title = node["title"].ToString();
                    startPageItem.Description = node["description"].ToString();
                    startPageItem.ImageLink = node["imageLink"].ToString();
                    startPageItem.NavigationLink = node["navigationLink"].ToString();

                    // An item that fails validation is skipped, and the loop carries on with the
                    // next element.
                    if (startPageItem.isValid()) { list.Add(startPageItem); }
                }

                return list;
            }
            catch (Exception)
            {
                // JSON structure error (e.g., invalid format).
                // Return what has already been parsed, or null if nothing was parsed.
                return list.Count > 0 ? list : null;
            }
        }

        /// <summary>
        /// The MRU list is built before InitializeComponent, so RecentProjects is already non-null
        /// when the components are set up. Empty entries are skipped, which leaves at most five
        /// paths in MRU0 to MRU4 order.
        /// </summary>
        public MainWindow()
        {
            recentProjects = new ObservableCollection<string>();
            foreach (var item in Registry.GetMRU())
                if (item != null && item != String.Empty)
                    recentProjects.Add(item);

            InitializeComponent();
        }

        private ObservableCollection<string> recentProjects;
        /// <summary>
        /// Raises PropertyChanged only when a different collection instance is assigned. Adds and
        /// removes inside the collection are reported by ObservableCollection itself.
        /// </summary>
        public ObservableCollection<string> RecentProjects
        {
            get { return recentProjects; }
            set
            {
                if (value != recentProjects)
                {
                    recentProjects = value;
                    NotifyPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Unlike RecentProjects, these setters raise PropertyChanged on every assignment,
        /// including when null is assigned after a failed fetch.
        /// </summary>
        public List<StartPageCardItem> Tutorials
        {
            get { return tutorials; }
            set {
                tutorials = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> TechnicalHelp
        {
            get { return technicalHelp; }
            set
            {
                technicalHelp = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> Documentation
        {
            get { return documentation; }
            set
            {
                documentation = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> Prescriptions
        {
            get { return prescriptions; }
            set
            {
                prescriptions = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> Software
        {
            get { return software; }
            set
            {
                software = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> PRM1
        {
            get { return prm1; }
            set
            {
                prm1 = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> PRM2
        {
            get { return prm2; }
            set
            {
                prm2 = value;
                NotifyPropertyChanged();
            }
        }

        public List<StartPageCardItem> PRM3
        {
            get { return prm3; }
            set
            {
                prm3 = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Each new-project handler passes a switch to startAlriTix and closes the start page only
        /// when starting the process did not throw.
        /// </summary>
        private void NewBTProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/bt"))
                this.Close();
        }

        private void NewHVACProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/hvac"))
                this.Close();
        }

        private void NewKNXProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/knx"))
                this.Close();
        }

        private void NewIcablingProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/icabling"))
                this.Close();
        }

        private void NewMTSM6ProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/mt"))
                this.Close();
        }

        private void NewMTAirSetProjectButton_Click(object sender, RoutedEventArgs e)
        {
            if (startAlriTix("/mtair"))
                this.Close();
        }

        /// <summary>
        /// Only a dialog confirmed with true goes on. startAlriTix wraps the chosen path in quotes,
        /// so a path containing spaces arrives as a single argument.
        /// </summary>
        private void OpenProjectButton_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog openFileDly = new OpenFileDialog();
            openFileDly.DefaultExt = ".elx;.emtx";
            openFileDly.Filter = "Progetto BT o MT|*.elx;*.emtx|Progetto BT|*.elx|Progetto MT|*.emtx";
            var result = openFileDly.ShowDialog(this);
            if (!result.HasValue || result != true) return;

            if (startAlriTix(openFileDly.FileName))
                this.Close();
        }

        /// <summary>
        /// Only absolute http, https or mailto URIs are handed to the shell, and any other URI is
        /// ignored. Handled is set in every case, which stops the event from routing any further.
        /// </summary>
        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            Uri uri = e.Uri;
            if (uri != null && uri.IsAbsoluteUri &&
                (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps || uri.Scheme == Uri.UriSchemeMailto))
            {
                ProcessStartHelper.StartProcessWithShellExecute(uri.AbsoluteUri);
            }
            e.Handled = true;
        }

        private void MinimizeButton_Click(object sender, RoutedEventArgs e)
        {
            this.WindowState = WindowState.Minimized;
        }

        private void CloseButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so each setter's bare
        /// NotifyPropertyChanged() call reports that property.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Loads the card lists for a tab the first time it is shown, chosen by tab index. Index 2
        /// loads PRM1 to PRM3, 3 loads Tutorials, 4 loads Documentation and Prescriptions, and 5
        /// loads Software. Because a failed fetch returns null, the same tab fetches again the next
        /// time it is selected. Within a group only the first property is tested, and the fetches
        /// run one after another, each awaited before the next starts.
        /// </summary>
        private async void MainTabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            int index = ((TabControl)sender).SelectedIndex;
            switch (index)
            {
                case 3:
                    if (Tutorials == null)
                        Tutorials = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/tutorial/index.json");
                    break;
                case 4:
                    if (Documentation == null)
                    {
                        Documentation = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/technicalHelp/index.json");
                        Prescriptions = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/documentation/index.json");
                    }
                    break;
                case 5:
                    if (Software == null)
                        Software = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/software/index.json");
                    break;
            }

            switch (index)
            {
                case 2:
                    if (PRM1 == null)
                    {
                        PRM1 = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/PRM1/index.json");
                        PRM2 = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/PRM2/index.json");
                        PRM3 = await GetItemsListAsync("http://www.obsalin.it/iphelp/documenti/startPage/PRM3/index.json");
                    }
                    break;
            }
        }

        /// <summary>
        /// Builds the executable path from the install directory in the machine registry, wraps
        /// arguments in double quotes and starts the process through the shell. Example: the switch
        /// /knx is passed as "/knx" with the quotes included. If the start throws, for instance
        /// because the executable is not there, an error box is shown and false is returned;
        /// otherwise the result is true.
        /// </summary>
        private bool startAlriTix(string arguments)
        {

            string exelocation = Registry.GetIProjextExePath();
           try
            {
                arguments = "\"" + arguments + "\"";
                ProcessStartHelper.StartProcessWithShellExecute(exelocation, arguments);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Errore durante l'avvio di i-Project:\n" + ex.Message, "Errore", MessageBoxButton.OK, MessageBoxImage.Error);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Makes the custom title area behave like a window caption. A left double-click switches
        /// between maximized and normal, and a single left press starts a drag. The first check
        /// matters because DragMove needs the left button to be down.
        /// </summary>
        private void Border_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed)
                return;

            if(e.ClickCount==2)
            {
                if (WindowState == WindowState.Maximized) this.WindowState = WindowState.Normal;
                else this.WindowState = WindowState.Maximized;
            }
            else
                this.DragMove();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            ProcessStartHelper.StartProcessWithShellExecute("https://www.vendor.example/it/it/work/campaign/local/lets-plan-together.jsp");
        }
    }

    /// <summary>
    /// Reads the install location and the recent-project list from the registry: regBase is a
    /// machine-wide key and regBaseUsr is a per-user key.
    /// </summary>
    class Registry
    {
        static string regBase = @"SOFTWARE\WOW6432Node\Zallanex Electric s.p.a.\i-project\6.0";
        static string regBaseUsr = @"SOFTWARE\Zallanex Electric s.p.a.\i-project\6.0";

        /// <summary>
        /// Uses a default directory when the key is missing and appends a backslash, so
        /// GetIProjextExePath can attach a relative path directly.
        /// </summary>
        public static string GetInstallDir()
        {
            RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regBase);
            string installDir = (key != null ? key.GetValue("InstallDir", "c:\\i-project") : "c:\\i-project") as string + @"\";
            key?.Close();
            return installDir;
        }

        public static string GetIProjextExePath()
        {
            return GetInstallDir() + @"bin\dalviVo.exe";
        }

        /// <summary>
        /// Recupero dell'i-ultimo progetto aperto
        /// </summary>
        /// <returns></returns>
        /// <remarks> Utilizzato all'apertura di i-project</remarks>
        public static string[] GetMRU()
        {
            // Reads the values MRU0 to MRU4 and returns five entries, with an empty string for any
            // value that is missing. CreateSubKey opens the key or creates it when it is absent.
            string[] list = new string[5];
            RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(regBaseUsr);
            for (int i = 0; i < 5; ++i)
            {
                string name = string.Format("MRU{0}", i);
                list[i] = (string)key.GetValue(name, "");
            }
            key.Close();
            return list;
        }
    }

    /// <summary>
    /// Binding converter that computes (value + PreOffset) * Factor + PostOffset, and with the
    /// default settings it returns the value unchanged. Example: Factor 2, PreOffset 1 and
    /// PostOffset 3 map 4 to (4+1)*2+3 = 13.
    /// </summary>
    public class LinearConversion : IValueConverter
    {
        public LinearConversion()
            : base()
        {
            Factor = 1.0;
            PreOffset = 0.0;
            PostOffset = 0.0;
        }

        public double Factor { get; set; }
        public double PreOffset { get; set; }
        public double PostOffset { get; set; }

        private System.Globalization.CultureInfo convCultre = CultureInfo.CreateSpecificCulture("en-GB");

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return (GetValue(value) + PreOffset) * Factor + PostOffset;
        }

        /// <summary>
        /// Reverses Convert: with the same settings, 13 gives (13-3)/2-1 = 4. A Factor of zero has
        /// no inverse, so 0.0 is returned in that case.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            double result = GetValue(value);
            if (Factor != 0.0)
                return (result - PostOffset) / Factor - PreOffset;
            return 0.0;
        }

        /// <summary>
        /// Accepts a double, an int or a string. Strings are parsed with the fixed en-GB culture,
        /// so "1.5" reads as 1.5 whatever the UI culture. Any other type, or a string that does not
        /// parse, yields 0.
        /// </summary>
        private double GetValue(object value)
        {
            double result = 0;
            if (value is double)
                result = (double)value;
            else if (value is Int32)
                result = (Int32)value;
            else if (value is string)
                double.TryParse((string)value, NumberStyles.Float, convCultre, out result);
            return result;
        }
    }
}

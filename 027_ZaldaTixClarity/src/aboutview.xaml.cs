/*
 * Backs the About window. Escape closes it and links open in the default shell handler. The view
 * model builds a label from the product name plus the assembly's product version, or 1.0 when that
 * can't be read.
 */
using System.Diagnostics;
using System.Windows;
using System.Windows.Input;
using System.Windows.Navigation;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Interaction logic for AboutView.xaml
    /// </summary>
    public partial class AboutView : Window
    {
        public AboutView()
        {
            InitializeComponent();
        }

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Marking the event handled stops the window from navigating itself. Any failure to
            // launch the link is swallowed, so the About box stays open.
            e.Handled = true;
            try
            {
                Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true });
            }
            catch
            {
            }
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            if(e.Key == Key.Escape)
            {
                Close();
            }
        }
    }

    public class AboutViewModel
    {
        public string ProductName { get; } = "";

        public AboutViewModel()
        {
            ProductName = Strings.ProductName + " " + GetVersionText();
        }

        private static string GetVersionText()
        {
            string version = null;

            // Any exception while reading the file's version info, or an absent ProductVersion,
            // falls through to 1.0. The label is therefore always the product name, a space, and a
            // version.
            try
            {
                var path = typeof(AboutViewModel).Assembly.Location;
                var fileVersion = FileVersionInfo.GetVersionInfo(path);
                version = fileVersion.ProductVersion;
            }
            catch
            { }

            if(version == null)
            {
                version = "1.0";
            }

            return version;
        }
    }
}

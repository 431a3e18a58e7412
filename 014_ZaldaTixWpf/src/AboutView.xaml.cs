using System.Windows;
using System.Windows.Input;
using System.Windows.Navigation;

namespace ZaldaTix.Wpf;

/// <summary>
/// Interaction logic for AboutView.xaml
/// </summary>
public partial class AboutView : Window
{
    /// <summary>
    /// Initializes a new instance of the <see cref="AboutView"/> class.
    /// </summary>
    public AboutView()
    {
        InitializeComponent();
    }

    /// <summary>
    /// Open a web browser window at the URL.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
    {
        // Marking the event handled keeps the Hyperlink from trying to navigate itself, since it
        // sits in a plain Window with no navigation host.
        e.Handled = true;
        try
        {
            // Any failure to launch the default handler for the link is swallowed, so the About
            // box stays open without an error.
            var psi = new System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true };
            System.Diagnostics.Process.Start(psi);
        }
        catch
        {
        }
    }

    /// <summary>
    /// Capture Escape key to close the window
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void Window_KeyDown(object sender, KeyEventArgs e)
    {
        // Only Escape closes the window; other keys are left to their normal handling.
        if (e.Key == Key.Escape)
        {
            Close();
        }
    }
}

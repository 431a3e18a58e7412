/*
 * Status window that disables its WinForms owner while it is visible and refuses to close, so it
 * can only be hidden.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Forms;

namespace ZaldaTix.Wpf;

/// <summary>
/// Interaction logic for StatusV.xaml
/// </summary>
public partial class StatusV : Window
{
    public Form OwnerForm { get; set; }

    public StatusV()
    {
        InitializeComponent();
    }

    private void Window_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
        if (OwnerForm == null)
        {
            return;
        }

        // The owner is re-enabled whenever the window is hidden.
        OwnerForm.Enabled = Visibility != Visibility.Visible;
    }

    private void Window_Closing(object sender, CancelEventArgs e)
    {
        // Every close request is cancelled.
        e.Cancel = true;
    }
}

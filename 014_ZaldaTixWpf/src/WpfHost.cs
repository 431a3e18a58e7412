using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace ZaldaTix.Wpf;

/// <summary>
/// The one seam between the Windows Forms program and its WPF parts. Where WPF runs (Windows), the
/// WPF code runs as written. Where WPF's assemblies cannot load (Mono), a method that names a WPF
/// type fails as soon as it is called, so the callers reach WPF through here and the WPF part is
/// skipped while the rest of the job goes on.
/// </summary>
public static class WpfHost
{
    /// <summary>
    /// True when the WPF framework loads.
    /// </summary>
    public static bool IsAvailable { get; } = CanLoadWpf();

    private static bool CanLoadWpf()
    {
        try
        {
            Assembly.Load("PresentationFramework, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35");
            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }

    /// <summary>
    /// The StatusV progress window that locks <paramref name="ownerForm"/> while it shows. Where WPF
    /// is missing, a window that shows nothing but locks the form all the same.
    /// </summary>
    public static object CreateStatusWindow(StatusVM viewModel, Form ownerForm) =>
        IsAvailable ? NewStatusV(viewModel, ownerForm) : new SkippedWindow(ownerForm);

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static object NewStatusV(StatusVM viewModel, Form ownerForm) =>
        new StatusV { DataContext = viewModel, OwnerForm = ownerForm };

    /// <summary>
    /// Stands where a WPF window is skipped.
    /// </summary>
    public sealed class SkippedWindow
    {
        private readonly Form _ownerForm;

        public SkippedWindow(Form ownerForm = null)
        {
            _ownerForm = ownerForm;
        }

        // As StatusV: the owner form is disabled while shown, so a second click cannot start the
        // same job again while the first runs.
        public void Show()
        {
            if (_ownerForm != null) _ownerForm.Enabled = false;
        }

        public void Hide()
        {
            if (_ownerForm != null) _ownerForm.Enabled = true;
        }
    }
}

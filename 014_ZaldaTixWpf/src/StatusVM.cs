using System.Diagnostics.CodeAnalysis;
using System.Windows;

namespace ZaldaTix.Wpf;

/// <summary>
/// Provides data for the Status window.
/// </summary>
[SuppressMessage("Style", "IDE1006:Naming Styles", Justification = "Public properties still use Pascal casing.")]
public sealed class StatusVM
{
    /// <summary>
    /// Gets or sets the message that is to be displayed.
    /// </summary>
    public string Message { get; set; }

    /// <summary>
    /// Message has no change notification, so a binding reads it only when the DataContext is set.
    /// </summary>
    public StatusVM()
    {
    }
}

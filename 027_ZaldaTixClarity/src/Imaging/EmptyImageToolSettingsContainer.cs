using System.Windows.Controls;
using Telerik.Windows.Imaging.Tools;
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity.Imaging
{
  // Telerik requires an IToolSettingsContainer, but we don't want the settings to appear in the toolbar.
  // Therefore, we have to use an empty container.
  internal sealed class EmptyImageToolSettingsContainer : UserControl, IToolSettingsContainer
  {
    public void Hide()
    {
      // Collapsed, so no settings panel takes space.
      Visibility = System.Windows.Visibility.Collapsed;
    }

    /// <summary>
    /// The callbacks are ignored; nothing here applies or cancels a tool.
    /// </summary>
    public void Show(ITool tool, System.Action applyCallback, System.Action cancelCallback)
    {
      Visibility = System.Windows.Visibility.Visible;
    }
  }
}

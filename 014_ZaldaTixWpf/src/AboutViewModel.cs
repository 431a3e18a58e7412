using ZaldaTix.Languages;
using ZaldaTix.Reports;

namespace ZaldaTix.Wpf;

/// <summary>
/// Provides data for the About view.
/// </summary>
public class AboutViewModel
{
    /// <summary>
    /// Gets the name of the product.
    /// </summary>
    public string ProductName { get; }

    public AboutViewModel()
    {
        // The product name and version are joined with one space and fixed when the view model is
        // built.
        ProductName = Strings.ZaldaTix + " " + ReportUtils.VersionText;
    }
}

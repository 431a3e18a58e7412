/*
 * Per-user view layout: the window placement and a first-column width that defaults to 350.
 */
namespace ZaldaTix.Clarity
{
    public class ViewSettings
    {
        public WindowPlacement? MainWindowPlacement { get; set; }
        public double ProjectFirstColumnWidth { get; set; } = 350;
    }
}

namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// An interface that exposes a method to display a page setup dialog
    /// </summary>
    public interface IPrintDialogManager
    {
        /// <summary>
        /// Displays the system's page set up dialog
        /// </summary>
        void ShowPageSetupDialog();

        /// <summary>
        /// Displays the system's print dialog
        /// </summary>
        void ShowPrintDialog();
    }
}

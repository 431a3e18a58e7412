using System.Windows;
using Microsoft.Win32;

namespace ZaldaTix.Clarity.Input
{
    /// <summary>
    /// The file and folder dialogs of the main window's menu.
    /// </summary>
    public static class OpenFileUtility
    {
        /// <summary>
        /// Asks for a file to save to; false, with an empty path, when the dialog is cancelled.
        /// </summary>
        public static bool SaveFileAndGetPath(out string path)
        {
            var dialog = new SaveFileDialog();
            bool chosen = dialog.ShowDialog(Application.Current?.MainWindow) == true;
            path = chosen ? dialog.FileName : "";
            return chosen;
        }

        /// <summary>
        /// Asks for a folder of scans; false, with an empty path, when the dialog is cancelled.
        /// </summary>
        public static bool OpenFolderAndGetPath(out string path)
        {
            var dialog = new OpenFolderDialog();
            bool chosen = dialog.ShowDialog(Application.Current?.MainWindow) == true;
            path = chosen ? dialog.FolderName : "";
            return chosen;
        }
    }
}

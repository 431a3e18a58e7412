/*
 * Contract for showing a save-file dialog, a text input dialog and a plain message, so callers
 * need not create windows directly.
 */
namespace ZaldaTix.Clarity
{
    public interface IDialogFactory
    {
        (string filename, int filterIndex) ShowSaveFileDialog(string fileName, string filter, int filterIndex);
        string ShowInputDialog(string title, string prompt, string value);
        void ShowMessage(string message);
    }
}

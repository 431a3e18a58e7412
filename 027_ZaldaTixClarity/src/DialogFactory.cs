using System.Windows;
using System.Windows.Controls;
using Microsoft.Win32;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Shows the save, input and message dialogs the view models ask for, owned by the main window.
    /// </summary>
    public class DialogFactory : IDialogFactory
    {
        /// <summary>
        /// Returns the chosen path and the one-based index of the chosen filter, or an empty path
        /// when the dialog is cancelled.
        /// </summary>
        public (string filename, int filterIndex) ShowSaveFileDialog(string fileName, string filter, int filterIndex)
        {
            var dialog = new SaveFileDialog
            {
                FileName = Path.GetFileName(fileName),
                Filter = filter,
                FilterIndex = filterIndex,
                AddExtension = true
            };
            string? folder = Path.GetDirectoryName(fileName);
            if (!string.IsNullOrEmpty(folder))
            {
                dialog.InitialDirectory = folder;
            }
            return dialog.ShowDialog(Application.Current?.MainWindow) == true ? (dialog.FileName, dialog.FilterIndex) : ("", dialog.FilterIndex);
        }

        /// <summary>
        /// Asks for one line of text; returns the value unchanged when the dialog is cancelled.
        /// </summary>
        public string ShowInputDialog(string title, string prompt, string value)
        {
            var input = new TextBox { Text = value, Margin = new Thickness(0, 6, 0, 10), MinWidth = 260 };
            var ok = new Button { Content = "OK", IsDefault = true, Width = 75, Margin = new Thickness(0, 0, 6, 0) };
            var cancel = new Button { Content = "Cancel", IsCancel = true, Width = 75 };
            var buttons = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            buttons.Children.Add(ok);
            buttons.Children.Add(cancel);
            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(new TextBlock { Text = prompt });
            panel.Children.Add(input);
            panel.Children.Add(buttons);
            var window = new Window
            {
                Title = title,
                Content = panel,
                SizeToContent = SizeToContent.WidthAndHeight,
                ResizeMode = ResizeMode.NoResize,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                Owner = Application.Current?.MainWindow
            };
            ok.Click += (s, e) => window.DialogResult = true;
            window.Loaded += (s, e) => { input.Focus(); input.SelectAll(); };
            return window.ShowDialog() == true ? input.Text : value;
        }

        public void ShowMessage(string message)
        {
            MessageBox.Show(message, "ZaldaTix Clarity");
        }
    }
}

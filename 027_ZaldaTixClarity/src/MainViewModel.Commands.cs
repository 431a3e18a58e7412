/*
 * Adds a Save As command to MainViewModel that asks for a target path through OpenFileUtility. It
 * is enabled under the same rule as plain saving.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ImageMagick;
using Microsoft.Win32;
using Ookii.Dialogs.Wpf;
using ZaldaTix.Clarity.Effects;
using ZaldaTix.Clarity.Input;
using ZaldaTix.Clarity.ViewModels;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// MainViewModel command handlers.
    /// </summary>
    internal partial class MainViewModel
    {
        [RelayCommand(CanExecute = nameof(CanSaveAs))]
        private void Saveas()
        {
            var disposables = new List<IDisposable>();
            try
            {
                OpenFileUtility.SaveFileAndGetPath(out var path);
            }
            finally
            {
                // Runs even if the save dialog throws, so every collected item is disposed; null
                // entries are skipped.
                disposables.ForEach(disposable => disposable?.Dispose());
                disposables.Clear();
            }
        }
        public bool CanSaveAs() => CanSave();
    }
}

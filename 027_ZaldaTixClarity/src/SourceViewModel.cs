using System.Collections;
using System.Windows;
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// A source the main window can show.
    /// </summary>
    public interface ISourceFile
    {
    }

    /// <summary>
    /// A source with the editors it is shown in.
    /// </summary>
    public class SourceViewModel : ObservableObject
    {
        public ISourceFile Source { get; }

        public IEnumerable Editors { get; }

        public SourceViewModel(ISourceFile source, IEnumerable editors)
        {
            Source = source;
            Editors = editors;
        }
    }

    /// <summary>
    /// The position readout of the main window's status bar.
    /// </summary>
    public class PositionToolViewModel
    {
        public Point Position { get; set; }

        public override string ToString() => $"{Position.X:f0}, {Position.Y:f0}";
    }

    /// <summary>
    /// The main window's files pane: the file browser of the opened folder.
    /// </summary>
    public partial class FilesPane : ObservableObject
    {
        [ObservableProperty]
        private FileBrowserViewModel? _fileBrowser;
    }

    /// <summary>
    /// Severity filter check boxes of the main window; it has none yet.
    /// </summary>
    public class SwitchSeverityCheckboxes
    {
    }

    /// <summary>
    /// A list view of controls in the main window; it has none yet.
    /// </summary>
    public class MyControlListView
    {
    }
}

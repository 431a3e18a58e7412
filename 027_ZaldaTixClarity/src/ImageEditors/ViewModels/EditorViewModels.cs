using System.Collections.ObjectModel;
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.Clarity.ImageEditors.ViewModels
{
    /// <summary>
    /// An analysis tool the main window switches on and off; one is active at a time.
    /// </summary>
    public interface ITool
    {
        bool IsActive { get; set; }
    }

    /// <summary>
    /// Base of the editors a source is shown in.
    /// </summary>
    public abstract class BaseEditorViewModel : ObservableObject
    {
    }

    /// <summary>
    /// A layer of tools of an editor.
    /// </summary>
    public class ImageEditorToolLayerViewModel : ObservableObject
    {
    }

    /// <summary>
    /// An editor of layers, one of which is selected.
    /// </summary>
    public partial class MapEditorViewModel : BaseEditorViewModel
    {
        public ObservableCollection<ImageEditorToolLayerViewModel> Layers { get; } = new();

        [ObservableProperty]
        private ImageEditorToolLayerViewModel? _selectedLayer;
    }
}

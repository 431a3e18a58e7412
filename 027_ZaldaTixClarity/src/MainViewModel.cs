using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using ZaldaTix.Clarity.Effects;
using ZaldaTix.Clarity.ImageEditors.ViewModels;
using ZaldaTix.Clarity.Messages;
using ZaldaTix.Clarity.Profiles;
using ZaldaTix.Clarity.Services;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Media;

namespace ZaldaTix.Clarity;

/// <summary>
/// Provides a main view model on top of which the main view is created.
/// </summary>
internal partial class MainViewModel : ViewModels.ViewModelBase, IRecipient<OpenSourceMessage>
{
    public event EventHandler? UndoStackChanged;

    public MainViewModel(FilesPane filesPane, IServiceProvider serviceProvider, ICommandHandlerService commandHandlerService,
        ProfileSelectorViewModel profileSelectorViewModel)
    {
        _ServiceProvider = serviceProvider;
        _ProfileSelectorViewModel = profileSelectorViewModel;
        // Forwards every selector property change as if it came from this view model, so bindings
        // to the same property names refresh here as well.
        _ProfileSelectorViewModel.PropertyChanged += ProfileSelectorViewModel_PropertyChanged;
        ImageBackgroundBrush = new SolidColorBrush(Colors.Black);
        FilesPane = filesPane;
        CommandHandlerService = commandHandlerService;
        
        // Registers for every IRecipient interface, so Receive(OpenSourceMessage) runs whenever
        // that message is broadcast.
        Messenger.RegisterAll(this);
    }

    private void ProfileSelectorViewModel_PropertyChanged(object? sender, PropertyChangedEventArgs e)
    {
        OnPropertyChanged(e);
    }

    public IServiceProvider _ServiceProvider { get; }

    public int TotalImageNum { get; set; } = 0;
    public int CurrentImageIndex { get; set; } = 0;

    #region Properties
    public SwitchSeverityCheckboxes? SwitchSeverityCheckboxes { get; set; }
    public MyControlListView? MyListView { get; set; }
    public FilesPane FilesPane { get; }
    public ICommandHandlerService CommandHandlerService { get; }

    /// <summary>
    /// Gets the collection of Effect/Control mappings.
    /// </summary>
    public ImageEffectUIMappingsCollection EffectUIMappingsCollection { get; } = new ImageEffectUIMappingsCollection();

    /// <summary>
    /// The selected file's map editor
    /// </summary>
    public MapEditorViewModel? MapEditor => _ActiveSourceViewModel?.Editors.OfType<MapEditorViewModel>().FirstOrDefault();

    /// <summary>
    /// Tooltip
    /// </summary>
    public string? LengthName
    {
        get => field;
        set => SetProperty(ref field, value);
    }
    #endregion

    /// <summary>
    /// Deselect all controls when selected image has changed
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void ImageEditor_ActiveEditorChanged(object sender, BaseEditorViewModel? e)
    {
        // Deactivates every analysis tool except the newly active editor, so only one tool stays
        // active at a time.
        AnalysisTools.Where(tool => tool.Equals(e) == false).ToList().ForEach(tool => tool.IsActive = false);
        AnalysisTools.OfType<ITool>().Where(tool => tool.Equals(e) == false).ToList().ForEach(tool => tool.IsActive = false);
        // Only an editor that is also a tool becomes the current analysis tool; otherwise the
        // previous one stays.
        if(e is ITool tool)
        {
            CurrentAnalysisTool = tool;
        }

        // Null when no tool of that type is present; the casts cannot fail because of the type
        // filter.
        LongitudinalProfile = (LongitudinalProfileViewModel?)AnalysisTools.FirstOrDefault(tool => tool is LongitudinalProfileViewModel);
        TransverseProfile = (TransverseProfileViewModel?)AnalysisTools.FirstOrDefault(tool => tool is TransverseProfileViewModel);
    }

    private void ImageViewer_ImageChanged(object? sender, EventArgs e)
    {
    }

    private void ImageViewer_ImageChanging(object? sender, EventArgs e)
    {
    }

    private void ImageViewerPanAndZoom_ScaleFactorChanged(object? sender, EventArgs e)
    {
        // ScaleFactor just forwards to the viewer, so its change notice has to be raised by hand
        // here.
        OnPropertyChanged(nameof(ScaleFactor));
        OnPropertyChanged(nameof(DisplayedScaleFactor));
    }

    // Called from any view model state that cannot be undone.
    // Pixel data is modified so any saved states become meangingless.
    public void OnUndoStackChanged(object sender, EventArgs e) => UndoStackChanged?.Invoke(sender, e);


    /// <summary>
    /// Raised and executed when an OpenSourceMessage is broadcast.
    /// </summary>
    /// <param name="message"></param>
    public void Receive(OpenSourceMessage message)
    {
        // The message value is handed straight to LoadSourceFile.
        LoadSourceFile(message.Value);
    }
}

using System.Collections.ObjectModel;
using System.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using Microsoft.Extensions.DependencyInjection;
using ZaldaTix.Clarity.ImageEditors.ViewModels;
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Input;
using ZaldaTix.Clarity.Messages;
using ZaldaTix.Clarity.Profiles;

namespace ZaldaTix.Clarity;

/// <summary>
/// The main view model's state: the opened folder, the viewer its readouts follow, the sources and
/// the analysis tools.
/// </summary>
internal partial class MainViewModel
{
    private SourceViewModel? _ActiveSourceViewModel;
    private bool _IsRulerActive;
    private bool _IsProfileSelectorActive;
    private readonly ProfileSelectorViewModel _ProfileSelectorViewModel;
    private ImageViewerViewModel? _ImageViewer;
    private ProjectViewModel? _Project;

    public ObservableCollection<SourceViewModel> Sources { get; } = new();

    public ObservableCollection<ITool> AnalysisTools { get; } = new();

    public ITool? CurrentAnalysisTool { get; set; }

    public LongitudinalProfileViewModel? LongitudinalProfile { get; set; }

    public TransverseProfileViewModel? TransverseProfile { get; set; }

    /// <summary>
    /// The opened folder: its files, images, details and profiles.
    /// </summary>
    public ProjectViewModel? Project
    {
        get => _Project;
        private set => SetProperty(ref _Project, value);
    }

    /// <summary>
    /// The viewer the zoom readout works on: the opened folder's intensity image, or an empty
    /// viewer before a folder is opened.
    /// </summary>
    public ImageViewerViewModel ImageViewer =>
        _ImageViewer ??= _ServiceProvider.GetRequiredService<ViewModelFactory>().CreateImageViewModel(allowProfileSelector: false);

    /// <summary>
    /// Asks for a folder and broadcasts it, so Receive opens it.
    /// </summary>
    [RelayCommand]
    private void Open()
    {
        if (OpenFileUtility.OpenFolderAndGetPath(out string path))
        {
            Messenger.Send(new OpenSourceMessage(path));
        }
    }

    /// <summary>
    /// Opens a folder of scans as the project the main window shows, with the current settings,
    /// and lists it among the recent paths.
    /// </summary>
    public void LoadSourceFile(string path)
    {
        Settings settings = _ServiceProvider.GetRequiredService<ISettingsManager>().Settings;
        ProjectViewModel project = _ServiceProvider.GetRequiredService<IProjectViewModelFactory>().CreateProjectViewModel(path, settings);
        settings.Model.AddRecentPath(path);

        if (Project is not null)
        {
            Project.FileChanged -= Project_FileChanged;
            Project.Dispose();
        }
        if (_ImageViewer is not null)
        {
            _ImageViewer.PropertyChanged -= ImageViewer_PropertyChanged;
        }

        Project = project;
        project.FileChanged += Project_FileChanged;
        _ImageViewer = project.Intensity;
        _ImageViewer.PropertyChanged += ImageViewer_PropertyChanged;
        FilesPane.FileBrowser = project.FileBrowser;
        StatusBarFile = path;

        OnPropertyChanged(nameof(ImageViewer));
        OnPropertyChanged(nameof(StatusBarFile));
        OnPropertyChanged(nameof(DisplayedScaleFactor));
        OnPropertyChanged(nameof(HasImage));
        OnPropertyChanged(nameof(CanPan));
    }

    /// <summary>
    /// Saving needs an active source.
    /// </summary>
    public bool CanSave() => _ActiveSourceViewModel is not null;

    private void Project_FileChanged(object? sender, EventArgs e)
    {
        StatusBarFile = Project?.FileBrowser.SelectedFile?.FullPath;
        OnPropertyChanged(nameof(StatusBarFile));
    }

    /// <summary>
    /// Passes the viewer's changes on to the readouts that show them.
    /// </summary>
    private void ImageViewer_PropertyChanged(object? sender, PropertyChangedEventArgs e)
    {
        switch (e.PropertyName)
        {
            case nameof(ImageViewerViewModel.ScaleFactor):
                ImageViewerPanAndZoom_ScaleFactorChanged(sender, e);
                break;
            case nameof(ImageViewerViewModel.HasImage):
            case nameof(ImageViewerViewModel.CanPan):
                OnPropertyChanged(e.PropertyName);
                break;
        }
    }
}

using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows;
using System.Windows.Media.Imaging;
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Model;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// The supported files of an opened folder with their thumbnails, kept in step with the folder
    /// as files are created, deleted and renamed.
    /// </summary>
    public partial class FileBrowserViewModel : ObservableObject
    {
        private readonly DirectorySource _source;
        private readonly IThumbnailManager _thumbnailManager;

        public ObservableCollection<FileViewModel> Files { get; } = new();

        /// <summary>
        /// The file whose scan is shown; ProjectViewModel loads it when this changes.
        /// </summary>
        [ObservableProperty]
        private FileViewModel? _selectedFile;

        public FileBrowserViewModel(DirectorySource source, IThumbnailManager thumbnailManager)
        {
            _source = source;
            _thumbnailManager = thumbnailManager;
            foreach (string path in source.FilePaths)
            {
                Files.Add(new FileViewModel(path, _thumbnailManager));
            }
            source.FilePaths.CollectionChanged += FilePaths_CollectionChanged;
        }

        /// <summary>
        /// The folder watcher reports on a worker thread, so the list is changed on the UI thread.
        /// </summary>
        private void FilePaths_CollectionChanged(object? sender, NotifyCollectionChangedEventArgs e)
        {
            var dispatcher = Application.Current?.Dispatcher;
            if (dispatcher is not null && !dispatcher.CheckAccess())
            {
                dispatcher.BeginInvoke(new Action(() => FilePaths_CollectionChanged(sender, e)));
                return;
            }

            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                Files.Clear();
                foreach (string path in _source.FilePaths)
                {
                    Files.Add(new FileViewModel(path, _thumbnailManager));
                }
                return;
            }

            if (e.OldItems is not null)
            {
                foreach (string path in e.OldItems)
                {
                    var item = Files.FirstOrDefault(file => file.FullPath == path);
                    if (item is not null)
                    {
                        Files.Remove(item);
                    }
                }
            }

            if (e.NewItems is not null)
            {
                foreach (string path in e.NewItems)
                {
                    Files.Add(new FileViewModel(path, _thumbnailManager));
                }
            }
        }
    }

    /// <summary>
    /// One file of the browser; its thumbnail is made the first time it is shown.
    /// </summary>
    public class FileViewModel : ObservableObject
    {
        public const int ThumbnailSize = 96;

        private readonly IThumbnailManager _thumbnailManager;
        private BitmapSource? _thumbnail;
        private bool _thumbnailRead;

        public string FullPath { get; }

        public string Name => Path.GetFileName(FullPath);

        /// <summary>
        /// Null for a file that no reader takes or that cannot be read.
        /// </summary>
        public BitmapSource? Thumbnail
        {
            get
            {
                if (!_thumbnailRead)
                {
                    _thumbnailRead = true;
                    try
                    {
                        _thumbnail = _thumbnailManager.GetThumbnail(FullPath, ThumbnailSize, ThumbnailSize);
                        // The view reads it on a worker thread; a frozen bitmap may be shown on any thread.
                        _thumbnail?.Freeze();
                    }
                    catch (Exception)
                    {
                        _thumbnail = null;
                    }
                }
                return _thumbnail;
            }
        }

        public FileViewModel(string fullPath, IThumbnailManager thumbnailManager)
        {
            FullPath = fullPath;
            _thumbnailManager = thumbnailManager;
        }
    }
}

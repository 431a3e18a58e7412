/*
 * Creates file-browser and image-viewer view models from the shared tool and thumbnail services.
 * Every file browser gets the same thumbnail manager.
 */
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Model;

namespace ZaldaTix.Clarity
{
    public class ViewModelFactory : IImageViewModelFactory, IFileBrowserViewModelFactory
    {
        private ImageToolsFactory ImageToolsFactory { get; }
        private IThumbnailManager ThumbnailManager { get; }

        public ViewModelFactory(ImageToolsFactory imageToolsFactory, IThumbnailManager thumbnailManager)
        {
            ImageToolsFactory = imageToolsFactory;
            ThumbnailManager = thumbnailManager;
        }

        public FileBrowserViewModel CreateFileBrowserViewModel(DirectorySource source)
        {
            return new FileBrowserViewModel(source, ThumbnailManager);
        }

        /// <summary>
        /// Each call builds a new ruler. A profile selector is created only when
        /// allowProfileSelector is true; otherwise the viewer gets null in its place.
        /// </summary>
        public ImageViewerViewModel CreateImageViewModel(bool allowProfileSelector)
        {
            return allowProfileSelector ?
                new ImageViewerViewModel(ImageToolsFactory.CreateRulerViewModel(), ImageToolsFactory.CreateProfileSelectorViewModel()) :
                new ImageViewerViewModel(ImageToolsFactory.CreateRulerViewModel(), null);
        }
    }
}

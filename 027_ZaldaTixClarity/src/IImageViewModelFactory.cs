/*
 * Contract for creating an ImageViewerViewModel, with a flag that allows a profile selector.
 */
using ZaldaTix.Clarity.Imaging;

namespace ZaldaTix.Clarity
{
    public interface IImageViewModelFactory
    {
        ImageViewerViewModel CreateImageViewModel(bool allowProfileSelector);
    }
}

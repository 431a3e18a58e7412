/*
 * Contract for getting a WPF BitmapSource thumbnail of a file at a requested width and height.
 */
using System.Windows.Media.Imaging;

namespace ZaldaTix.Clarity
{
    public interface IThumbnailManager
    {
        BitmapSource GetThumbnail(string file, int width, int height);
    }
}

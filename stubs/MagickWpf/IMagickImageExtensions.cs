// Stand-in for the ToBitmapSource() extension of Magick.NET.SystemWindowsMedia (see the README), which
// no registry here serves: an 8-bit image to a WPF bitmap, its pixels copied as blue, green, red, alpha.
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ImageMagick
{
    public static class IMagickImageExtensions
    {
        /// <summary>A frozen 96-dpi BGRA bitmap of the image, one bitmap pixel per image pixel.</summary>
        public static BitmapSource ToBitmapSource(this IMagickImage<byte> image)
        {
            int width = (int)image.Width, height = (int)image.Height;
            using var pixels = image.GetPixels();
            byte[] values = pixels.ToByteArray(PixelMapping.BGRA);
            var bitmap = BitmapSource.Create(width, height, 96, 96, PixelFormats.Bgra32, null, values, width * 4);
            bitmap.Freeze();
            return bitmap;
        }
    }
}

using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading.Tasks;
using ImageMagick;
using ImageMagick.Factories;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// A plain JPEG or PNG read as a scan: its size from the image header and its pixels as 8-bit
    /// grey intensity. It has no range, no metadata, no GPS position and no resolution.
    /// </summary>
    public class ImageFileReader : IFileReader
    {
        private readonly string _filePath;
        private readonly IMagickImageInfoFactory _infoFactory;
        private readonly IMagickImageFactory<byte> _imageFactory;

        public ImageFileReader(string path, IMagickImageInfoFactory infoFactory, IMagickImageFactory<byte> imageFactory)
        {
            _filePath = path;
            _infoFactory = infoFactory;
            _imageFactory = imageFactory;
        }

        public PavementImageInfo ReadInfo()
        {
            IMagickImageInfo imageInfo = _infoFactory.Create(_filePath);
            var info = new PavementImageInfo { FileName = Path.GetFileName(_filePath), ImportTimestamp = DateTimeOffset.Now };
            info.IntensityHeaders.Codec2d = imageInfo.Format == MagickFormat.Png ? Codec2d.Png : Codec2d.Jpeg;
            info.IntensityHeaders.DataBitDepth2d = DataBitDepth2d.Bits8;
            info.IntensityHeaders.Width2d = imageInfo.Width;
            info.IntensityHeaders.Length2d = imageInfo.Height;
            info.IntensityHeaders.DataSize2d = (uint)new FileInfo(_filePath).Length;
            return info;
        }

        /// <summary>The pixels as grey levels, row by row.</summary>
        public byte[] GetIntensity()
        {
            using IMagickImage<byte> image = _imageFactory.Create(_filePath);
            image.Grayscale();
            using IUnsafePixelCollection<byte> pixels = image.GetPixelsUnsafe();
            return pixels.ToByteArray("R") ?? Array.Empty<byte>();
        }

        public byte[] GetRange() => Array.Empty<byte>();

        public Collection<Metadata> GetMetadata() => new();

        public void CopyIntensityTo(Stream stream) => stream.Write(GetIntensity());

        public Task CopyIntensityToAsync(Stream stream) => stream.WriteAsync(GetIntensity()).AsTask();

        public void CopyRangeTo(Stream stream)
        {
            // No range in this format.
        }

        public Task CopyRangeToAsync(Stream stream) => Task.CompletedTask;

        public void Dispose()
        {
            // Nothing is held open between calls.
        }
    }
}

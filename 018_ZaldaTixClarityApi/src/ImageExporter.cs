using System;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using ImageMagick;
using ZaldaTix.Clarity.Api.IO;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Writes a scan's intensity or range to an image file chosen by its extension: .raw (the
    /// reader's own samples), .pgm (binary PGM: 8-bit intensity, 16-bit range), or .jpg, .jpeg,
    /// .png and .jp2 through Magick.NET (8-bit grey). Another extension throws
    /// NotSupportedException.
    /// </summary>
    public class ImageExporter
    {
        private readonly IFileReaderFactory _readerFactory;
        private readonly ImageDataFactory _imageDataFactory;
        private readonly MagickQ16ImageFactory _imageFactory;

        public ImageExporter(IFileReaderFactory readerFactory, ImageDataFactory imageDataFactory, MagickQ16ImageFactory imageFactory)
        {
            _readerFactory = readerFactory;
            _imageDataFactory = imageDataFactory;
            _imageFactory = imageFactory;
        }

        public async Task ExportIntensity(string sourcePath, string destPath)
        {
            using IFileReader reader = OpenReader(sourcePath);
            await using var destination = new FileStream(destPath, FileMode.Create, FileAccess.Write);
            string extension = Path.GetExtension(destPath).ToLowerInvariant();
            if (extension == ".raw")
            {
                await reader.CopyIntensityToAsync(destination);
                return;
            }

            ImageData<byte> data = _imageDataFactory.CreateIntensity(reader, reader.ReadInfo());
            if (extension == ".pgm")
            {
                WritePgm(destination, data.RowWidth, data.ColumnLength, 255, data.GetValues());
                return;
            }

            using IMagickImage<byte> image = _imageFactory.Create(data);
            await image.WriteAsync(destination, ToMagickFormat(extension));
        }

        public async Task ExportRange(string sourcePath, string destPath)
        {
            using IFileReader reader = OpenReader(sourcePath);
            await using var destination = new FileStream(destPath, FileMode.Create, FileAccess.Write);
            string extension = Path.GetExtension(destPath).ToLowerInvariant();
            if (extension == ".raw")
            {
                await reader.CopyRangeToAsync(destination);
                return;
            }

            ImageData<ushort> data = _imageDataFactory.CreateRange(reader, reader.ReadInfo()).Unregistered;
            if (extension == ".pgm")
            {
                // PGM stores 16-bit samples most significant byte first.
                ushort[] samples = data.GetValues();
                var bytes = new byte[samples.Length * 2];
                for (int i = 0; i < samples.Length; i++)
                {
                    bytes[2 * i] = (byte)(samples[i] >> 8);
                    bytes[2 * i + 1] = (byte)samples[i];
                }
                WritePgm(destination, data.RowWidth, data.ColumnLength, 65535, bytes);
                return;
            }

            using IMagickImage<byte> image = _imageFactory.Create(data);
            await image.WriteAsync(destination, ToMagickFormat(extension));
        }

        private IFileReader OpenReader(string path) =>
            _readerFactory.CreateReader(path) ?? throw new NotSupportedException("No reader for " + path);

        private static MagickFormat ToMagickFormat(string extension) => extension switch
        {
            ".jpg" or ".jpeg" => MagickFormat.Jpeg,
            ".png" => MagickFormat.Png,
            ".jp2" => MagickFormat.Jp2,
            _ => throw new NotSupportedException("Unsupported image type " + extension),
        };

        private static void WritePgm(Stream stream, int width, int height, int maxValue, byte[] samples)
        {
            byte[] header = Encoding.ASCII.GetBytes($"P5\n{width} {height}\n{maxValue}\n");
            stream.Write(header);
            stream.Write(samples);
        }
    }
}

using System;
using System.IO;
using ImageMagick;

namespace ZaldaTix.Clarity.Api.Magick
{
    /// <summary>An <see cref="IClarityImage"/> held by Magick.NET (Q8: 8-bit grey).</summary>
    public sealed class MagickClarityImage : IClarityImage
    {
        private readonly IMagickImage<byte> _image;

        public MagickClarityImage(IMagickImage<byte> image)
        {
            _image = image;
        }

        public int Width => (int)_image.Width;
        public int Height => (int)_image.Height;
        public int BitDepth => 8;
        public double DpiX => _image.Density.X > 0 ? _image.Density.X : 96;
        public double DpiY => _image.Density.Y > 0 ? _image.Density.Y : 96;

        public void Thumbnail(int width, int height) => _image.Thumbnail((uint)width, (uint)height);

        public byte[] GetValues()
        {
            using IUnsafePixelCollection<byte> pixels = _image.GetPixelsUnsafe();
            return pixels.ToByteArray("R") ?? Array.Empty<byte>();
        }

        public void Write(Stream stream, ImageFormat format) => _image.Write(stream, MagickFormat.Png);

        public void Dispose() => _image.Dispose();
    }
}

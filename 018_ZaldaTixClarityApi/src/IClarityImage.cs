using System;
using System.IO;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>A grey image of a scan, for thumbnails and previews.</summary>
    public interface IClarityImage : IDisposable
    {
        int Width { get; }
        int Height { get; }
        /// <summary>Bits per grey sample of <see cref="GetValues"/>.</summary>
        int BitDepth { get; }
        double DpiX { get; }
        double DpiY { get; }

        /// <summary>Shrinks the image to fit within width by height, keeping its aspect.</summary>
        void Thumbnail(int width, int height);

        /// <summary>The grey samples row by row, BitDepth / 8 bytes each.</summary>
        byte[] GetValues();

        void Write(Stream stream, ImageFormat format);
    }
}

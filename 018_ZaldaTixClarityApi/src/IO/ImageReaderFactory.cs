using System;
using ImageMagick;
using ImageMagick.Factories;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Uncompressed blocks are served as stored, Zip blocks are inflated, and image codecs (JPEG,
    /// JPEG 2000, PNG) are decoded by Magick.NET into grey samples: 8-bit for intensity, 16-bit
    /// for range (the Q8 build holds 8 bits, so a decoded range keeps 256 levels).
    /// </summary>
    public class ImageReaderFactory : IImageReaderFactory
    {
        private readonly ICompressionFactory _compressionFactory;
        private readonly IMagickImageFactory<byte> _imageFactory;

        public ImageReaderFactory(ICompressionFactory compressionFactory, IMagickImageFactory<byte> imageFactory)
        {
            _compressionFactory = compressionFactory;
            _imageFactory = imageFactory;
        }

        public IIntensityReader CreateIntensityReader(byte[] block, IntensityInfo info)
        {
            byte[] data = info.Codec2d switch
            {
                Codec2d.Uncompressed => block,
                Codec2d.Zip => _compressionFactory.CreateReader().Decompress(block),
                _ => Decode(block, StorageType.Char),
            };
            return new BinaryIntensityReader(data);
        }

        public IRangeReader CreateRangeReader(byte[] block, RangeInfo info)
        {
            byte[] data = info.Codec3d switch
            {
                Codec3d.Uncompressed => block,
                Codec3d.Zip => _compressionFactory.CreateReader().Decompress(block),
                _ => Decode(block, StorageType.Short),
            };
            return new BinaryRangeReader(data);
        }

        private byte[] Decode(byte[] block, StorageType storageType)
        {
            using IMagickImage<byte> image = _imageFactory.Create(block);
            image.Grayscale();
            using IUnsafePixelCollection<byte> pixels = image.GetPixelsUnsafe();
            byte[] grey = pixels.ToByteArray("R") ?? Array.Empty<byte>();
            if (storageType == StorageType.Char)
                return grey;

            // Each 8-bit level q stands for the 16-bit sample q * 257 (0 -> 0, 255 -> 65535).
            var samples = new ushort[grey.Length];
            for (int i = 0; i < grey.Length; i++)
                samples[i] = (ushort)(grey[i] * 257);
            var bytes = new byte[samples.Length * sizeof(ushort)];
            Buffer.BlockCopy(samples, 0, bytes, 0, bytes.Length);
            return bytes;
        }
    }
}

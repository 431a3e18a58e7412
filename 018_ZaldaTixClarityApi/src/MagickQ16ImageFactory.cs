using ImageMagick;
using ImageMagick.Factories;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Builds Magick.NET images of scan grids. Only the Q8 build of Magick.NET is served, so a
    /// 16-bit range sample is held as the 8-bit level <see cref="ToQuantum"/> gives, the way
    /// ImageMagick itself scales 16-bit input into an 8-bit quantum.
    /// </summary>
    public class MagickQ16ImageFactory
    {
        private readonly IMagickImageFactory<byte> _imageFactory;

        public MagickQ16ImageFactory(IMagickImageFactory<byte> imageFactory)
        {
            _imageFactory = imageFactory;
        }

        /// <summary>The 8-bit level of a 16-bit sample: 0 -> 0, 257 -> 1, 65535 -> 255.</summary>
        public static byte ToQuantum(ushort value) => (byte)((value + 128) / 257);

        public IMagickImage<byte> Create(ImageData<byte> data) => Create(data.GetValues(), data.RowWidth, data.ColumnLength);

        public IMagickImage<byte> Create(ImageData<ushort> data)
        {
            ushort[] samples = data.GetValues();
            var levels = new byte[samples.Length];
            for (int i = 0; i < samples.Length; i++)
                levels[i] = ToQuantum(samples[i]);
            return Create(levels, data.RowWidth, data.ColumnLength);
        }

        internal IMagickImage<byte> Create(byte[] grey, int width, int height)
        {
            IMagickImage<byte> image = _imageFactory.Create();
            image.ReadPixels(grey, new PixelReadSettings((uint)width, (uint)height, StorageType.Char, "R"));
            image.ColorType = ColorType.Grayscale;
            return image;
        }
    }
}

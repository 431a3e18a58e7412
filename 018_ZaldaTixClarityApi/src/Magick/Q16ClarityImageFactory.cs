namespace ZaldaTix.Clarity.Api.Magick
{
    /// <summary>Builds thumbnails of a scan's intensity through Magick.NET.</summary>
    public class Q16ClarityImageFactory : IClarityImageFactory
    {
        private readonly MagickQ16ImageFactory _imageFactory;

        public Q16ClarityImageFactory(MagickQ16ImageFactory imageFactory)
        {
            _imageFactory = imageFactory;
        }

        public IClarityImage? Create(byte[] data, IntensityInfo info)
        {
            if (data.Length == 0 || data.Length != (long)info.Width2d * info.Length2d)
                return null;

            return new MagickClarityImage(_imageFactory.Create(data, (int)info.Width2d, (int)info.Length2d));
        }
    }
}

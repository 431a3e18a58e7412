using ImageMagick;
using ImageMagick.Factories;

namespace ZaldaTix.Clarity.Api.IO
{
    public class ImageFileReaderFactory : IImageFileReaderFactory
    {
        private readonly IMagickImageInfoFactory _infoFactory;
        private readonly IMagickImageFactory<byte> _imageFactory;

        public ImageFileReaderFactory(IMagickImageInfoFactory infoFactory, IMagickImageFactory<byte> imageFactory)
        {
            _infoFactory = infoFactory;
            _imageFactory = imageFactory;
        }

        public IFileReader CreateReader(string path) => new ImageFileReader(path, _infoFactory, _imageFactory);
    }
}

using System;
using System.IO;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Picks the reader by extension, the kinds a folder source lists: .psi, .crg, and plain
    /// .jpg, .jpeg and .png images.
    /// </summary>
    public class FileReaderFactory : IFileReaderFactory
    {
        private readonly IImageReaderFactory _imageReaderFactory;
        private readonly IImageFileReaderFactory _imageFileReaderFactory;

        public FileReaderFactory(IImageReaderFactory imageReaderFactory, IImageFileReaderFactory imageFileReaderFactory)
        {
            _imageReaderFactory = imageReaderFactory;
            _imageFileReaderFactory = imageFileReaderFactory;
        }

        public IFileReader? CreateReader(string path)
        {
            try
            {
                return Path.GetExtension(path).ToLowerInvariant() switch
                {
                    ".psi" => new PsiFileReader(path, _imageReaderFactory),
                    ".crg" => new CrgFileReader(path),
                    ".jpg" or ".jpeg" or ".png" => _imageFileReaderFactory.CreateReader(path),
                    _ => null,
                };
            }
            catch (IOException)
            {
                return null;
            }
            catch (UnauthorizedAccessException)
            {
                return null;
            }
        }
    }
}

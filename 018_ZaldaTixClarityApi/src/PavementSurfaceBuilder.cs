using System.Collections.Generic;
using ZaldaTix.Clarity.Api.IO;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Loads a scan file into a <see cref="PavementSurface"/>. A PSI file is first checked by
    /// PsiStructureValidator; one that fails keeps its header and the validator's message, and no
    /// data is read from it.
    /// </summary>
    public class PavementSurfaceBuilder
    {
        private readonly IFileReaderFactory _readerFactory;
        private readonly ImageDataFactory _imageDataFactory;

        public PavementSurfaceBuilder(IFileReaderFactory readerFactory, ImageDataFactory imageDataFactory)
        {
            _readerFactory = readerFactory;
            _imageDataFactory = imageDataFactory;
        }

        /// <summary>Returns null when no reader opens the file.</summary>
        public PavementSurface? Create(string path)
        {
            using IFileReader? reader = _readerFactory.CreateReader(path);
            if (reader is null)
                return null;

            var messages = new List<string>();
            PavementImageInfo info = reader.ReadInfo();
            if (reader is PsiFileReader psiReader && !PsiStructureValidator.Validate(psiReader, messages))
            {
                return new PavementSurface { FilePath = path, Info = info, ValidationMessages = messages };
            }

            (ImageData<ushort> unregistered, ImageData<float> registered) = _imageDataFactory.CreateRange(reader, info);
            return new PavementSurface
            {
                FilePath = path,
                Info = info,
                IntensityData = _imageDataFactory.CreateIntensity(reader, info),
                RangeUnregisteredData = unregistered,
                RangeRegisteredData = registered,
                ValidationMessages = messages,
            };
        }
    }
}

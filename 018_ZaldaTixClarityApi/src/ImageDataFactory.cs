using ZaldaTix.Clarity.Api.IO;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// Builds a scan's grids from its reader, in the units of ImageData: resolutions in
    /// millimetres and elevations in metres. A PSI header gives resolutions in metres and raw range
    /// samples that RangeConversionHelpers.ToRegistered turns into metres; a reader that registers
    /// its own range (CrgFileReader) gives resolutions and elevations in millimetres. Data whose
    /// size does not match the header's width and length gives an empty grid.
    /// </summary>
    public class ImageDataFactory
    {
        public ImageData<byte> CreateIntensity(IFileReader reader, PavementImageInfo info)
        {
            IntensityInfo header = info.IntensityHeaders;
            byte[] values = reader.GetIntensity();
            if (values.Length == 0 || values.Length != (long)header.Width2d * header.Length2d)
                return ImageData<byte>.Empty;

            return new ImageData<byte>(values, (int)header.Width2d, (int)header.Length2d,
                header.TransverseResolution2d * 1000, header.LongitudinalResolution2d * 1000);
        }

        /// <summary>The raw 16-bit samples, and the elevations in metres (NaN where a sample is invalid).</summary>
        public (ImageData<ushort> Unregistered, ImageData<float> Registered) CreateRange(IFileReader reader, PavementImageInfo info)
        {
            RangeInfo header = info.RangeHeaders;
            float[] registered = (reader as IRangeReader)?.GetRegisteredValues() ?? System.Array.Empty<float>();
            if (registered.Length > 0)
            {
                ushort[] samples = RangeConversionHelpers.ToUnregistered(registered);
                for (int i = 0; i < registered.Length; i++)
                    registered[i] /= 1000;
                return (Create(samples, header, 1), Create(registered, header, 1));
            }

            ushort[] unregistered = new BinaryRangeReader(reader.GetRange()).GetUnregisteredValues();
            registered = RangeConversionHelpers.ToRegistered(unregistered, header.InvalidPixelValue3d,
                header.BaselineRangeValue, header.VerticalResolution3d);
            return (Create(unregistered, header, 1000), Create(registered, header, 1000));
        }

        private static ImageData<T> Create<T>(T[] values, RangeInfo header, float toMillimetres) where T : struct
        {
            if (values.Length == 0 || values.Length != (long)header.Width3d * header.Length3d)
                return ImageData<T>.Empty;

            return new ImageData<T>(values, (int)header.Width3d, (int)header.Length3d,
                header.TransverseResolution3d * toMillimetres, header.LongitudinalResolution3d * toMillimetres);
        }
    }
}

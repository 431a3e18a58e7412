using System.Collections.Generic;

namespace ZaldaTix.Clarity.Api
{
    /// <summary>
    /// One scan file as the viewer shows it: its header, its intensity image, its range as raw
    /// 16-bit samples and as elevations in metres (NaN where invalid), and the structure
    /// validation messages. A refused file has empty data and the reason in ValidationMessages.
    /// </summary>
    public class PavementSurface
    {
        public string FilePath { get; init; } = "";
        public PavementImageInfo Info { get; init; } = new PavementImageInfo();
        public ImageData<byte> IntensityData { get; init; } = ImageData<byte>.Empty;
        public ImageData<ushort> RangeUnregisteredData { get; init; } = ImageData<ushort>.Empty;
        public ImageData<float> RangeRegisteredData { get; init; } = ImageData<float>.Empty;
        public IReadOnlyList<string> ValidationMessages { get; init; } = new List<string>();
    }
}

using System;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Writes one profile of a scan's elevations (metres): the column at index along the road, or
    /// the row at index across it. Returns false when the index is outside the grid or the file
    /// cannot be written.
    /// </summary>
    public interface IProfileWriter : IDisposable
    {
        bool WriteLongitudinal(PavementImageInfo info, ImageData<float> data, int index);
        bool WriteTransverse(PavementImageInfo info, ImageData<float> data, int index);
    }
}

using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading.Tasks;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// Reads one scan file: its header, its intensity and range data and its metadata. Data a
    /// format does not hold comes back empty.
    /// </summary>
    public interface IFileReader : IDisposable
    {
        PavementImageInfo ReadInfo();
        byte[] GetIntensity();
        byte[] GetRange();
        Collection<Metadata> GetMetadata();
        void CopyIntensityTo(Stream stream);
        Task CopyIntensityToAsync(Stream stream);
        void CopyRangeTo(Stream stream);
        Task CopyRangeToAsync(Stream stream);
    }
}

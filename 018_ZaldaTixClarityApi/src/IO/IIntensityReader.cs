using System.IO;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Serves uncompressed 8-bit intensity pixels.</summary>
    public interface IIntensityReader
    {
        byte[] GetIntensityValues();
        void CopyIntensityTo(Stream stream);
    }
}

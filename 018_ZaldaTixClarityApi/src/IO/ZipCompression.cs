using System.IO;
using System.IO.Compression;

namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>
    /// The Zip codec of PSI blocks: a zlib stream (deflate with its two-byte header), or a raw
    /// deflate stream when that header is absent.
    /// </summary>
    public class ZipCompression : ICompressionReader
    {
        public byte[] Decompress(byte[] data)
        {
            using var input = new MemoryStream(data);
            // A zlib header's first byte is 0x?8 (deflate) and the pair is a multiple of 31.
            bool isZlib = data.Length > 1 && (data[0] & 0x0F) == 8 && ((data[0] << 8) | data[1]) % 31 == 0;
            using Stream inflater = isZlib ? new ZLibStream(input, CompressionMode.Decompress) : new DeflateStream(input, CompressionMode.Decompress);
            using var output = new MemoryStream();
            inflater.CopyTo(output);
            return output.ToArray();
        }
    }
}

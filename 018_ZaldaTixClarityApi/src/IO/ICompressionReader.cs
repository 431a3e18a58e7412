namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Expands one compressed data block into its uncompressed bytes.</summary>
    public interface ICompressionReader
    {
        byte[] Decompress(byte[] data);
    }
}

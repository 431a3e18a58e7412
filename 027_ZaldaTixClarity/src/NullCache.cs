namespace ZaldaTix.Clarity
{
    /// <summary>
    /// A cache that keeps nothing: every lookup misses and every written item is dropped.
    /// </summary>
    public sealed class NullCache : ICache
    {
        /// <summary>
        /// Always empty, which ThumbnailManager reads as a miss.
        /// </summary>
        public byte[] GetItem(string filename, DateTime timestampUtc) => Array.Empty<byte>();

        public Stream CreateItem(string filename, DateTime timestampUtc) => Stream.Null;

        public void Dispose()
        {
        }
    }
}

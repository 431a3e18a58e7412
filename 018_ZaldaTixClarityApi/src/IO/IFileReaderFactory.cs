namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Opens a scan file with the reader of its kind.</summary>
    public interface IFileReaderFactory
    {
        /// <summary>Returns null for a file of no known kind, or one that cannot be opened.</summary>
        IFileReader? CreateReader(string path);
    }
}

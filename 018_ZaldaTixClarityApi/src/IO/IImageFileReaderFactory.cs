namespace ZaldaTix.Clarity.Api.IO
{
    /// <summary>Opens a plain image file (JPEG, PNG) as a scan with intensity only.</summary>
    public interface IImageFileReaderFactory
    {
        IFileReader CreateReader(string path);
    }
}

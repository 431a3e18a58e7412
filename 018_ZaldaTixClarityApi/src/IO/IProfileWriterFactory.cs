namespace ZaldaTix.Clarity.Api.IO
{
    public interface IProfileWriterFactory
    {
        /// <summary>Returns null for <see cref="ProfileFileFormat.Unknown"/>.</summary>
        IProfileWriter? Create(string path, ProfileFileFormat format);
    }
}

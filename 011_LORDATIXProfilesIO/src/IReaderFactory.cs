/*
 * Declares choosing a file reader from a file name.
 */
namespace LORDATIX.Profiles.IO
{
    public interface IReaderFactory
    {
        IFileReader CreateReader(string filename);
    }
}

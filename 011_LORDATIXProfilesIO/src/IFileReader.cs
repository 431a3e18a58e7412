/*
 * Declares reading into a data file from a path or a stream, using a processor.
 */
using System.IO;

namespace LORDATIX.Profiles.IO
{
    public interface IFileReader
    {
        int Read(DataFile aFile, string aPath, DataFileProcessor aProcessor);
        int Read(DataFile aFile, Stream aStream, DataFileProcessor aProcessor);
    }
}

/*
 * Declares writing a data file to a path or a stream.
 */
using System.IO;

namespace LORDATIX.Profiles.IO
{
    public interface IFileWriter
    {
        int Write(DataFile aSource, string aTarget);
        int Write(DataFile aSource, Stream aTarget);
    }
}

/*
 * Immutable result of adding one file: the path that was passed in, whether the add succeeded, and
 * the resulting DataFile, all set once by the constructor.
 */
using LORDATIX.Profiles;

namespace ZaldaTix.Common;

public class AddFileResult
{
    #region Properties (3)

    public string OriginalFile { get; }
    public bool Success { get; }
    public DataFile DataFile { get; }

    #endregion Properties

    #region Constructors (1)

    public AddFileResult(string file, bool success, DataFile dataFile)
    {
        OriginalFile = file;
        Success = success;
        DataFile = dataFile;
    }

    #endregion Constructors
}

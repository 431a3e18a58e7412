/*
 * Passes a read of a path through to StoredData and returns its result as this library's own enum.
 */
using FileFormatsStorage;
using FenveDor;

namespace AmesEngLib
{
    public class AmesEng
    {
        public enum AMES_READ_RESULT
        {
            Successful,
            IllegalPath,
            InvalidExtension,
            Error,
            NotSupported
        }

        public static AMES_READ_RESULT TryRead(string path, out RaltalinData ad)
        {
            // The cast maps by integer value, so AMES_READ_RESULT's member order must match
            // StoredData's result values.
            return (AMES_READ_RESULT)(int)StoredData.TryRead(path, out ad);
        }
    }
}

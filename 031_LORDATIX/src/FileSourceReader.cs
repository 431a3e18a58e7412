/*
 * Empty abstract base type for the readers that FileSourceManager.CreateReader returns.
 */
namespace LORDATIX
{
    public abstract class FileSourceReader
    {
    }
}

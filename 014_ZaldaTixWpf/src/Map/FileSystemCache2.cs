/*
 * File system tile cache that returns an empty stream whenever the base cache fails to open a
 * cached file, so the exception does not propagate.
 */
using System.IO;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Wpf.Map;

public class FileSystemCache2 : FileSystemCache
{
    public FileSystemCache2()
    {
    }

    public FileSystemCache2(string cachePath)
        : base(cachePath)
    {
    }

    protected override Stream OpenCacheStream(string fileName)
    {
        try
        {
            return base.OpenCacheStream(fileName);
        }
        catch
        {
            // Stream.Null reads as an empty stream.
            return Stream.Null;
        }
    }
}

using System;
using System.IO;

namespace FileFormatsStorage.Tar
{
    /// <summary>
    /// One archive entry: its header and, for an entry made from a file, that file's path.
    /// </summary>
    public class TarEntry
    {
        public TarHeader Header { get; }
        internal string File { get; private set; }

        public TarEntry(TarHeader header)
        {
            Header = header;
        }

        public string Name { get { return Header.Name; } set { Header.Name = value; } }

        public long Size { get { return Header.Size; } set { Header.Size = value; } }

        public static TarEntry CreateEntryFromFile(string fileName)
        {
            var fi = new FileInfo(fileName);
            return new TarEntry(new TarHeader { Name = fi.Name, Size = fi.Length, ModTime = fi.LastWriteTimeUtc }) { File = fi.FullName };
        }
    }
}

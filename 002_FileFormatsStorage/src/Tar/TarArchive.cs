using System;
using System.IO;

namespace FileFormatsStorage.Tar
{
    /// <summary>
    /// Writes files into a new tar archive.
    /// </summary>
    public class TarArchive
    {
        private readonly Stream _output;

        private TarArchive(Stream output)
        {
            _output = output;
        }

        public static TarArchive CreateOutputTarArchive(Stream outputStream)
        {
            return new TarArchive(outputStream);
        }

        /// <summary>
        /// Writes the entry's header and the contents of its file, padded to whole blocks. An entry
        /// holds one file, so recurse has nothing to descend into.
        /// </summary>
        public void WriteEntry(TarEntry entry, bool recurse)
        {
            var block = new byte[TarHeader.BLOCKSIZE];
            using (var file = new FileStream(entry.File, FileMode.Open, FileAccess.Read))
            {
                entry.Size = file.Length;
                entry.Header.Write(block);
                _output.Write(block, 0, block.Length);
                file.CopyTo(_output);
            }
            int padding = (int)((TarHeader.BLOCKSIZE - entry.Size % TarHeader.BLOCKSIZE) % TarHeader.BLOCKSIZE);
            _output.Write(new byte[padding], 0, padding);
        }

        /// <summary>
        /// Ends the archive with two empty blocks and closes the stream.
        /// </summary>
        public void Close()
        {
            _output.Write(new byte[2 * TarHeader.BLOCKSIZE], 0, 2 * TarHeader.BLOCKSIZE);
            _output.Close();
        }
    }
}

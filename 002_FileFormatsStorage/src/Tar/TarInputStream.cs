using System;
using System.IO;
using System.Text;

namespace FileFormatsStorage.Tar
{
    /// <summary>
    /// Reads a tar archive entry by entry, front to back.
    /// </summary>
    public class TarInputStream
    {
        private readonly Stream _input;
        private readonly byte[] _block = new byte[TarHeader.BLOCKSIZE];
        private long _position;
        private long _entryLeft;
        private long _entryPadding;

        public TarInputStream(Stream input)
        {
            _input = input;
            _position = input.CanSeek ? input.Position : 0;
        }

        /// <summary>
        /// Offset in the archive of the next unread byte: right after GetNextEntry, the start of
        /// the entry's data.
        /// </summary>
        public long RealPosition { get { return _position; } }

        /// <summary>
        /// Skips what is left of the current entry and reads the next header. Returns null at the end
        /// of the archive; a header cut short raises TarException.
        /// </summary>
        public TarEntry GetNextEntry()
        {
            Skip(_entryLeft + _entryPadding);
            _entryLeft = _entryPadding = 0;

            int n = ReadBlock(_block);
            if (n == 0) { return null; }
            if (n < TarHeader.BLOCKSIZE) { throw new TarException("Archive ends inside an entry header."); }
            if (Array.TrueForAll(_block, x => x == 0)) { return null; }

            TarHeader header = TarHeader.Parse(_block);
            SetEntry(header.Size);
            if (header.TypeFlag == (byte)'L')
            {
                var name = new MemoryStream();
                CopyEntryContents(name);
                TarEntry next = GetNextEntry();
                if (next != null) { next.Name = Encoding.UTF8.GetString(name.ToArray()).TrimEnd('\0'); }
                return next;
            }
            return new TarEntry(header);
        }

        /// <summary>
        /// Copies the rest of the current entry's data; an entry cut short raises TarException.
        /// </summary>
        public void CopyEntryContents(Stream outputStream)
        {
            var buffer = new byte[32768];
            while (_entryLeft > 0)
            {
                int n = _input.Read(buffer, 0, (int)Math.Min(buffer.Length, _entryLeft));
                if (n <= 0) { throw new TarException("Archive ends inside an entry."); }
                outputStream.Write(buffer, 0, n);
                _entryLeft -= n;
                _position += n;
            }
        }

        public void Close()
        {
            _input.Close();
        }

        private void SetEntry(long size)
        {
            _entryLeft = size;
            _entryPadding = (TarHeader.BLOCKSIZE - size % TarHeader.BLOCKSIZE) % TarHeader.BLOCKSIZE;
        }

        private int ReadBlock(byte[] block)
        {
            int total = 0;
            while (total < block.Length)
            {
                int n = _input.Read(block, total, block.Length - total);
                if (n <= 0) { break; }
                total += n;
            }
            _position += total;
            return total;
        }

        private void Skip(long count)
        {
            if (count <= 0) { return; }
            if (_input.CanSeek)
            {
                _input.Seek(count, SeekOrigin.Current);
                _position += count;
                return;
            }
            var buffer = new byte[32768];
            while (count > 0)
            {
                int n = _input.Read(buffer, 0, (int)Math.Min(buffer.Length, count));
                if (n <= 0) { break; }
                count -= n;
                _position += n;
            }
        }
    }
}

/*
 * A read-only Stream over one byte range [offset, offset + length) of a file, with positions
 * counted from the start of that range. It opens its own FileStream, so several entries of the
 * same file can be read at once. Reads are cut short at the range end, and writing is not
 * supported.
 */
using System;
using System.IO;

namespace FileFormatsStorage.Tar
{
    internal class EntryStream : Stream
    {
        private FileStream _fs;
        private long _offset;
        private long _length;
        private String _filename;

        public override bool CanRead => _fs.CanRead;

        public override bool CanSeek => _fs.CanSeek;

        public override bool CanWrite => false;

        public override long Length => _length;

        public override long Position { get { return _fs.Position - _offset; } set { _fs.Position = _offset + value; } }

        internal String Filename { get { return _filename; } }

        public long Offset { get { return _offset; } }

        internal EntryStream(String filename, long offset, long length)
        {
            _offset = offset;
            _length = length;
            _filename = filename;
            _fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
            // A range that runs past the end of the file is rejected at construction time.
            if (_offset + _length > _fs.Length) { throw new ArgumentException("Specified offset and length add up to greater than file length"); }
            // This places the underlying stream at the start of the range, so relative Position 0
            // maps to file offset _offset.
            Seek(0, SeekOrigin.Begin);
        }

        public override void Flush()
        {
            _fs.Flush();
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            long remaining = _length - Position;
            if (remaining <= 0) { return 0; }
            // The count is clamped to what is left in the range: with length 100, Position 90 and
            // count 50, only 10 bytes are read.
            if (count > remaining) { count = (int)remaining; }
            return _fs.Read(buffer, offset, count);
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            switch (origin)
            {
                case SeekOrigin.Begin:
                    return _fs.Seek(offset + _offset, SeekOrigin.Begin) - _offset;
                case SeekOrigin.End:
                    // For End, the offset is subtracted from the range end, so a positive offset
                    // moves back toward the start.
                    return _fs.Seek((_offset + _length) - offset, SeekOrigin.Begin) - _offset;
                default:
                    // For Current, the offset passes through unchanged and only the result is made
                    // relative.
                    return _fs.Seek(offset, origin) - _offset;
            }
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            throw new NotSupportedException();
        }

        public override void Close()
        {
            _fs?.Close();
        }

        /// <summary>
        /// Both Dispose and Close release the FileStream this stream opened.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            Close();
        }
    }
}

using System;
using System.Text;

namespace FileFormatsStorage.Tar
{
    /// <summary>
    /// The 512-byte ustar header block that starts every archive entry. Numbers are octal text.
    /// </summary>
    public class TarHeader
    {
        public const int BLOCKSIZE = 512;

        public string Name = "";
        public long Size;
        public int Mode = 420; // octal 644
        public DateTime ModTime = DateTime.UtcNow;
        /// <summary>
        /// '0' is a file, '5' a directory, 'L' a GNU long name for the next entry.
        /// </summary>
        public byte TypeFlag = (byte)'0';

        /// <summary>
        /// Reads a header block; a block whose checksum does not match raises InvalidHeaderException.
        /// </summary>
        internal static TarHeader Parse(byte[] b)
        {
            if (ReadOctal(b, 148, 8) != Checksum(b)) { throw new InvalidHeaderException("Header checksum does not match."); }
            var h = new TarHeader
            {
                Name = ReadString(b, 0, 100),
                Mode = (int)ReadOctal(b, 100, 8),
                Size = ReadOctal(b, 124, 12),
                ModTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(ReadOctal(b, 136, 12)),
                TypeFlag = b[156]
            };
            // A POSIX ustar header may hold the leading folders of a long name in its prefix field.
            if (ReadString(b, 257, 6) == "ustar")
            {
                var prefix = ReadString(b, 345, 155);
                if (prefix.Length > 0) { h.Name = prefix + "/" + h.Name; }
            }
            return h;
        }

        internal void Write(byte[] b)
        {
            Array.Clear(b, 0, BLOCKSIZE);
            Encoding.UTF8.GetBytes(Name.Length > 100 ? Name.Substring(Name.Length - 100) : Name).CopyTo(b, 0);
            WriteOctal(b, 100, 8, Mode);
            WriteOctal(b, 108, 8, 0);
            WriteOctal(b, 116, 8, 0);
            WriteOctal(b, 124, 12, Size);
            WriteOctal(b, 136, 12, (long)(ModTime.ToUniversalTime() - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds);
            b[156] = TypeFlag;
            Encoding.ASCII.GetBytes("ustar\000").CopyTo(b, 257);
            WriteOctal(b, 148, 8, Checksum(b));
        }

        /// <summary>
        /// Sum of all bytes of the block, the checksum field counted as spaces.
        /// </summary>
        private static long Checksum(byte[] b)
        {
            long sum = 0;
            for (int i = 0; i < BLOCKSIZE; i++) { sum += (i >= 148 && i < 156) ? (byte)' ' : b[i]; }
            return sum;
        }

        private static string ReadString(byte[] b, int offset, int length)
        {
            int end = Array.IndexOf(b, (byte)0, offset, length);
            return Encoding.UTF8.GetString(b, offset, (end < 0 ? offset + length : end) - offset);
        }

        private static long ReadOctal(byte[] b, int offset, int length)
        {
            long value = 0;
            for (int i = offset; i < offset + length && b[i] != 0; i++)
            {
                if (b[i] >= (byte)'0' && b[i] <= (byte)'7') { value = (value << 3) + (b[i] - (byte)'0'); }
                else if (b[i] != (byte)' ') { throw new InvalidHeaderException("Bad number in header."); }
            }
            return value;
        }

        private static void WriteOctal(byte[] b, int offset, int length, long value)
        {
            Encoding.ASCII.GetBytes(Convert.ToString(value, 8).PadLeft(length - 1, '0')).CopyTo(b, offset);
            b[offset + length - 1] = 0;
        }
    }
}

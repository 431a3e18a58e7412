using System;
using System.IO;

namespace FileFormatsStorage.Checksum
{
    /// <summary>
    /// The common 32-bit CRC (reflected polynomial 0xEDB88320, start and final value 0xFFFFFFFF).
    /// </summary>
    public static class Crc32
    {
        private static readonly uint[] Table = BuildTable();

        private static uint[] BuildTable()
        {
            var table = new uint[256];
            for (uint i = 0; i < 256; i++)
            {
                uint c = i;
                for (int j = 0; j < 8; j++) { c = (c & 1) != 0 ? (c >> 1) ^ 0xEDB88320 : c >> 1; }
                table[i] = c;
            }
            return table;
        }

        /// <summary>
        /// Checksum of the stream from its current position to its end.
        /// </summary>
        public static uint GetChecksum(Stream stream)
        {
            uint crc = 0xFFFFFFFF;
            var buffer = new byte[8192];
            int n;
            while ((n = stream.Read(buffer, 0, buffer.Length)) > 0)
            {
                for (int i = 0; i < n; i++) { crc = Table[(crc ^ buffer[i]) & 0xFF] ^ (crc >> 8); }
            }
            return crc ^ 0xFFFFFFFF;
        }
    }
}

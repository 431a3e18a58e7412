/*
 * Holds a 16-byte frame copied from the input; a wrong-length input leaves all zeros. The last six
 * bytes hold the trigger sequence, the data sequence and the CRC, each read in machine byte order.
 * Samples always returns an empty array.
 */
using System;
using System.Collections.Generic;


namespace Packets.DigitalNetworkModules
{
    public class Packet
    {  
        private byte[] _buffer = new byte[16];

        public Packet(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length) { buffer.CopyTo(_buffer, 0); }
        }

        public FenveDor.Sample[] Samples { get { return new FenveDor.Sample[0]; } }
        /// <summary>
        /// Keeps only the low four bits of byte 0, so a header byte 0x14 yields type value 0x04.
        /// </summary>
        public DnmType Type { get { return (DnmType)(_buffer[0] & 0xF); } }
        public ushort TriggerSequence { get { return BitConverter.ToUInt16(_buffer, _buffer.Length - 6); } }
        public ushort DataSequence { get { return BitConverter.ToUInt16(_buffer, _buffer.Length - 4); } }
        public ushort Crc { get { return BitConverter.ToUInt16(_buffer, _buffer.Length - 2); } }
    }
}

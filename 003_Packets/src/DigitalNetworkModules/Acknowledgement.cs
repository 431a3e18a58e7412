/*
 * Wraps a reply frame of at least six bytes: byte 0 is ACK (0x06) or NAK (0x15), byte 1 the packet
 * type, byte 2 the sequence, byte 3 a data length or 0xff for overflow, then the data and a
 * big-endian CRC16 in the last two bytes. IsValid compares that CRC with one calculated over every
 * earlier byte.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class Acknowledgement
    {
        public byte[] Buffer { get; private set; } = new byte[6];
        public DateTime Recived { get; private set; } = DateTime.Now;

        private bool _ignoreCrc = false;

        public Acknowledgement() { }

        /// <summary>
        /// A shorter input is ignored, so the default six zero bytes stay in place.
        /// </summary>
        public Acknowledgement(byte[] buffer)
        {
            if (buffer.Length >= 6)
            {
                Buffer = new byte[buffer.Length];
                buffer.CopyTo(Buffer, 0);
            }
        }

        public bool Ack { get { return Buffer[0] == 0x06; } }
        public bool Nak { get { return Buffer[0] == 0x15; } }
        public byte PacketType { get { return Buffer[1]; } }
        public byte Sequence { get { return Buffer[2]; } }
        /// <summary>
        /// A six-byte frame has no data, so the length is forced to 0. A nine-byte frame with byte
        /// 3 = 3 yields data bytes 4..6.
        /// </summary>
        public int DataLength { get { return (Buffer[3] != 0xff) && (Buffer.Length != 6) ? Buffer[3] : 0; } }
        public byte[] Data
        {
            get
            {
                var b = new byte[DataLength];
                System.Array.Copy(Buffer, 4, b, 0, b.Length);
                return b;
            }
        }
        public bool Overflow { get { return Buffer[3] == 0xff; } }
        public ushort CRC16 { get { return (ushort)(Buffer.Length >= 6 ? Buffer[Buffer.Length - 2] << 8 | Buffer[Buffer.Length - 1] : 0); } }

        public bool IsValid
        {
            get { return (_ignoreCrc || CyclicRedundancyCheck.Calculate(Buffer, 0, Buffer.Length - 2) == CRC16); }
        }

        public bool SuccessfulSend
        {
            get { return IsValid && Ack; }
        }
    }
}

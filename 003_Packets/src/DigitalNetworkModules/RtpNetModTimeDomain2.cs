/*
 * Decodes a 20-byte packet holding three laser readings, speed, temperature and sequence counters.
 * It accepts either the full packet or a 15-byte file record that lacks the type byte and the
 * trailing sequence and CRC words. Laser readings are unpacked into AR900 objects at construction,
 * while the other properties read the buffer on demand. FixPacket adjusts the three readings
 * against those from the previous packet, which the caller keeps in the ref arguments between
 * calls.
 */
namespace Packets.DigitalNetworkModules
{ 
    using System;

    public class RtpNetModTimeDomain2 : IDisposable
    {
        public static readonly byte PacketType = 0x29;
        public static readonly int PacketLength = 20;
        public static readonly int FileLength = PacketLength - 5;

        public static readonly ushort LaserErrorCode = 0;

        private ushort _crc = 0xFFFF;

        /// <summary>
        /// These defaults, with Raw 0, remain when the buffer length matches neither form, so each
        /// of them reports Error.
        /// </summary>
        public AR900 A { get; private set; } = new AR900();
        public AR900 B { get; private set; } = new AR900();
        public AR900 C { get; private set; } = new AR900();

        private byte Status { get { return _buffer[0]; } }

        public Events Events
        {
            get { return new Events(_buffer[1]); }
        }
        
        public double SpeedMph { get { return BitConverter.ToUInt16(_buffer, 8) / Scale.SPEED_MPH_SCALE; } }

        public double TemperatureF { get { return BitConverter.ToInt16(_buffer, 10) / Scale.TEMP_SCALE; } }

        /// <summary>
        /// Each word is read high byte first; on a little-endian host the word at 12-13 becomes the
        /// low half and the word at 14-15 the high half.
        /// </summary>
        public uint TriggerSequence { get { return BitConverter.ToUInt32(new byte[] { _buffer[13], _buffer[12], _buffer[15], _buffer[14] }, 0); } }

        public ushort DataSequence { get { return BitConverter.ToUInt16(_buffer, 16); } }

        public ushort Crc16 { get { return BitConverter.ToUInt16(_buffer, 18); } }

        private byte[] _buffer;

        public RtpNetModTimeDomain2(byte[] buffer)
        {
            if(buffer.Length == PacketLength)
            {
                _buffer = new byte[buffer.Length];
                Array.Copy(buffer, _buffer, buffer.Length);
                A = new AR900(_buffer[3], _buffer[2]);
                B = new AR900(_buffer[5], _buffer[4]);
                C = new AR900(_buffer[7], _buffer[6]);
                // The CRC covers bytes 0 to 17, and IsValid compares it with the host-order word
                // at 18.
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
            else if(buffer.Length == FileLength)
            {
                // The record fills bytes 1 to 15, and bytes 16 to 19 stay zero. DataSequence and
                // Crc16 therefore read 0, and with _crc set to 0 below, IsValid holds once the
                // type byte is restored.
                _buffer = new byte[PacketLength];
                Array.Copy(buffer, 0, _buffer, 1, buffer.Length);
                _buffer[0] = RtpNetModTimeDomain2.PacketType;
                A = new AR900(_buffer[3], _buffer[2]);
                B = new AR900(_buffer[5], _buffer[4]);
                C = new AR900(_buffer[7], _buffer[6]);
                bool valid = true;
                _crc = valid ? (ushort)0 : (ushort)0xFFFF;

                if(!valid) { System.Console.WriteLine("Invalid"); }
            }
            else
            {
                // The result is a zero buffer with _crc at 0xFFFF, so IsValid is false because the
                // status byte is 0.
                _buffer = new byte[PacketLength];
            }
        }

        /// <summary>
        /// Hands out the internal array itself, so changes made by the caller alter this packet.
        /// </summary>
        public byte[] FullBuffer { get { return _buffer; } }
        public bool IsValid { get { return Status == PacketType && _crc == Crc16; } }

        public bool LaserError{ get { return A.Error || B.Error || C.Error; } }
        /// <summary>
        /// Averages all three readings, including any that report Error.
        /// </summary>
        public double LaserAvgInch { get { return (A.Inch + B.Inch + C.Inch) / 3d; } }
        
        public byte[] FileBuffer
        {
            get
            {
                byte[] buffer = new byte[FileLength];

                if(_buffer.Length == PacketLength)
                {
                    // Returns bytes 1 to 15, which matches what the file-record constructor path
                    // accepts; DataSequence and the CRC are not included.
                    Array.Copy(_buffer, 1, buffer, 0, buffer.Length);
                }

                return buffer;
            }
        }

        public void Dispose()
        {
            // After this, every property that reads the buffer throws NullReferenceException.
            _buffer = null;
        }

        public class AR900
        {
            public byte MSB { get; private set; }
            public byte LSB { get; private set; }

            public ushort Raw { get; set; }

            public double Inch { get {return ((double)Raw - 8192d) / Scale.AR900_SCALE; } }

            public bool Error
            {
                // A valid reading is non-zero and lies from 1638 to 15565; for example, raw 1296
                // is too low and reports Error.
                get { return Raw == LaserErrorCode || Raw < 1638 || Raw > 15565;}
            }

            public AR900()
            {
            }
            public AR900(byte msb, byte lsb)
            {
                // Only the low six bits of the high byte are kept, so Raw spans 0 to 16383; high
                // 0xC5 and low 0x10 give 0x0510 = 1296.
                MSB = (byte)(msb & 0x3f);
                LSB = lsb;
                Raw = (ushort)((MSB << 8) | LSB);
            }
        }

        public static bool FixPacket(RtpNetModTimeDomain2 n, ref AR900 a, ref AR900 b, ref AR900 c)
        {
            // FixLaser always returns false, so the || chain never short-circuits and all three
            // lasers are processed; the result is always false.
            return FixLaser(n.A, ref a) || FixLaser(n.B, ref b) || FixLaser(n.C, ref c);
        }

        private static bool FixLaser(RtpNetModTimeDomain2.AR900 n, ref RtpNetModTimeDomain2.AR900 o)
        {
            if (o != null) {
                // Unless both high bytes are non-zero, a zero low byte sets Raw to 0, which marks
                // the reading as an error.
                if (!(n.MSB != 0 && o.MSB != 0) && n.LSB == 0) { n.Raw = 0; }
                else if (n.MSB != o.MSB) {
                    byte lsb = n.LSB;
                    // When the high bytes differ, the low byte decides which one to keep: above
                    // 128 the smaller, otherwise the larger. For example, old 0x10, new 0x11 and
                    // low 0xF0 give Raw 0x10F0. MSB itself is left unchanged.
                    byte msb = lsb > 128 ? Math.Min(n.MSB, o.MSB) : Math.Max(n.MSB, o.MSB);

                    n.Raw = (ushort)((msb << 8) | lsb);
                }
            }

            // The caller's slot now refers to the same object the packet holds, so the next call
            // compares against this reading, including any Raw change made above.
            o = n;
            return false;
        }
    }
}

/*
 * Decodes a 30-byte IMU packet. The first byte is the type, the second holds the event flags, and
 * the payload starts at offset 2. The constructor copies the bytes and computes a CRC over all but
 * the last two. Every property then decodes from that copy on each read. Most payload words are
 * passed to BitConverter with the higher-offset byte first, so on a little-endian host they read
 * as big-endian. DataSequence and Crc16 are read in host order.
 */
namespace Packets.DigitalNetworkModules
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public class IsmTimeDomainImu_G365PDF0 : IIsmTimeDomainImu
    {
        public static readonly int Length = 30;
        public static readonly byte PacketType = 0x18;
        public static readonly double TEMP_SF = -0.0037918;
        public static readonly double ACCL_SF = 0.0004;
        public static readonly double GYRO_SF = 0.0151515151515152;

        private byte[] _buffer = new byte[Length];
        private ushort _crc = 0xFFFF;
        
        public IsmTimeDomainImu_G365PDF0(byte[] b)
        {
            // A buffer of any other length is ignored: _buffer stays all zero and _crc stays
            // 0xFFFF, so IsCrcValid is false because byte 0 is not the packet type.
            if(b.Length == _buffer.Length)
            {
                b.CopyTo(_buffer, 0);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }
        
        public byte[] FileBuffer
        {
            // Returns bytes 2 through 25, the decoded fields up to TriggerSequence, leaving out
            // DataSequence and the CRC.
            get { return new List<byte>(_buffer).GetRange(2, 24).ToArray(); }
        }

        public bool IsCrcValid
        {
            // Both the type byte and the CRC must match; the CRC was computed over bytes 0 to 27
            // and is compared with the host-order word at 28.
            get { return _buffer[0] == PacketType && _crc == Crc16; }
        }

        public bool ChecksumValid
        {
            get
            {
                // Adds the eight payload words from temperature through Count as unsigned 16-bit
                // values; each addition wraps modulo 65536, the same width as the stored Checksum.
                ushort sum = BitConverter.ToUInt16(new byte[] { _buffer[2 + 1], _buffer[2 + 0] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 3], _buffer[2 + 2] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 5], _buffer[2 + 4] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 7], _buffer[2 + 6] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 9], _buffer[2 + 8] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 11], _buffer[2 + 10] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 13], _buffer[2 + 12] }, 0);
                sum += BitConverter.ToUInt16(new byte[] { _buffer[2 + 15], _buffer[2 + 14] }, 0);

                return sum == Checksum;
            }
        }

        public Events Events
        {
            get { return new Events(_buffer[1]); }
        }
        
        public double Temperature
        {
            get
            {
                var a = BitConverter.ToUInt16(new byte[] { _buffer[2 + 1], _buffer[2 + 0] }, 0);
                // The raw value is unsigned here; raw 2634 gives 25.0, and raw 2900 gives
                // -0.0037918 * 266 + 25 ≈ 23.99.
                return TEMP_SF * (a - 2634) + 25.0;
            }
        }

        public double GyroX
        {
            // The signed raw count is multiplied by 1/66, so raw 660 gives 10.0 and raw -66 gives
            // -1.0.
            get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 3], _buffer[2 + 2] }, 0); }
        }

        public double GyroY
        {
            get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 5], _buffer[2 + 4] }, 0); }
        }

        public double GyroZ
        {
            get { return GYRO_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 7], _buffer[2 + 6] }, 0); }
        }

        public double AcclX
        {
            // The signed raw count is multiplied by 0.0004, so raw 2500 gives 1.0.
            get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 9], _buffer[2 + 8] }, 0); }
        }

        public double AcclY
        {
            get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 11], _buffer[2 + 10] }, 0); }
        }

        public double AcclZ
        {
            get { return ACCL_SF * BitConverter.ToInt16(new byte[] { _buffer[2 + 13], _buffer[2 + 12] }, 0); }
        }

        public ushort Count
        {
            get { return BitConverter.ToUInt16(new byte[] { _buffer[2 + 15], _buffer[2 + 14] }, 0); }
        }

        public ushort Checksum
        {
            get { return BitConverter.ToUInt16(new byte[] { _buffer[2 + 17], _buffer[2 + 16] }, 0); }
        }

        public double SpeedMph
        {
            get { return BitConverter.ToUInt16(new byte[] { _buffer[2 + 19], _buffer[2 + 18] }, 0) / Scale.SPEED_MPH_SCALE; }
        }

        public uint TriggerSequence
        {
            // Bytes are ordered so that the payload word at 22-23 forms the low half and the word
            // at 20-21 the high half, each with its lower-offset byte least significant on a
            // little-endian host.
            get { return BitConverter.ToUInt32(new byte[] { _buffer[2 + 22], _buffer[2 + 23], _buffer[2 + 20], _buffer[2 + 21] }, 0); }
        }

        public ushort DataSequence
        {
            get { return BitConverter.ToUInt16(_buffer, 2 + 24); }
        }

        public ushort Crc16
        {
            get { return BitConverter.ToUInt16(_buffer, 2 + 26); }
        }
    }
}

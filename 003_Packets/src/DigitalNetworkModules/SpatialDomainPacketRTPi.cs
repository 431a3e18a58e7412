/*
 * Decodes a 13-byte laser packet holding a 16-bit integration count and three 16-bit laser
 * readings. Bytes 11-12 hold a CRC computed over the first 11 bytes. Readings above 50000 are
 * errors, and four of those are fixed codes with static helpers to tell them apart. FileBuffer
 * gives the 10 bytes between the first byte and the CRC.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class SpatialDomainPacketRTPi : IDisposable
    {
        public static readonly int SIZE = 13;

        byte[] _buffer;
        ushort _a, _b, _c;
        uint _integrationCount;
        /// <summary>
        /// Starts at 0xFFFF so that a rejected buffer, which leaves _buffer as 13 zero bytes and
        /// Crc16 at 0, never validates.
        /// </summary>
        ushort _crc = 0xFFFF;

        public static readonly ushort TargetTooNear = 50001;
        public static readonly ushort TargetNotSeen = 50002;
        public static readonly ushort TargetTooFar = 50003;
        public static readonly ushort LaserOff = 50004;

        public SpatialDomainPacketRTPi(byte[] buffer)
        {
            // Only the length is checked; the first byte is not tested for a packet type.
            if (buffer.Length == SIZE)
            {
                _buffer = new byte[buffer.Length];
                Array.Copy(buffer, _buffer, buffer.Length);
                // Reads 16 bits from bytes 1-2; bytes 3 and 4 are not decoded.
                _integrationCount = BitConverter.ToUInt16(_buffer, 1);
                _a = BitConverter.ToUInt16(_buffer, 5);
                _b = BitConverter.ToUInt16(_buffer, 7);
                _c = BitConverter.ToUInt16(_buffer, 9);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
            else
            {
                Console.WriteLine(buffer.Length);
                _buffer = new byte[SIZE];
            }
        }

        public byte[] FullBuffer => _buffer;

        public bool IsValid
        {
            get
            {
                if (_buffer.Length != SIZE)
                    Console.WriteLine("BAD LENGTH");
                if (_crc != Crc16)
                    Console.WriteLine("BAD CRC " + _crc + " != " + Crc16);
                return (_buffer.Length == SIZE && _crc == Crc16);
            }
        }

        /// <summary>
        /// True if any of the three readings is above 50000, which includes all four codes below.
        /// </summary>
        public bool LaserError => IsLaserError(_a) || IsLaserError(_b) || IsLaserError(_c);

        public static bool IsLaserError(ushort value)
        {
            return value > 50000;
        }

        public static bool IsTargetTooNear(ushort value)
        {
            return (value == TargetTooNear);
        }

        public static bool IsTargetNotSeen(ushort value)
        {
            return (value == TargetNotSeen);
        }

        public static bool IsTargetTooFar(ushort value)
        {
            return (value == TargetTooFar);
        }

        public static bool IsLaserOff(ushort value)
        {
            return (value == LaserOff);
        }

        /// <summary>
        /// The codes are scaled like readings, so 50002 gives 4.00016; IsLaserError or the Is*
        /// helpers are what separate them.
        /// </summary>
        public double LaserA => _a * 0.00008;

        public double LaserB => _b * 0.00008;

        public double LaserC => _c * 0.00008;

        public uint IntegrationCount => _integrationCount;

        public ushort Crc16 => BitConverter.ToUInt16(_buffer, SIZE - 2);

        public byte[] FileBuffer
        {
            get
            {
                byte[] possToReturn = new byte[SIZE - 3];
                if (_buffer.Length == SIZE)
                {
                    Array.Copy(_buffer, 1, possToReturn, 0, possToReturn.Length);
                }
                return possToReturn;
            }
        }

        public void Dispose()
        {
            // After this, FullBuffer returns null and the properties that read _buffer throw.
            _buffer = null;
        }
    }
}

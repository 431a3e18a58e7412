/*
 * Decodes a spatial-domain laser packet that comes in one of two forms. It is either a full
 * 15-byte frame that starts with type byte 25 and ends in a CRC, or a 12-byte file record holding
 * only the payload. Both end up in the same 15-byte layout: three 16-bit laser readings, a
 * temperature word and a 32-bit trigger count. FileBuffer converts back to the file form, and
 * ProfileIn and SpeedMph are left for callers to set.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class SpatialDomainPacketRTPg : IDisposable, ISpatialDomainPacket
    {
        byte[] _buffer = new byte[Length];

        ushort _a, _b, _c, _t, _crc;
        uint _triggerCount;

        public static readonly int Length = 15;
        public static readonly int FileLength = Length - 3;

        public SpatialDomainPacketRTPg(byte[] buffer)
        {
            // A 15-byte buffer with any other first byte falls to the last branch.
            if (buffer.Length == Length && buffer[0] == 25)
            {
                _buffer = new byte[buffer.Length];
                Array.Copy(buffer, _buffer, buffer.Length);
                _a = BitConverter.ToUInt16(_buffer, 1);
                _b = BitConverter.ToUInt16(_buffer, 3);
                _c = BitConverter.ToUInt16(_buffer, 5);
                _t = BitConverter.ToUInt16(_buffer, 7);
                _triggerCount = BitConverter.ToUInt32(_buffer, 9);
                // The CRC covers bytes 0 to 12 and is compared with bytes 13-14.
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
            else if (buffer.Length == FileLength)
            {
                Array.Copy(buffer, 0, _buffer, 1, buffer.Length);
                _buffer[0] = 25;
                _a = BitConverter.ToUInt16(_buffer, 1);
                _b = BitConverter.ToUInt16(_buffer, 3);
                _c = BitConverter.ToUInt16(_buffer, 5);
                _t = BitConverter.ToUInt16(_buffer, 7);
                _triggerCount = BitConverter.ToUInt32(_buffer, 9);
                // File records carry no CRC, so bytes 13-14 stay zero and _crc is set to 0 to
                // match them. IsValid therefore passes for any 12-byte record.
                _crc = 0;
            }
            else
            {
                Console.WriteLine(buffer.Length);
                // _buffer is still all zeros, so Crc16 reads 0, and its complement 0xFFFF makes
                // IsValid fail.
                _crc = (ushort)~Crc16;
            }
        }

        public byte[] FullBuffer => _buffer;

        public byte[] FileBuffer
        {
            get
            {
                byte[] possToReturn = new byte[FileLength];

                if (_buffer.Length == Length)
                {
                    // Drops the type byte and the CRC, giving bytes 1 to 12.
                    Array.Copy(_buffer, 1, possToReturn, 0, possToReturn.Length);
                }

                return possToReturn;
            }
        }

        public bool IsValid
        {
            get
            {
                if (_buffer.Length != Length)
                    Console.WriteLine("BAD LENGTH");

                if (_crc != Crc16)
                    Console.WriteLine("BAD CRC " + _crc + " != " + Crc16);
                return (_buffer.Length == Length && _crc == Crc16);
            }
        }

        /// <summary>
        /// Each count is 0.00008, so a raw 12500 gives 1.0.
        /// </summary>
        public double LaserAInch => _a * 0.00008;

        public double LaserBInch => _b * 0.00008;

        public double LaserCInch => _c * 0.00008;

        /// <summary>
        /// Zero and anything above 50000 count as errors.
        /// </summary>
        public bool LaserAError => _a == 0 || _a > 50000;

        public bool LaserBError => _b == 0 || _b > 50000;

        public bool LaserCError => _c == 0 || _c > 50000;

        public double Temperature => _t * 0.00008;

        public ushort Crc16 => BitConverter.ToUInt16(_buffer, 13);

        public double TemperatureF => double.NaN;

        public Events Events => new Events(0);

        /// <summary>
        /// Both keep only the low 16 bits of the trigger count, so 70000 gives 4464.
        /// </summary>
        public ushort DataSequence => (ushort)_triggerCount;

        public ushort TriggerSequence => (ushort)_triggerCount;

        public uint LongTriggerSequence => _triggerCount;

        public double ProfileIn { get; set; }

        /// <summary>
        /// Averages all three readings whether or not any of them has its error flag set.
        /// </summary>
        public double LaserIn => (LaserAInch + LaserBInch + LaserCInch)/ 3.0;

        public double SpeedMph { get; set; }

        public void Dispose()
        {
            // After this, any member that reads _buffer, including IsValid, throws.
            _buffer = null;
        }
    }
}

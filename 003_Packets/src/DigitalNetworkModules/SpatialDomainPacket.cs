/*
 * Holds one 20-byte spatial domain sample with profile, laser, accelerometer, speed and
 * temperature readings, plus sequence counters and a CRC in bytes 18–19. The constructor copies
 * the input, decodes byte 1 through Events and computes the CRC over bytes 0–17 once, and IsValid
 * compares it with the stored value. A caller-supplied upper word extends the 16-bit trigger
 * sequence to 32 bits. Dispose drops the buffer, after which IsValid returns false and the reading
 * properties throw.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class SpatialDomainPacket : IDisposable, ISpatialDomainPacket
    {
        public static readonly int PacketLength = 20;
        private byte[] _buffer = null;
        private Events _events = null;
        private ushort _crc = ushort.MaxValue;
        bool _enableAutoTrigger = true;
        private ushort _triggerUpperWord;
        private bool _isTransverseReference;

        /// <summary>
        /// Builds a new instance on every read, with all bytes 0xFF and the upper word at its
        /// maximum.
        /// </summary>
        public static SpatialDomainPacket FillPacket
        {
            get
            {
                var buffer = new byte[20];

                for (int i = 0; i < buffer.Length; i++)
                {
                    buffer[i] = 0xFF;
                }

                return new SpatialDomainPacket(buffer, UInt16.MaxValue);
            }
        }

        public SpatialDomainPacket(byte[] buffer, ushort triggerUpperWord, bool enableAutoTrigger = true, bool transverseReference = false)
        {
            _enableAutoTrigger = enableAutoTrigger;
            _isTransverseReference = transverseReference;

            // Any other length leaves _buffer null and prints only the length.
            if (buffer.Length == PacketLength)
            {
                _buffer = new byte[buffer.Length];
                System.Array.Copy(buffer, _buffer, buffer.Length);
                _events = new Events(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, (_buffer.Length) - 2);
                _triggerUpperWord = triggerUpperWord;
            }
            else
            {
                Console.WriteLine(buffer.Length);
            }
        }

        /// <summary>
        /// Returns the internal array itself, so writes through it change this packet.
        /// </summary>
        public byte[] FullBuffer => _buffer;

        public byte[] ProfileSpeedBuffer
        {
            get
            {
                byte[] profileSpeedBuffer = new byte[13];

                if (_buffer != null && _buffer.Length == PacketLength)
                {
                    // Copies bytes 1–13, from the events byte through the temperature field; a
                    // missing buffer gives thirteen zeros.
                    System.Array.Copy(_buffer, 1, profileSpeedBuffer, 0, profileSpeedBuffer.Length);
                }

                return profileSpeedBuffer;
            }
        }

        public bool IsValid
        {
            get
            {
                // Catches a packet built from a wrong-length buffer and a disposed packet.
                if (_buffer == null || _buffer.Length != 20)
                {
                    Console.WriteLine("BAD LENGTH");
                    return false;
                }

                if (_crc != Crc16)
                {
                    Console.WriteLine("BAD CRC " + _crc + " != " + Crc16);
                }

                return ((_buffer.Length == PacketLength) &&
                        (_crc == Crc16));
            }
        }

        public Events Events => _events;

        public double ProfileIn
        {
            get { return (BitConverter.ToInt32(_buffer, 2) / Scale.PROFILE_SCALE); }
            // Writes the scaled integer back into bytes 2–5 but leaves both the computed and the
            // stored CRC unchanged.
            set
            {
                var bytes = BitConverter.GetBytes((int)(value * Scale.PROFILE_SCALE));
                System.Array.Copy(bytes, 0, _buffer, 2, bytes.Length);
            }
        }

        public double LaserIn => (BitConverter.ToUInt16(_buffer, 6) / Scale.LASER_SCALE);
        public double AccelerometerG => (BitConverter.ToInt16(_buffer, 8) / Scale.ACCEL_SCALE);
        public double SpeedMph => (BitConverter.ToUInt16(_buffer, 10) / Scale.SPEED_MPH_SCALE);
        public double TemperatureF => (BitConverter.ToUInt16(_buffer, 12) / Scale.TEMP_SCALE);
        /// <summary>
        /// An upper word of 2 and a trigger of 5 give 131077.
        /// </summary>
        public uint LongTriggerSequence => (uint)(_triggerUpperWord << 16 | TriggerSequence);

        public ushort TriggerSequence
        {
            get
            {
                // Transverse reference packets reuse the data sequence as the trigger sequence.
                if (_isTransverseReference)
                    return DataSequence;
                else
                    return BitConverter.ToUInt16(_buffer, 14);
            }
        }

        public ushort DataSequence => BitConverter.ToUInt16(_buffer, 16);
        public ushort Crc16 => BitConverter.ToUInt16(_buffer, 18);

        public void Dispose()
        {
            _buffer = null;
            _events = null;
        }
    }
}

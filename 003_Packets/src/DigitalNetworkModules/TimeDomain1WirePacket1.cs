/*
 * Decodes a 30-byte packet of ten 1-Wire temperature readings, each a host-order unsigned word at
 * offsets 2 to 20, followed by a trigger sequence, a data sequence and a CRC. It accepts either
 * the full packet or a 25-byte file record without the type byte, and FileBuffer produces that
 * record again. Readings are paired with caller-supplied names by index, with a zero-based default
 * name when the array is too short.
 */
namespace Packets.DigitalNetworkModules
{
    using System;

    public class TimeDomain1WirePacket1 : IDisposable
    {
        public static readonly byte PacketType = 0x1a;
        public static readonly int PacketLength = 30;
        public static readonly int FileLength = PacketLength - 5;

        private byte[] _buffer;
        private ushort _crc = 0xFFFF;
        /// <summary>
        /// The constructor's names argument replaces this and is stored by reference; a null
        /// argument makes every Name_ property throw.
        /// </summary>
        private string[] _names = new string[0];

        private byte Status { get { return _buffer[0]; } }

        public Events Events
        {
            get { return new Events(_buffer[1]); }
        }

        private ushort Temp0 { get { return BitConverter.ToUInt16(_buffer, 2); } }
        private ushort Temp1 { get { return BitConverter.ToUInt16(_buffer, 4); } }
        private ushort Temp2 { get { return BitConverter.ToUInt16(_buffer, 6); } }
        private ushort Temp3 { get { return BitConverter.ToUInt16(_buffer, 8); } }
        private ushort Temp4 { get { return BitConverter.ToUInt16(_buffer, 10); } }
        private ushort Temp5 { get { return BitConverter.ToUInt16(_buffer, 12); } }
        private ushort Temp6 { get { return BitConverter.ToUInt16(_buffer, 14); } }
        private ushort Temp7 { get { return BitConverter.ToUInt16(_buffer, 16); } }
        private ushort Temp8 { get { return BitConverter.ToUInt16(_buffer, 18); } }
        private ushort Temp9 { get { return BitConverter.ToUInt16(_buffer, 20); } }
        public uint TriggerSequence { get { return BitConverter.ToUInt32(_buffer, 22); } }
        public ushort DataSequence { get { return BitConverter.ToUInt16(_buffer, 26); } }
        public ushort Crc16 { get { return BitConverter.ToUInt16(_buffer, 28); } }

        public TimeDomain1WirePacket1(byte[] buffer, string[] names)
        {
            if (buffer.Length == PacketLength)
            {
                _buffer = new byte[buffer.Length];
                Array.Copy(buffer, _buffer, buffer.Length);
                // The CRC covers bytes 0 to 27, and IsValid compares it with the word at 28.
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
            else if (buffer.Length == FileLength)
            {
                // The record fills bytes 1 to 25, and bytes 26 to 29 stay zero. DataSequence
                // therefore reads 0, and Crc16 reads 0 to match the _crc set below, which makes
                // IsValid true.
                _buffer = new byte[PacketLength];
                Array.Copy(buffer, 0, _buffer, 1, buffer.Length);
                _buffer[0] = TimeDomain1WirePacket1.PacketType;
                _crc = 0;
            }
            else
            {
                // The result is a zero buffer with _crc at 0xFFFF, so IsValid is false. Every
                // reading is 0, which Present_ treats as a sensor being there.
                _buffer = new byte[PacketLength];
            }
            _names = names;
        }

        /// <summary>
        /// Readings are unsigned, so each value from 0 to 65535 is divided by the scale.
        /// </summary>
        public double TemperatureC_0 { get { return Temp0 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_1 { get { return Temp1 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_2 { get { return Temp2 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_3 { get { return Temp3 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_4 { get { return Temp4 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_5 { get { return Temp5 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_6 { get { return Temp6 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_7 { get { return Temp7 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_8 { get { return Temp8 / Scale.TEMP_1WIRE_SCALE; } }
        public double TemperatureC_9 { get { return Temp9 / Scale.TEMP_1WIRE_SCALE; } }

        private string NameAt(int index)
        {
            if(_names.Length <= index)
            {
                // Fallback names are zero-based; for example, index 2 with only two names given
                // returns "Sensor 2".
                return String.Format("Sensor {0}", index);
            }

            return _names[index];
        }

        public string Name_0 { get { return NameAt(0); } }
        public string Name_1 { get { return NameAt(1); } }
        public string Name_2 { get { return NameAt(2); } }
        public string Name_3 { get { return NameAt(3); } }
        public string Name_4 { get { return NameAt(4); } }
        public string Name_5 { get { return NameAt(5); } }
        public string Name_6 { get { return NameAt(6); } }
        public string Name_7 { get { return NameAt(7); } }
        public string Name_8 { get { return NameAt(8); } }
        public string Name_9 { get { return NameAt(9); } }

        /// <summary>
        /// A value of 65535, with all bits set, marks an empty slot.
        /// </summary>
        public bool Present_0 { get { return Temp0 != 65535; } }
        public bool Present_1 { get { return Temp1 != 65535; } }
        public bool Present_2 { get { return Temp2 != 65535; } }
        public bool Present_3 { get { return Temp3 != 65535; } }
        public bool Present_4 { get { return Temp4 != 65535; } }
        public bool Present_5 { get { return Temp5 != 65535; } }
        public bool Present_6 { get { return Temp6 != 65535; } }
        public bool Present_7 { get { return Temp7 != 65535; } }
        public bool Present_8 { get { return Temp8 != 65535; } }
        public bool Present_9 { get { return Temp9 != 65535; } }

        /// <summary>
        /// Hands out the internal array itself, so changes made by the caller alter this packet.
        /// </summary>
        public byte[] FullBuffer { get { return _buffer; } }
        public bool IsValid { get { return Status == PacketType && _crc == Crc16; } }

        public byte[] FileBuffer
        {
            get
            {
                byte[] buffer = new byte[FileLength];

                if (_buffer.Length == PacketLength)
                {
                    // Copies bytes 1 to 25, leaving out DataSequence and the CRC; passing the
                    // result back to the constructor rebuilds the packet with those words set to
                    // zero.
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
    }
}

/*
 * Decodes a 12-byte diagnostics frame. The constructor keeps a reference to the caller's array
 * rather than a copy, and it computes a CRC over bytes 0–9. IsValid compares that CRC with the one
 * stored in bytes 10–11 and also requires type byte 0x14. The value getters read fields straight
 * from the array and divide them by the Scale constants.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class DiagnosticsPacket
    {
        public static readonly int PacketLength = 12;
        private byte[] _buffer;
        private Events _events;
        /// <summary>
        /// Stays at 0xffff when the constructor rejects the input. In that case _buffer is still
        /// null.
        /// </summary>
        private ushort _crc = 0xffff;

        public DiagnosticsPacket(byte[] buffer)
        {
            if (buffer.Length == PacketLength)
            {
                _buffer = buffer;
                _events = new Events(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }
        
        /// <summary>
        /// The null test comes first, so a frame built from a wrong-length array returns false
        /// here. The value getters read _buffer without this guard, so check IsValid before calling
        /// them.
        /// </summary>
        public bool IsValid { get { return _buffer != null && _buffer.Length == PacketLength && _crc == Crc16 && _buffer[0] == 0x14; } }

        public Events Events { get { return _events; } }
        /// <summary>
        /// Reads a signed 16-bit value in the machine's byte order. For example, a raw 8192 gives
        /// 1.0 and a raw -8192 gives -1.0.
        /// </summary>
        public double LaserPoint { get { return BitConverter.ToInt16(_buffer, 2) / Scale.LASER_SCALE; } }
        public double Accelerometer { get { return BitConverter.ToInt16(_buffer, 4) / Scale.ACCEL_SCALE; } }
        /// <summary>
        /// Reads an unsigned value, so the top raw value 65535 divided by 655.35 gives 100.0.
        /// </summary>
        public double Speed { get { return BitConverter.ToUInt16(_buffer, 6) / Scale.SPEED_MPH_SCALE; } }
        public double Temperature { get { return BitConverter.ToUInt16(_buffer, 8) / Scale.TEMP_SCALE; } }
        public ushort Crc16 { get { return BitConverter.ToUInt16(_buffer, 10); } }
    }
}

/*
 * Decodes a 12-byte spatial domain position frame. It copies the input and computes a CRC over
 * bytes 0–9, which IsValid compares with the stored CRC in bytes 10–11. The caller supplies the
 * upper 16 bits of the trigger count, and LongTriggerSequence joins them to the 16-bit
 * TriggerSequence in bytes 6–7. ProfileIn and LaserIn always return zero.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class SpatialDomainPosition : ISpatialDomainPacket, IDisposable
    {
        private Events _events;
        private ushort _crc;
        /// <summary>
        /// Preset to 12 bytes, so a rejected input still leaves a readable zero buffer, while
        /// _events stays null.
        /// </summary>
        private byte[] _buffer = new byte[12];
        private ushort _triggerUpperWord;

        public SpatialDomainPosition(byte[] buffer, ushort triggerUpperWord)
        {
            if (buffer.Length == _buffer.Length)
            {
                _buffer = new byte[buffer.Length];
                Array.Copy(buffer, _buffer, buffer.Length);
                _events = new Events(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
                _triggerUpperWord = triggerUpperWord;
            }
        }

        /// <summary>
        /// After this call every getter that reads _buffer throws, and so does IsValid once _events
        /// is set. Call Dispose only when the packet is no longer read.
        /// </summary>
        public void Dispose()
        {
            _buffer = null;
        }

        public byte[] FullBuffer { get { return _buffer; } }
        public Events Events { get { return _events; } }
        public double ProfileIn { get { return 0d; } }
        public double LaserIn   { get { return 0d; } }
        public double SpeedMph { get { return BitConverter.ToUInt16(_buffer, 2) / Scale.SPEED_MPH_SCALE; } }
        public double TemperatureF { get { return BitConverter.ToUInt16(_buffer, 4) / Scale.TEMP_SCALE; } }
        /// <summary>
        /// For example, an upper word of 0x0001 and a TriggerSequence of 0x0002 give 0x00010002 =
        /// 65538.
        /// </summary>
        public uint LongTriggerSequence { get { return ((uint)_triggerUpperWord << 16) | (uint)TriggerSequence; } }
        public ushort TriggerSequence { get { return BitConverter.ToUInt16(_buffer, 6); } }
        public ushort DataSequence { get { return BitConverter.ToUInt16(_buffer, 8); } }
        public ushort Crc16 { get { return BitConverter.ToUInt16(_buffer, 10); } }
        /// <summary>
        /// _events is set only on the accepted path, so a null value marks a rejected input,
        /// whatever the CRC comparison would give.
        /// </summary>
        public bool IsValid { get { return _events != null && _crc == Crc16; } }

    }
}

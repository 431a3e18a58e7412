/*
 * Decodes a 16-byte battery monitor packet. The constructor copies the bytes, turns byte 1 into
 * error flags and computes a CRC over bytes 0–13, and the properties scale little-endian fields on
 * demand.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class PsmBatteryMonitorInformation : IPsmPacket
    {
        private PsmBatteryMonitorInformationErrors _errors;
        private byte[] _buffer = new byte[16];
        /// <summary>
        /// Starts at the maximum, so a rejected buffer, whose stored CRC reads 0, fails IsValid.
        /// </summary>
        private ushort _crc = UInt16.MaxValue;

        public PsmBatteryMonitorInformation(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);
                _errors = new PsmBatteryMonitorInformationErrors(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        public PsmPacketType PacketType => (PsmPacketType)_buffer[0];
        public byte[] PsmFileBuffer => _buffer;
        public bool IsValid => (_crc != 0) && (_crc == Crc16);
        public PsmBatteryMonitorInformationErrors Errors => _errors;
        public double ProfilerVoltage => ((ushort)(_buffer[2] | _buffer[3] << 8)) * 0.01;
        /// <summary>
        /// The short cast makes the current signed; bytes 0xFF, 0xFF give -1, so -0.01.
        /// </summary>
        public double ProfilerCurrent => ((short)(_buffer[4] | _buffer[5] << 8)) * 0.01;
        /// <summary>
        /// One byte in half steps, so the range is 0 to 127.5.
        /// </summary>
        public double StateOfChargePercent => (_buffer[6]) * 0.5;
        public double BatteryTemperatureC => (_buffer[7]) * 0.5;
        public double VehicleVoltage => (_buffer[8] | _buffer[9] << 8) * 0.01;
        public ushort TriggerSequence => (ushort)(_buffer[10] | _buffer[11] << 8);
        public ushort DataSequence => (ushort)(_buffer[12] | _buffer[13] << 8);
        public ushort Crc16 => (ushort)(_buffer[14] | _buffer[15] << 8);
    }
}

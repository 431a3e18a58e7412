/*
 * Decodes a 16-byte surface temperature packet. The constructor copies the bytes, turns byte 1
 * into sensor error flags and computes a CRC over bytes 0–13, which IsValid compares with bytes
 * 14–15.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class PsmSurfaceTemperature : IPsmPacket
    {
        SurfaceTemperatureSensorErrors _errors;
        private byte[] _buffer = new byte[16];
        /// <summary>
        /// Starts at the maximum, so a rejected buffer fails IsValid.
        /// </summary>
        private ushort _crc = UInt16.MaxValue;

        public PsmSurfaceTemperature(byte[] buffer)
        {
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);
                _errors = new SurfaceTemperatureSensorErrors(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        public PsmPacketType PacketType => (PsmPacketType)_buffer[0];
        public byte[] PsmFileBuffer => _buffer;
        public bool IsValid => (_crc != 0) && (_crc == Crc16);
        public SurfaceTemperatureSensorErrors Errors => _errors;
        /// <summary>
        /// Signed tenths of a degree; a raw value of -125 gives -12.5.
        /// </summary>
        public double SurfaceTemperatureC => BitConverter.ToInt16(_buffer, 2) * 0.1;
        public double AmbientTemperatureC => BitConverter.ToInt16(_buffer, 4) * 0.1;
        /// <summary>
        /// Unsigned thousandths; a raw value of 950 gives 0.95.
        /// </summary>
        public double Emissivity => (_buffer[6] | _buffer[7] << 8) * 0.001;
        public double Transmission => (_buffer[8] | _buffer[9] << 8) * 0.001;
        public ushort TriggerSequence => (ushort)(_buffer[10] | _buffer[11] << 8);
        public ushort DataSequence => (ushort)(_buffer[12] | _buffer[13] << 8);
        public ushort Crc16 => (ushort)(_buffer[14] | _buffer[15] << 8);
    }
}

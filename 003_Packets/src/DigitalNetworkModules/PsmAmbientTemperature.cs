/*
 * Decodes a 16-byte ambient temperature and humidity packet from two sensors. The constructor
 * copies the bytes, turns byte 1 into error flags and computes a CRC over bytes 0–13. The
 * properties read little-endian fields on demand, IsValid compares that CRC with bytes 14–15, and
 * the average properties use the flags to choose between the sensors.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class PsmAmbientTemperature : IPsmPacket
    {
        /// <summary>
        /// Stays null when the constructor rejects the buffer, so Errors and both average
        /// properties rely on a 16-byte input.
        /// </summary>
        private PsmAmbientTemperatureErrors _errors;
        private byte[] _buffer = new byte[16];
        /// <summary>
        /// Left at 0 for a rejected buffer, and IsValid treats a 0 CRC as invalid.
        /// </summary>
        private ushort _crc;

        public PsmAmbientTemperature(byte[] buffer)
        {
            // Any other length leaves every byte zero.
            if (buffer.Length == _buffer.Length)
            {
                buffer.CopyTo(_buffer, 0);

                _errors = new PsmAmbientTemperatureErrors(buffer[1]);
                _crc = CyclicRedundancyCheck.Calculate(_buffer, 0, _buffer.Length - 2);
            }
        }

        public PsmPacketType PacketType => (PsmPacketType)_buffer[0];
        public byte[] PsmFileBuffer => _buffer;
        public bool IsValid => (_crc != 0) && (_crc == Crc16);
        public PsmAmbientTemperatureErrors Errors => _errors;
        public double AmbientTemperature1C => BitConverter.ToInt16(_buffer, 2) * 0.01;
        /// <summary>
        /// Assembled low byte first and unsigned; bytes 0x10, 0x27 give 10000, so 100.00 percent.
        /// </summary>
        public double Humidity1Percent => (_buffer[4] | _buffer[5] << 8) * 0.01;
        public double AmbientTemperature2C => BitConverter.ToInt16(_buffer, 6) * 0.01;
        public double Humidity2Percent => (_buffer[8] | _buffer[9] << 8) * 0.01;

        public double AmbientTemperatureAvgC
        {
            get
            {
                // Any set bit, humidity bits included, skips the average; a flag byte of 0x04
                // returns sensor 1 alone.
                if (Errors.NoErrors)
                {
                    return (AmbientTemperature1C + AmbientTemperature2C) / 2;
                }

                if (!Errors.TemperatureSensor1CommunicationsTimeout && !Errors.TemperatureSensor1CrcError)
                {
                    return AmbientTemperature1C;
                }

                if (!Errors.TemperatureSensor2CommunicationsTimeout && !Errors.TemperatureSensor2CrcError)
                {
                    return AmbientTemperature2C;
                }

                // Returned when both sensors report a fault.
                return 0;
            }
        }

        public double HumidityAvgPercent
        {
            get
            {
                if (Errors.NoErrors)
                {
                    return (Humidity1Percent + Humidity2Percent) / 2;
                }

                if (!Errors.HumiditySensor1CommunicationsTimeout && !Errors.HumiditySensor1CrcError)
                {
                    return Humidity1Percent;
                }

                if (!Errors.HumiditySensor2CommunicationsTimeout && !Errors.HumiditySensor2CrcError)
                {
                    return Humidity2Percent;
                }

                return 0;
            }
        }
        public ushort TriggerSequence => (ushort)(_buffer[10] | _buffer[11] << 8);
        public ushort DataSequence => (ushort)(_buffer[12] | _buffer[13] << 8);
        public ushort Crc16 => (ushort)(_buffer[14] | _buffer[15] << 8);
    }
}

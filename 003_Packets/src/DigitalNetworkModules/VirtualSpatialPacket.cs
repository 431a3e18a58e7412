/*
 * Combines a computed profile value with readings copied from one of two time-domain packet types
 * to form an ISpatialDomainPacket. The numeric values are copied once in the constructor.
 * ProfileSpeedBuffer packs them into a 13-byte record using the Scale factors.
 */
using UnitsLib;

namespace Packets.DigitalNetworkModules
{
    public class VirtualSpatialPacket : ISpatialDomainPacket
    {
        public bool IsValid { get; private set; }

        public double ProfileIn { get; private set; }

        public double LaserIn { get; private set; }

        public double AccelerometerG { get; private set; }

        public Events Events { get; private set; } = new Events(0);

        public double SpeedMph { get; private set; }

        public double TemperatureF { get; private set; }

        public ushort DataSequence { get; private set; }

        public ushort TriggerSequence { get; private set; }

        public uint LongTriggerSequence { get; private set; }

        public VirtualSpatialPacket(double profile, TimeDomainProfilePacket tdpp)
        {
            ProfileIn = profile;

            Events = tdpp.Events;
            DataSequence = tdpp.DataSequence;
            IsValid = tdpp.IsValid;
            // TriggerSequence is the low 16 bits of the 32-bit sequence.
            TriggerSequence = tdpp.TriggerSequence;
            LongTriggerSequence = tdpp.LongTriggerSecquence;

            SpeedMph = tdpp.SpeedMph;
            LaserIn = tdpp.LaserInch;
            AccelerometerG = tdpp.AccelerometerG;
            SpeedMph = tdpp.SpeedMph;
            TemperatureF = tdpp.TemperatureF;
        }


        public VirtualSpatialPacket(double profile, RtpNetModTimeDomain2 tdrp)
        {
            ProfileIn = profile;

            Events = tdrp.Events;
            DataSequence = tdrp.DataSequence;
            IsValid = tdrp.IsValid;
            TriggerSequence = (ushort)tdrp.TriggerSequence;
            LongTriggerSequence = tdrp.TriggerSequence;

            SpeedMph = tdrp.SpeedMph;
            LaserIn = tdrp.LaserAvgInch;
            // This source supplies no accelerometer reading, so 0 is used.
            AccelerometerG = 0;
            SpeedMph = tdrp.SpeedMph;
            TemperatureF = tdrp.TemperatureF;
        }

        public byte[] ProfileSpeedBuffer
        {
            get
            {
                // Byte 0 holds the event flags, 1-4 the signed profile, 5-6 the laser, 7-8 the
                // signed accelerometer, 9-10 the speed and 11-12 the temperature, each in machine
                // byte order.
                byte[] buffer = new byte[13];
                buffer[0] = Events.ByteValue;
                System.BitConverter.GetBytes((int)(ProfileIn * Scale.PROFILE_SCALE)).CopyTo(buffer, 1);
                // Going through int before ushort keeps the low 16 bits, so a scaled value of -1
                // is stored as 65535.
                System.BitConverter.GetBytes((ushort)(int)(LaserIn * Scale.LASER_SCALE)).CopyTo(buffer, 5);
                System.BitConverter.GetBytes((short)(AccelerometerG * Scale.ACCEL_SCALE)).CopyTo(buffer, 7);
                System.BitConverter.GetBytes((ushort)(SpeedMph * Scale.SPEED_MPH_SCALE)).CopyTo(buffer, 9);
                System.BitConverter.GetBytes((ushort)(int)(TemperatureF * Scale.TEMP_SCALE)).CopyTo(buffer, 11);
                return buffer;
            }
        }
    }
}

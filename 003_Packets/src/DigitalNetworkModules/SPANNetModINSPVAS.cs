/*
 * Decodes a 98-byte navigation packet carrying GNSS time, position, velocity, attitude and status,
 * with every field read in host byte order at a fixed offset. The constructor copies the bytes and
 * sets IsValid once, combining the CRC and type checks with range checks on position and GNSS
 * time. The getters decode from the copy on every read.
 */
namespace Packets.DigitalNetworkModules
{
    using System;
    using UnitsLib;

    public class SPANNetModINSPVAS
    { 
        public enum Status
        {
            INS_INACTIVE = 0,
            INS_ALIGNING = 1,
            INS_HIGH_VARIANCE = 2,
            INS_SOLUTION_GOOD = 3,
            INS_SOLUTION_FREE = 6,
            INS_ALIGNMENT_COMPLETE = 7,
            DETERMINING_ORIENTATION = 8,
            WAITING_INITIALPOS = 9,
            WAITING_AZIMUTH = 10,
            INITIALIZING_BIASES = 11,
            MOTION_DETECT = 12,
            WAITING_ALIGNMENTORIENTATION = 14,
        }

        public static readonly int Length = 98;
        public byte[] Buffer { get; private set; }

        public const byte PacketNumber = 27;

        public SPANNetModINSPVAS() 
        {
            Buffer = new byte[Length];
        }

        public SPANNetModINSPVAS(byte[] buffer) 
        {
            Buffer = new byte[Length];

            // Any other length leaves an all-zero buffer and IsValid false.
            if (buffer.Length == Length)
            {
                buffer.CopyTo(Buffer, 0);

                // The CRC covers bytes 0 to 95 and is compared with the word at 96; the type byte
                // must equal 27.
                bool crcValid = CyclicRedundancyCheck.Calculate(buffer, 0, buffer.Length - 2) == CRC && PacketType == PacketNumber;
                IsValid = crcValid && latlonValid && gnssValid;
            }
        }
        
        public bool IsValid { get; private set; }

        public byte PacketType { get { return Buffer[0]; } }

        public byte Event { get { return Buffer[1]; } }

        private uint gnssWeek { get { return BitConverter.ToUInt32(Buffer, 2); } }
        private double gnssSeconds { get { return BitConverter.ToDouble(Buffer, 6); } }

        private bool gnssValid
        {
            get
            {
                // The week must lie from 2081 to 3250, and the seconds within one week, 0 to
                // 604800 inclusive.
                bool week = gnssWeek > 2080 && gnssWeek <= 3250;

                //valid range of gps time
                bool seconds = gnssSeconds >= 0 && gnssSeconds <= 604800;

                return week && seconds;
            }
        }
        public DateTime GNSSTime { get { return GNSS.GpsTimeToUTC((int)gnssWeek, gnssSeconds); } }

        public double Latitude { get { return BitConverter.ToDouble(Buffer, 14); } }
        public double Longitude { get { return BitConverter.ToDouble(Buffer, 22); } }

        private bool latlonValid
        {
            get
            {
                // The bounds are exclusive, so exactly ±90 or ±180 fails; a NaN value also fails,
                // because every comparison with it is false.
                bool lat = Latitude > -90 && Latitude < 90;
                bool lon = Longitude > -180 && Longitude < 180;

                return lat && lon;
            }
        }
        

        public double Height { get { return BitConverter.ToDouble(Buffer, 30); } }

        public double NorthVelocity { get { return BitConverter.ToDouble(Buffer, 38); } }
        public double EastVelocity { get { return BitConverter.ToDouble(Buffer, 46); } }
        public double UpVelocity { get { return BitConverter.ToDouble(Buffer, 54); } }

        public double VelocityMagnitude 
        { 
            // This is the Euclidean norm of the three components; for example, 3, 4 and 0 give 5.
            get 
            { return Math.Sqrt(NorthVelocity*NorthVelocity + EastVelocity*EastVelocity + UpVelocity*UpVelocity); } 
        }

        public double Roll { get { return BitConverter.ToDouble(Buffer, 62); } }
        public double Pitch { get { return BitConverter.ToDouble(Buffer, 70); } }
        public double Azimuth { get { return BitConverter.ToDouble(Buffer, 78); } }

        /// <summary>
        /// The raw 32-bit value is cast without a check, so a number missing from Status, such as
        /// 4, comes back as an unnamed enum value.
        /// </summary>
        public SPANNetModINSPVAS.Status INSStatus { get { return (SPANNetModINSPVAS.Status)BitConverter.ToUInt32(Buffer, 86); } }

        public uint TriggerSequence { get { return BitConverter.ToUInt32(Buffer, 90); } }
        public ushort DataSequence { get { return BitConverter.ToUInt16(Buffer, 94); } }

        public ushort CRC { get { return BitConverter.ToUInt16(Buffer, 96); } }
    }
}

/*
 * Decodes a fixed 50-byte GPS packet whose fields are bit-packed across shared bytes. Position,
 * time, speed, course and quality readings are computed from Data on each read. A packet is built
 * either from an id byte plus payload and a version number, or from a complete buffer. A length
 * mismatch leaves Data all zeros and marks the packet invalid. IsValid checks the trailing CRC
 * against the first 48 bytes, and ToGPSPoint gathers the decoded values into one GPSPoint, adding
 * a distance derived from the trigger count.
 */
using System;
using System.Collections.Generic;
using FenveDor;
using UnitsLib;

namespace Packets.DigitalNetworkModules
{
    public class GpsPacket6 : IGpsPacket
    {
        private const int GPS_OFFSET = 2;
        public const byte PacketNumber = 102;
        public byte[] Data { get; private set; } = new byte[Length];

        /// <summary>
        /// Only _v79Fix gets the initializer. _validLength starts false and is set only when a
        /// constructor receives exactly Length bytes. The buffer-only constructor leaves _v79Fix
        /// true.
        /// </summary>
        private bool _validLength, _v79Fix = true;


        public GpsPacket6() { }

        /// <summary>
        /// Prepends id to data, so data must be 49 bytes to make a full packet; otherwise Data
        /// stays zeroed and IsValid is false. Version 79 and above makes CourseOverGround always
        /// read hundredths.
        /// </summary>
        public GpsPacket6(byte id, byte[] data, int version)
        {
            List<byte> list = new List<byte>();
            list.Add(id);
            list.AddRange(data);

            if (list.Count == Data.Length)
            {
                list.CopyTo(Data, 0);
                _validLength = true;
            }

            _v79Fix = version >= 79;
        }

        public GpsPacket6(byte[] buffer)
        {
            if (buffer.Length == Data.Length)
            {
                buffer.CopyTo(Data, 0);
                _validLength = true;
            }
        }

        public bool IsValid
        {
            get
            {
                ushort Crc = Crc16;
                // The CRC covers bytes 0 to 47, and bytes 48 and 49 hold the stored value read by
                // Crc16.
                ushort calcCrc = CyclicRedundancyCheck.Calculate(Data, 0, Data.Length - 2);
                return calcCrc == Crc && _validLength;
            }
        }

        public byte PacketTypeNumber => Data[0];

        /// <summary>
        /// True when any of bits 0x10, 0x20 or 0x40 of byte 6 is set; the low nibble of that byte
        /// belongs to the latitude fraction.
        /// </summary>
        public bool DataOK => (Data[6] & 0x70) != 0x00;

        public bool DifferentialGPS => (Data[6] & 0x20) != 0x00;

        public string StatusString
        {
            get
            {
                // This tests the GPS bit before the DGPS and DR bits, while Status tests DR first,
                // so a byte 6 of 0x50 reads "GPS" here but Dead_Reckoning from Status.
                if ((Data[6] & 0x80) != 0x00) return "No Receiver";
                if ((Data[6] & 0x10) != 0x00) return "GPS";
                if (DifferentialGPS) return "DGPS";
                if ((Data[6] & 0x40) != 0x00) return "DR";

                return "Invalid";
            }
        }

        public GpsLinkStatus Status
        {
            get
            {
                if ((Data[6] & 0x80) != 0x00) return GpsLinkStatus.No_Receiver;
                if ((Data[6] & 0x40) != 0x00) return GpsLinkStatus.Dead_Reckoning;
                if (DifferentialGPS) return GpsLinkStatus.DGPS;
                if ((Data[6] & 0x10) != 0x00) return GpsLinkStatus.GPS;

                return GpsLinkStatus.Invalid;
            }
        }

        public double Latitude
        {
            get
            {
                // The whole part is 15 bits (low 7 bits of byte 3, then byte 2), and the fraction
                // is 20 bits (low nibble of byte 6, then bytes 5 and 4) in millionths. Bit 7 of
                // byte 3 is the sign. Bytes 2 to 6 of 0xB2 0x11 0x20 0xA1 0x07 give 4530 + 500000
                // / 1e6 = 4530.5.
                double latitude = (double)((Data[3] << 8) & 0x7F00) + Data[2] + ((double)((Data[6] << 16) & 0xF0000) + (double)((Data[5] << 8) & 0xFF00) + Data[4]) / 1000000;
                return (Data[3] & 0x80) != 0x00 ? -latitude : latitude;
            }
        }

        public double Longitude
        {
            get
            {
                // Same layout as Latitude, using bytes 7 to 11 with the sign in bit 7 of byte 8.
                // The high nibble of byte 11 carries the RMC and GGA flags, which the 0xF0000 mask
                // keeps out.
                double latitude = (double)((Data[8] << 8) & 0x7F00) + Data[7] + ((double)((Data[11] << 16) & 0xF0000) + (double)((Data[10] << 8) & 0xFF00) + Data[9]) / 1000000;
                return (Data[8] & 0x80) != 0x00 ? -latitude : latitude;
            }
        }

        /// <summary>
        /// Splits the degrees-and-minutes value: 4530.5 gives 45 + 30.5 / 60 = 45.5083. A negative
        /// value keeps its sign in both parts, because the int cast and % both truncate toward
        /// zero.
        /// </summary>
        public double LatiudeDecimalDegrees => (int)(Latitude / 100.0) + (Latitude % 100.0) / 60.0;

        public double LongitudeDecimalDegrees => (int)(Longitude / 100.0) + (Longitude % 100.0) / 60.0;

        public DateTime DateAndTime
        {
            get
            {
                // Year is 7 bits counted from 2000. Month takes bits 0-2 of byte 13 placed above
                // bit 7 of byte 12. Day is the top 5 bits of byte 13, hour the top 5 of byte 15
                // and minutes the top 6 of byte 17. Seconds and milliseconds share an 11-bit count
                // of twentieths, so 1199 gives 59 s and 19 × 50 = 950 ms.
                int year = (Data[12] & 0x7F) + 2000;
                int month = (((Data[13] & 7) << 1) | ((Data[12] & 0x80) >> 7));
                int day = ((Data[13] & 0xF8) >> 3);
                int hour = ((Data[15] & 0xF8) >> 3);
                int minutes = ((Data[17] & 0xFC) >> 2);
                int seconds = (((Data[15] & 0x07) << 8) | Data[14]) / 20;
                int milliseconds = (((Data[15] & 0x07) << 8) | Data[14]) % 20 * 50;

                DateTime d = new DateTime();
                try
                {
                    // A zero month or day puts the packet's time on today's UTC date.
                    if (month == 0 || day == 0)
                    {
                        DateTime now = DateTime.UtcNow;
                        d = new DateTime(now.Year, now.Month, now.Day, hour, minutes, seconds, milliseconds);
                    }
                    else
                    {
                        d = new DateTime(year, month, day, hour, minutes, seconds, milliseconds);
                    }
                }
                catch
                {
                    // Any out-of-range part, such as an hour above 23 or a twentieths count of
                    // 1200 or more, makes the DateTime constructor throw, and the current UTC time
                    // is returned instead.
                    d = DateTime.Now.ToUniversalTime();
                }

                return d;
            }
        }


        /// <summary>
        /// A zero high-resolution value, whether absent or a real standstill, falls back to the
        /// legacy field.
        /// </summary>
        public double SpeedOverGroundMPH
        {
            get
            {
                // Virve connected to 4G/LTE network does not generated High Res Speed.  Use legacy calculation.
                if (SpeedOverGroundHighResolution == 0)
                    return SpeedOverGroundLegacy;

                return SpeedOverGroundHighResolution / Scale.SPEED_MPH_SCALE;
            }
        }

        /// <summary>
        /// Ten bits (low 2 of byte 17, then byte 16) in tenths of a knot: 0x01 and 0x2C give 300,
        /// which is 30.0 knots before conversion to mph.
        /// </summary>
        float SpeedOverGroundLegacy => (float)((((Data[17] & 0x03) << 8) | Data[16]) / 10.0 * Conversions.KNOTS_TO_MPH);

        /// <summary>
        /// Byte 38 is low and byte 39 high, in units of Scale.SPEED_MPH_SCALE per mph.
        /// </summary>
        ushort SpeedOverGroundHighResolution => (ushort)((Data[39] << 8) | Data[38]);


        /// <summary>
        /// Signed 32-bit value at bytes 18 to 21 in hundred-thousandths, read in machine byte order
        /// by BitConverter; Geoid uses the same form at byte 28.
        /// </summary>
        public float Elevation => (float)(BitConverter.ToInt32(Data, 18) / 100000.0);

        public float CourseOverGround
        {
            get
            {
                ushort course = (ushort)((Data[23] << 8) + Data[22]);

                // Before version 79, small values arrive as whole units: a raw 45 returns 45.0,
                // while 4500 returns 45.00 in both modes. From 79 on, and for packets built from a
                // raw buffer, every value is hundredths.
                if (_v79Fix)
                    return course / 100.0f;

                if (course >= 100)
                    return course / 100.0f;

                return (float)course;
            }
        }

        public float MagneticVariation
        {
            get
            {
                // Fifteen bits in hundredths; bit 7 of byte 25 is the west flag, not part of the
                // magnitude.
                float MagVar = (float)((ushort)(((Data[25] & 0x7F) << 8) | Data[24]) / 100.0);
                if (MagneticVariationDirectionWest) MagVar *= -1.0f; // Switch to Negative if West

                return MagVar;
            }
        }

        public bool MagneticVariationDirectionWest => (Data[25] & 0x80) == 0x80;

        /// <summary>
        /// Ten bits in tenths (low 2 bits of byte 27, then byte 26). The top 6 bits of byte 27 give
        /// Satellites, so the count is at most 63.
        /// </summary>
        public float HDOP => (float)((ushort)(((Data[27] & 0x03) << 8) | Data[26]) / 10.0);

        public byte Satellites => (byte)(Data[27] >> 2);

        public float Geoid => (float)(BitConverter.ToInt32(Data, 28) / 100000.0);


        public bool RMC
        {
            get
            {
                if ((Data[11] & 0x10) > 0) return true;
                return false;

            }
        }


        public bool GGA
        {
            get
            {
                if ((Data[11] & 0x20) > 0) return true;
                return false;
            }
        }


        public uint Trigger
        {
            get
            {
                // Byte 44 is least significant and byte 43 most, so bytes 42-43 form the high word
                // and 44-45 the low word, each low byte first.
                byte[] b = { Data[44], Data[45], Data[42], Data[43] };
                return BitConverter.ToUInt32(b, 0);
            }
        }

        public ushort Sequence
        {
            get
            {
                byte[] b = { Data[46], Data[47] };
                return BitConverter.ToUInt16(b, 0);
            }
        }

        public ushort Crc16 => (ushort)(Data[48] + (Data[49] << 8));

        /// <summary>
        /// DistanceFeet counts triggers from BeginTrigger: Trigger 1500, BeginTrigger 1000 and 0.5
        /// feet per trigger give 250 feet.
        /// </summary>
        public GPSPoint ToGPSPoint(double BeginTrigger = 0.0, double FeetPerTrigger = 1.0) => new GPSPoint
        {
            DateAndTime = DateAndTime,
            LatitudeDDM = Latitude,
            LongitudeDDM = Longitude,
            NewGPSFormat = true,
            SpeedOverGroundMph = (float)SpeedOverGroundMPH,
            Status = Status,
            CourseOverGroundDegrees = CourseOverGround,
            ElevationMeters = Elevation,
            MagneticVariation = MagneticVariation,
            Geoid = Geoid,
            RMC = RMC,
            GGA = GGA,
            HDOP = HDOP,
            Satellites = Satellites,
            TriggerSequence = Trigger,
            DistanceFeet = (Trigger - BeginTrigger) * FeetPerTrigger
        };


        /// <summary>
        /// Data's initializer reads this; static fields are set before any instance is built, so
        /// the declaration order is harmless.
        /// </summary>
        public static readonly int Length = 50;

        /// <summary>
        /// Returns a new seven-element array on each read, not data from the packet.
        /// </summary>
        public Sample[] Samples => new Sample[7];
    }
}

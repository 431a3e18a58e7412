/*
 * Packs a GPS fix into a 40-byte bit-packed record and unpacks it again, so it can travel as four
 * 10-byte pieces. The GPSPoint constructor encodes the fix into bytes 0–29. A default instance
 * starts zeroed and is filled through Data, Data_Part1–4 or GPS1–GPS3. The getters decode the
 * shared buffer on every read, and ToGPSPoint gathers them back into a GPSPoint. Samples exposes
 * the raw bytes only once Sequence1–Sequence4 run consecutively.
 */
using System;
using System.Diagnostics;
using FenveDor;

namespace Packets.SixteenByte;

public class GpsNetworkModule
{
    /// <summary>
    /// Layout: bytes 0–4 latitude, with status flags in the high nibble of byte 4. Bytes 5–9
    /// longitude, with RMC and GGA at bits 4 and 5 of byte 9. Bytes 10–15 date, time and speed;
    /// 16–19 elevation; 20–21 course; 22–23 magnetic variation; 24–25 HDOP and satellites; 26–29
    /// geoid. Trigger reads bytes 38–39.
    /// </summary>
    private byte[] _gps = new byte[40];
    /// <summary>
    /// Set by the GPS1 and GPS2 setters and never cleared here. GPS2 and GPS3 use them to report
    /// pieces arriving out of order.
    /// </summary>
    private bool GPS1set;
    private bool GPS2set;

    /// <summary>
    /// The GPSPoint constructor sets these to 0–3. The default constructor leaves them zero, so
    /// Samples stays empty until the caller assigns consecutive values.
    /// </summary>
    public ushort Sequence1;
    public ushort Sequence2;
    public ushort Sequence3;
    public ushort Sequence4;

    public GpsNetworkModule()
    {
        _gps = new byte[40];
    }

    /// <summary>
    /// Each property decodes the buffer afresh, so DateAndTime may read the clock. Both distance
    /// fields are set to zero rather than taken from the buffer.
    /// </summary>
    public GPSPoint ToGPSPoint()
    {
        return new GPSPoint

        {
            CourseOverGroundDegrees = CourseOverGround,
            DateAndTime = DateAndTime,
            ElevationMeters = Elevation,
            Geoid = Geoid,
            GGA = GGA,
            HDOP = HDOP,
            LatitudeDDM = Latitude,
            LongitudeDDM = Longitude,
            MagneticVariation = MagneticVariation,
            NewGPSFormat = true,
            RMC = RMC,
            Satellites = Satellites,
            SpeedOverGroundMph = SpeedOverGround,
            DistanceFeet = 0,
            DistanceFeetNoTimeCorrection = 0,
            Status = Status
        };
    }

    public GpsNetworkModule(GPSPoint gps)
    {
        Sequence1 = 0;
        Sequence2 = 1;
        Sequence3 = 2;
        Sequence4 = 3;

        // At most one status bit is set. Any other status leaves the high nibble of byte 4 clear,
        // which decodes as Invalid.
        switch (gps.Status)
        {
            case GpsLinkStatus.No_Receiver:
                _gps[4] |= 0x80;
                break;
            case GpsLinkStatus.Dead_Reckoning:
                _gps[4] |= 0x40;
                break;
            case GpsLinkStatus.DGPS:
                _gps[4] |= 0x20;
                break;
            case GpsLinkStatus.GPS:
                _gps[4] |= 0x10;
                break;
        }

        // Example for -4530.25: the integer part 4530 = 0x11B2 goes to bytes 0–1 with 0x80 for the
        // sign, giving 0xB2, 0x91. The fraction times one million, 250000 = 0x3D090, goes to byte
        // 2, byte 3 and the low nibble of byte 4 as 0x90, 0xD0, 0x3. Integer parts above 32767
        // lose their high bits.
        var lat = (int)Math.Abs(gps.LatitudeDDM);
        var frac = (int)((Math.Abs(gps.LatitudeDDM) - lat) * 1000000);
        _gps[1] = (byte)((((lat >> 8) & 0x7F) | (gps.LatitudeDDM >= 0.0 ? 0 : 0x80)));
        _gps[0] = (byte)(lat & 0xFF);
        _gps[4] |= (byte)((frac >> 16) & 0x0F);
        _gps[3] = (byte)((frac >> 8) & 0xFF);
        _gps[2] = (byte)(frac & 0xFF);

        var lon = (int)Math.Abs(gps.LongitudeDDM);
        frac = (int)((Math.Abs(gps.LongitudeDDM) - lon) * 1000000);
        _gps[6] = (byte)((((lon >> 8) & 0x7F) | (gps.LongitudeDDM >= 0.0 ? 0 : 0x80)));
        _gps[5] = (byte)(lon & 0xFF);
        _gps[9] |= (byte)((frac >> 16) & 0x0F);
        _gps[8] = (byte)((frac >> 8) & 0xFF);
        _gps[7] = (byte)(frac & 0xFF);

        // The month is split: its low bit is bit 7 of byte 10 and its upper three bits are the low
        // bits of byte 11, so July (0b111) stores 0x80 and 3. The year keeps seven bits above
        // 2000.
        _gps[10] |= (byte)((gps.DateAndTime.Year - 2000) & 0x7F);
        _gps[11] |= (byte)(((gps.DateAndTime.Month >> 1) & 0x07));
        _gps[10] |= (byte)(((gps.DateAndTime.Month << 7) & 0x80));
        _gps[11] |= (byte)(((gps.DateAndTime.Day << 3) & 0xF8));

        _gps[13] |= (byte)(((gps.DateAndTime.Hour << 3) & 0xF8));
        _gps[15] |= (byte)(((gps.DateAndTime.Minute << 2) & 0xFC));
        // Seconds and milliseconds share 11 bits in 50 ms steps. 45.5 s gives 45 * 20 + 10 = 910,
        // stored as 0x3 in byte 13 and 0x8E in byte 12. Any remainder under 50 ms is dropped.
        var temp = (gps.DateAndTime.Second*20) + (gps.DateAndTime.Millisecond/50);
        _gps[13] |= (byte)((temp >> 8) & 0x07);
        _gps[12] |= (byte)(temp & 0xFF);

        // Stored as mph times 10 divided by 1.150757, truncated to 10 bits. 23.0 mph stores 199
        // and decodes to about 22.9.
        var speedi = (int)((gps.SpeedOverGroundMph * 10.0) / 1.150757);
        _gps[15] |= (byte)((speedi >> 8) & 0x03);
        _gps[14] = (byte)(speedi & 0xFF);

        // Elevation and geoid are scaled by 100000 into an Int32 in BitConverter's machine byte
        // order, which limits them to about ±21474 meters.
        var elevationb = BitConverter.GetBytes((int)(gps.ElevationMeters * 100000f));
        _gps[16] = elevationb[0];
        _gps[17] = elevationb[1];
        _gps[18] = elevationb[2];
        _gps[19] = elevationb[3];

        var coursei = (int)(gps.CourseOverGroundDegrees * 100);
        _gps[21] = (byte)((coursei >> 8));
        _gps[20] = (byte)(coursei & 0xFF);

        // Stores the magnitude times 100 in 15 bits, with bit 7 of byte 23 set for negative
        // values.
        _gps[23] |= (byte)((((int)(Math.Abs(gps.MagneticVariation) * 100) >> 8) & 0x7F));
        _gps[22] |= (byte)(((int)(Math.Abs(gps.MagneticVariation) * 100)));
        _gps[23] |= (byte)((gps.MagneticVariation < 0 ? 0x80 : 0));

        // HDOP times 10 takes 10 bits. The satellite count fills the upper six bits of byte 25, so
        // counts above 63 lose bits.
        _gps[25] |= (byte)((((int)(gps.HDOP * 10) >> 8) & 0x03));
        _gps[24] |= (byte)((((int)(gps.HDOP * 10))));

        _gps[25] |= (byte)((gps.Satellites << 2));

        var geoidi = (int)(gps.Geoid * 100000f);
        elevationb = BitConverter.GetBytes(geoidi);
        _gps[26] = elevationb[0];
        _gps[27] = elevationb[1];
        _gps[28] = elevationb[2];
        _gps[29] = elevationb[3];

        _gps[9] |= (byte)(gps.RMC ? (0x01 << 4) : 0);
        _gps[9] |= (byte)(gps.GGA ? (0x01 << 5) : 0);
    }

    public byte[] Data
    {
        set
        {
            // Each of these setters copies only when the length matches exactly and otherwise does
            // nothing.
            if (value.Length == _gps.Length) Array.Copy(value, _gps, _gps.Length);
        }
    }

    public byte[] Data_Part1
    {
        set
        {
            if (value.Length == 10) Array.Copy(value, 0, _gps, 0, value.Length);
        }
    }

    public byte[] Data_Part2
    {
        set
        {
            if (value.Length == 10) Array.Copy(value, 0, _gps, 10, value.Length);
        }
    }

    public byte[] Data_Part3
    {
        set
        {
            if (value.Length == 10) Array.Copy(value, 0, _gps, 20, value.Length);
        }
    }

    public byte[] Data_Part4
    {
        set
        {
            if (value.Length == 10) Array.Copy(value, 0, _gps, 30, value.Length);
        }
    }

    /// <summary>
    /// Fills bytes 0–9 and records that it ran. A wrong length is reported instead of copied.
    /// </summary>
    public byte[] GPS1
    {
        set
        {
            if (value.Length == 10)
            {
                Array.Copy(value, 0, _gps, 0, value.Length);
                GPS1set = true;
            }
            else
            {
                RaltalinProGlobal.Write(new StackTrace(true), "GPS1 length isn't 10", value.Length.ToString());
            }
        }
    }

    /// <summary>
    /// A wrong length is ignored without a report. A missing GPS1 is reported with the whole buffer
    /// listed, but the copy still happens.
    /// </summary>
    public byte[] GPS2
    {
        set
        {
            if (value.Length == 10)
            {
                Array.Copy(value, 0, _gps, 10, 10);
                GPS2set = true;
                if (GPS1set == false)
                {
                    var bytesText = "";
                    foreach (var b in _gps) bytesText += b + ",";
                    RaltalinProGlobal.Write(new StackTrace(true), "GPS1 not initialized before GPS2", bytesText);
                }
            }
        }
    }

    public byte[] GPS3
    {
        set
        {
            if (value.Length == 10)
            {
                Array.Copy(value, 0, _gps, 20, 10);
                if (GPS1set == false)
                {
                    var bytesText = "";
                    foreach (var b in _gps) bytesText += b + ",";
                    RaltalinProGlobal.Write(new StackTrace(true), "GPS1 not initialized before GPS3", bytesText);
                }

                if (GPS2set == false)
                {
                    var bytesText = "";
                    foreach (var b in _gps) bytesText += b + ",";
                    RaltalinProGlobal.Write(new StackTrace(true), "GPS2 not initialized before GPS3", bytesText);
                }
            }
        }
    }

    /// <summary>
    /// Differences are taken as int, so a wrap from 65535 to 0 breaks the sync.
    /// </summary>
    public bool DataSync => (int)Sequence2 - (int)Sequence1 == 1 && (int)Sequence3 - (int)Sequence2 == 1 && (int)Sequence4 - (int)Sequence3 == 1;


    public bool DataOK => (_gps[4] & 0x70) != 0;

    public bool DifferentialGPS => (_gps[4] & 0x20) != 0;

    /// <summary>
    /// Tests the bits in a different order than Status. With both 0x40 and 0x10 set, this returns
    /// GPS while Status returns Dead_Reckoning.
    /// </summary>
    public string StatusString
    {
        get
        {
            if ((_gps[4] & 0x80) != 0) return "No Receiver";

            if ((_gps[4] & 0x10) != 0) return "GPS";

            if (DifferentialGPS) return "DGPS";

            if ((_gps[4] & 0x40) != 0) return "DR";

            return "Invalid";
        }
    }

    public GpsLinkStatus Status
    {
        get
        {
            if ((_gps[4] & 0x80) != 0) return GpsLinkStatus.No_Receiver;

            if ((_gps[4] & 0x40) != 0) return GpsLinkStatus.Dead_Reckoning;

            if (DifferentialGPS) return GpsLinkStatus.DGPS;

            if ((_gps[4] & 0x10) != 0) return GpsLinkStatus.GPS;

            return GpsLinkStatus.Invalid;
        }
    }

    public double Latitude
    {
        get
        {
            // Decoding the example above: 0x11B2 = 4530 plus 0x3D090 / 1000000 = 0.25 gives
            // 4530.25, negated by bit 7 of byte 1 to -4530.25.
            var y = ((_gps[1] << 8) & 0x7F00) + _gps[0];
            var z = (((_gps[4] << 16) & 0x0F0000) + ((_gps[3] << 8) & 0xFF00) + _gps[2]) / 1000000D;
            var result = y + z;
            if ((_gps[1] & 0x80) != 0) return 0 - result;
            return result;
        }
    }

    public double Longitude
    {
        get
        {
            var y = ((_gps[6] << 8) & 0x7F00) + _gps[5];
            var z = (((_gps[9] << 16) & 0x0F0000) + ((_gps[8] << 8) & 0xFF00) + _gps[7]) / 1000000D;
            var result = y + z;
            if ((_gps[6] & 0x80) != 0) return 0 - result;
            return result;
        }
    }

    public DateTime DateAndTime
    {
        get
        {
            var year = (_gps[10] & 0x7F) + 2000;
            var month = ((_gps[11] & 0x07) << 1) | ((_gps[10] & 0x80) >> 7);
            var day = (_gps[11] & 0xF8) >> 3;

            var hour = (_gps[13] & 0xF8) >> 3;
            var minute = (_gps[15] & 0xFC) >> 2;
            var second = ((_gps[13] & 0x07) << 8 | _gps[12]) / 20;
            var millis = (((_gps[13] & 0x07) << 8 | _gps[12]) % 20)*50;


            var result = new DateTime();
            try
            {
                // A zero month or day takes today's UTC date with the decoded time. Any
                // out-of-range part, such as hour 31 or second 60 and above, makes DateTime throw,
                // and the current UTC time is returned instead.
                if ((month == 0) || (day == 0))
                {
                    var utcNow = DateTime.UtcNow;
                    result = new DateTime(utcNow.Year, utcNow.Month, utcNow.Day, hour, minute, second,millis);
                }
                else
                {
                    result = new DateTime(year, month, day, hour, minute, second,millis);
                }
            }
            catch
            {
                result = DateTime.Now.ToUniversalTime();
            }

            return result;
        }
    }

    public float SpeedOverGround =>(float)(((((_gps[15] & 0x03) << 8) | _gps[14]) / 10.0) * 1.150757);

    public float Elevation => (float)(BitConverter.ToInt32(_gps, 16) / 100000.0);

    public float CourseOverGround => ((_gps[21] << 8) | _gps[20]) / 100f;

    public float MagneticVariation
    {
        get
        {
            var mv = (float)(((((_gps[23] & 0x7F) << 8) | _gps[22]) / 100.0));
            if (MagneticVariationDirectionWest) mv *= -1;
            return mv;
        }
    }

    public bool MagneticVariationDirectionWest => ((_gps[23] & 0x80) == 0x80);

    public float HDOP => (float)(((((_gps[25] & 0x03) << 8) | _gps[24]) / 10.0));

    public byte Satellites => (byte)(_gps[25] >> 2);

    public float Geoid => (float)(BitConverter.ToInt32(_gps, 26) / 100000.0);


    public bool RMC
    {
        get
        {
            if ((_gps[9] & 0x10) > 0) return true;
            return false;
        }
    }

    public bool GGA
    {
        get
        {
            if ((_gps[9] & 0x20) > 0) return true;
            return false;
        }
    }

    /// <summary>
    /// Stays zero after the GPSPoint constructor until Data or Data_Part4 fills bytes 30–39.
    /// </summary>
    public ushort Trigger => BitConverter.ToUInt16(_gps, 38);

    /// <summary>
    /// Splits the whole buffer, in order, into ten four-byte samples. Returns an empty array when
    /// the sequences are out of step.
    /// </summary>
    public Sample[] Samples
    {
        get
        {
            var result = new Sample[0];

            if (DataSync)
            {
                result = new Sample[10];

                result[0] = new Sample(DefaultSamples.GPS.Part_5, new[] { _gps[0], _gps[1], _gps[2], _gps[3] });
                result[1] = new Sample(DefaultSamples.GPS.Part_6, new[] { _gps[4], _gps[5], _gps[6], _gps[7] });
                result[2] = new Sample(DefaultSamples.GPS.Part_7, new[] { _gps[8], _gps[9], _gps[10], _gps[11] });
                result[3] = new Sample(DefaultSamples.GPS.Part_8, new[] { _gps[12], _gps[13], _gps[14], _gps[15] });
                result[4] = new Sample(DefaultSamples.GPS.Part_9, new[] { _gps[16], _gps[17], _gps[18], _gps[19] });
                result[5] = new Sample(DefaultSamples.GPS.Part_10, new[] { _gps[20], _gps[21], _gps[22], _gps[23] });
                result[6] = new Sample(DefaultSamples.GPS.Part_11, new[] { _gps[24], _gps[25], _gps[26], _gps[27] });
                result[7] = new Sample(DefaultSamples.GPS.Part_12, new[] { _gps[28], _gps[29], _gps[30], _gps[31] });
                result[8] = new Sample(DefaultSamples.GPS.Part_13, new[] { _gps[32], _gps[33], _gps[34], _gps[35] });
                result[9] = new Sample(DefaultSamples.GPS.Part_14, new[] { _gps[36], _gps[37], _gps[38], _gps[39] });
            }

            return result;
        }
    }
}

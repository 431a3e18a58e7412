using System;
using System.Collections.Generic;

namespace FenveDor
{
    [Serializable]
    public class GPSPoint
    {
        #region Members

        public double LatitudeDDM;                     // Latitude Data in Degrees and Decimal Minutes
        public double LongitudeDDM;                    // Longitude Data in Degrees and Decimal Minutes
        public DateTime DateAndTime;                 // Date and Time
        public GpsLinkStatus Status;                       // Fix Type
        public bool NewGPSFormat;                   // True if Garmin 16/18, False for Garmin 25/35
        public bool RMC;                            // True if RMC Sentence, else GGA Sentence
        public bool GGA;
        public float CourseOverGroundDegrees;       // in degrees  
        public float SpeedOverGroundMph { get; set; }            // miles per hour 
        public float MagneticVariation;             // at minimum = new in version RaltalinGPS20 // let us know distance from true north in degrees
        public float HDOP;                          // Horizanatal Dillution of Precision,      at minimum = new in version RaltalinGPS20 // GGA only
        public byte Satellites;                     // Number of Satellites being used,         at minimum = new in version RaltalinGPS20 // GGA only
        public float Geoid;                         // in meters,                               at minimum = new in version RaltalinGPS20  // GGA only
        public float DifferentialStationID;         // Station ID of Differential Receiver,     at minimum = new in version RaltalinGPS20  // GGA only
        public float SecondsSinceLastDGPSUpdate;    // Time, in seconds, since last DGPS Fix,   at minimum = new in version RaltalinGPS20  // GGA only
        public uint TriggerSequence { get; set; }
        public double DistanceFeet { get; set; }
        public double DistanceFeetNoTimeCorrection { get { return DistanceFeet; } set { } }
        public float ElevationMeters { get; set; }
        public float Elevation { get { return ElevationMeters; } }
        public float CourseOverGround { get { return CourseOverGroundDegrees; } }

        #endregion

        #region Constructors

        public GPSPoint() { }
        #endregion

        #region Properties

        public double LatiudeDecimalDegrees
        {
            get
            {
                return ((int)(LatitudeDDM / 100.0) + ((LatitudeDDM % 100.0) / 60.0));
            }
        }

        public double LongitudeDecimalDegrees
        {
            get
            {
                return (int)(LongitudeDDM / 100.0) + ((LongitudeDDM % 100.0) /60.0);
            }
        }

        public bool Acceptable(double MaxAcceptableHDOP)
        {
            return ((GGA)?(HDOP < MaxAcceptableHDOP):true) && ((Satellites >= 3 && (Status != GpsLinkStatus.Invalid && Status != GpsLinkStatus.No_Receiver)));
        }

        public bool AcceptableNoDeadReckoning
        {
            get
            {
                 if (Satellites < 4 && GGA) 
                    return false;
                 if(Status != GpsLinkStatus.GPS && Status != GpsLinkStatus.DGPS)  
                    return false;


                return true;
            }
        }

        

        public string NotCalculatedString
        {
            get { return (Status == GpsLinkStatus.Dead_Reckoning ? "TRUE" : "FALSE"); }
        }

        #endregion

        #region Methods

        public string StatusToString()
        {
            switch (Status)
            {
                case GpsLinkStatus.GPS: return "GPS";
                case GpsLinkStatus.DGPS: return "DGPS";
                case GpsLinkStatus.Dead_Reckoning: return "DR";
                case GpsLinkStatus.Invalid: return "Invalid";
                default: case GpsLinkStatus.No_Receiver: return "No Receiver";
            }
        }

        #endregion
    }
    public class GPSPointEqualityComparer: IEqualityComparer<GPSPoint>
    {
        public bool Equals(GPSPoint g1, GPSPoint g2)
        {
            if (g2 == null && g1 == null)
                return true;
            else if (g1 == null || g2 == null)
                return false;
            else if (g1.LatitudeDDM == g2.LatitudeDDM && g1.LongitudeDDM == g2.LongitudeDDM)
                return true;
            else
                return false;
        }

        public int GetHashCode(GPSPoint gx)
        {
            int hCode = (int)(gx.LatitudeDDM*1000.0) ^ (int)(gx.LongitudeDDM*1000.0);
            return hCode.GetHashCode();
        }
    }
}

using System;
using System.Collections.Generic;
using System.Linq;
using UnitsLib;

namespace FenveDor
{
    [Serializable]
    public class GpsDmiSample
    {
        /// <summary>
        /// A zero value until OBD2State is set, so a new sample reports no high-resolution code.
        /// </summary>
        private ProGpsDmiSecondarySourceType _calibrationType = 0;
        private ProGpsDmiCalibration _calibration = ProGpsDmiCalibration.NoSignal;
        private bool _isOBD2HighResolution = false;


        //Speeds Stored In Kilometers Per Hour
        public double GpsSpeedKph { get; set; }
        public double Obd2SpeedKph { get; set; }
        public double OutputSpeedKph { get; set; }

        //Misc Variables
        public double CalibrationScale { get; set; }
        public ProGpsDmiQuality GpsQuality { get; set; }

        public ProGpsDmiCalibration CalibrationState { get => _calibration; }

        /// <summary>
        /// The Millimeters per quad edge/trigger. This is not quite the same as the Horizontal Calibration Factor because we store as a float and not double.
        /// </summary>
        public float MillimetersPerQuadEdge { get; set; }

        /// <summary>
        /// Convert the protocol codes specified in the UPP 6.1/6.5 to their proper calibration phase and calibration indicator
        /// </summary>
        public byte OBD2State
        {
            set
            {

                // 'U' and 'N' are calibration indicators and are stored directly as the
                // calibration state.
                if (value == 'U' || value == 'N') // check to see if it is the calibration indicator
                {
                    // Set Traditional OBD Settings
                    _calibrationType = ProGpsDmiSecondarySourceType.Generic;
                    _calibration = (ProGpsDmiCalibration)value;
                    _isOBD2HighResolution = false;

                }
                else
                {
                    // Set OBD2 high resolution setting
                    _isOBD2HighResolution = true;
                    // In high-resolution codes an uppercase letter means calibrated; the lowercase
                    // form is the source type.
                    _calibration = (char.IsUpper((char)value)) ? ProGpsDmiCalibration.Calibrated : ProGpsDmiCalibration.Uncalibrated;
                    _calibrationType = (ProGpsDmiSecondarySourceType)(char.ToLower((char)value));
                }
            }

        }
        public bool IsOBD2HighResolution { get => _isOBD2HighResolution; }
        public ProGpsDmiSecondarySourceType OBD2HighResolutionCode { get => _calibrationType; }

        public double StationFt { get; set; }
        public uint Trigger { get; set; }


        /// <summary>
        /// Returns the station midway between each pair of samples where Excellent quality is lost;
        /// samples are expected in station order.
        /// </summary>
        public static double[] FindGpsDropouts(GpsDmiSample[] points)
        {
            List<double> ret = new List<double>();
            for (int i = 1; i < points.Length; i++)
            {
                if (points[i - 1].GpsQuality == ProGpsDmiQuality.Excellent && points[i].GpsQuality != ProGpsDmiQuality.Excellent)
                {
                    ret.Add((points[i - 1].StationFt + points[i].StationFt) / 2);
                }
            }
            return ret.ToArray();
        }

        /// <summary>
        /// Mirror of the dropout search, for points where Excellent quality returns.
        /// </summary>
        public static double[] FindGpsRecoveries(GpsDmiSample[] points)
        {
            List<double> ret = new List<double>();
            for (int i = 1; i < points.Length; i++)
            {

                if (points[i - 1].GpsQuality != ProGpsDmiQuality.Excellent && points[i].GpsQuality == ProGpsDmiQuality.Excellent)
                {
                    ret.Add((points[i - 1].StationFt + points[i].StationFt) / 2);
                }
            }
            return ret.ToArray();
        }

    }

}

/*
 * Wraps one image file on disk as a photo whose GPS data, station label and distance are computed
 * on first use and then cached. The constructor copies the unit system, stationing, begin trigger
 * and feet-per-trigger from the collection data. GPS reads the coordinate tags from the file.
 * Station and Distance both use the trigger sequence when it is nonzero and otherwise fall back to
 * the file name. Image reloads the file on every call and, when either trigger source is
 * PostStationGPS, draws the station text onto that fresh copy before returning it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;
using UnitsLib;

namespace FenveDor.Photo
{
    [Serializable]
    public class FilePhoto : IPhoto
    {

        string _path;
        bool _postStationRequired;
        GPSPoint _gps;
        /// <summary>
        /// Nullable so that a computed -1 is cached like any real distance; null only means it has
        /// not been computed yet.
        /// </summary>
        double? _distance;
        string _station;
        DistanceStation _stationing;
        string _archivePath;
        StationUnits _units;
        double _beginTrigger;
        double _feetPerTrigger;

        public FilePhoto(FileInfo fi, RaltalinData data, bool negative)
        {
            CameraDirection = "";
            Name = "";
            _path = fi.FullName;
            _units = StationUnits.None;
            // Feet and US feet map to English stationing, meters and kilometers map to Metric,
            // and miles maps to MileMarker. Any other unit leaves the value as None.
            switch (data.ReferenceUnits)
            {
                case LengthUnits.Feet:
                case LengthUnits.USFeet:
                    _units = StationUnits.English;
                    break;
                case LengthUnits.Meters:
                case LengthUnits.Kilometers:
                    _units = StationUnits.Metric;
                    break;
                case LengthUnits.Miles:
                    _units = StationUnits.MileMarker;
                    break;
                default:
                    break;
            }
            _stationing = data.Stationing;
            _archivePath = fi.FullName;
            _beginTrigger = data.BeginTrigger;
            _feetPerTrigger = data.FeetPerTrigger;
            // When either end of the run is triggered from PostStationGPS, Image draws the station
            // text into each picture it returns.
            _postStationRequired = data.BeginTriggerSource == TriggerSource.PostStationGPS || data.EndTriggerSource == TriggerSource.PostStationGPS;
        }


        public string Name { get; private set; }

        public string CameraDirection { get; private set; }

        public string Station
        {
            get
            {
                if (_station == null)
                {
                    if (GPS.TriggerSequence != 0) //TRIGGER_SEQUENCE_ID
                    {
                        // Distance in feet from the first trigger: trigger 150, begin 100 and 2 ft
                        // per trigger give (150 - 100) * 2 = 100 ft, which DistanceToStation turns
                        // into station text in the chosen units.
                        double dist = (GPS.TriggerSequence - _beginTrigger) * _feetPerTrigger;
                        _station = _stationing.DistanceToStation(dist, UnitsLib.LengthUnits.Feet, _units, AnalysisDirection.Forward, -1);
                    }
                    else
                    {
                        // Takes the text after the last underscore and drops .jpg and plus signs,
                        // so ..._0012+50.jpg becomes 001250. A name with no underscore keeps the
                        // whole path, because LastIndexOf returns -1 and Remove(0, 0) removes
                        // nothing.
                        _station = _archivePath.Remove(0, _archivePath.LastIndexOf('_') + 1).Replace(".jpg", "").Replace("+", "");
                    }
                }
                return _station;
            }
        }

        public GPSPoint GPS
        {
            get
            {
                if (_gps == null)
                {
                    // Because this reads through RawImage, a missing file is read as the 1x1
                    // placeholder bitmap.
                    _gps = FenveDor.Utility.ImageTools.ReadCoordinatesFromImage(RawImage, true, "");
                }
                return _gps;
            }
        }

        public double Distance
        {
            get
            {
                if (!_distance.HasValue)
                {
                    if (GPS?.TriggerSequence != 0)
                    {
                        // Same trigger-to-feet step as Station, but the result stays numeric and
                        // is converted to the length unit that matches the station units; None
                        // keeps feet.
                        double dist = (GPS.TriggerSequence - _beginTrigger) * _feetPerTrigger;

                        UnitsLib.LengthUnits lengthUnits = UnitsLib.LengthUnits.Feet;
                        switch (_units)
                        {
                            case StationUnits.English:
                                lengthUnits = UnitsLib.LengthUnits.Feet;
                                break;
                            case StationUnits.Metric:
                                // Metric converts to meters even when the data was in
                                // kilometers.
                                lengthUnits = UnitsLib.LengthUnits.Meters;
                                break;
                            case StationUnits.MileMarker:
                                lengthUnits = UnitsLib.LengthUnits.Miles;
                                break;
                            default:
                                break;
                        }

                        _distance = UnitsLib.UnitConverter.Convert(dist, LengthUnits.Feet, lengthUnits);
                    }
                    else if (_archivePath.Contains("PRE_"))
                    {
                        // A path containing PRE_ gets -1 when there is no trigger sequence, before
                        // any file-name parse is tried.
                        _distance = -1;
                    }
                    else
                    {
                        double station = 0;
                        // The file-name station has its plus sign removed, so 0012+50 parses as
                        // 1250; text that does not parse becomes -1.
                        if (!double.TryParse(this.Station, out station))
                        {
                            _distance = -1;
                        }
                        else
                        {
                            _distance = station;
                        }
                    }
                }
                return _distance.Value;
            }
        }

        private Image RawImage
        {
            get
            {
                try
                {
                    return System.Drawing.Image.FromFile(_path);
                }
                catch
                {
                    // File does not exist, so return a dummy image
                }
                // Any failure to load falls back to a 1x1 blank bitmap instead of throwing.
                return new Bitmap(1, 1);
            }
        }

        public Image Image
        {
            get
            {
                if (!_postStationRequired)
                {
                    return RawImage;
                }
                else
                {
                    // The overlay is drawn on the freshly loaded copy, so the file on disk is not
                    // changed.
                    return AddStationToImage(RawImage);
                }
            }
        }

        private Image AddStationToImage(Image i)
        {

            if (GPS.TriggerSequence != 0)
            {
                using (Graphics g = Graphics.FromImage(i))
                {
                    // Font size is 3% of the image height, truncated to an integer; a 1080-pixel
                    // image gives 32.
                    double fHeight = (i.Height * (0.03));
                    Font stationFont = new Font("Segoe UI Semibold", (int)fHeight, FontStyle.Regular);
                    // The text area is the bottom 5% strip, inset 0.5% from the left and 99% wide.
                    // Far alignment places the text at its right end, centered vertically.
                    RectangleF rect = new RectangleF(i.Width * .005f, i.Height * .95f, i.Width * .99f, i.Height * .05f);
                    StringFormat sf = new StringFormat();

                    sf.Alignment = StringAlignment.Far;
                    sf.LineAlignment = StringAlignment.Center;
                    string stationValue = Station.PadLeft(10);
                    SizeF size = g.MeasureString(stationValue, stationFont);
                    // A black box sized to the measured text ends at the rectangle's width, so the
                    // white text has a contrasting background.
                    g.FillRectangle(Brushes.Black, rect.Width - size.Width, rect.Y, size.Width, size.Height);
                    g.DrawString(stationValue, stationFont, Brushes.White, rect, sf);
                }
            }
            return i;
        }

        public void Open()
        {
            // Not used with the direct-access file photo class
        }

        public void Close()
        {
            // Not used with the direct-access file photo class
        }
    }
}

/*
 * Loads the images stored in a folder beside a data file and maps each one to a station and to an
 * offset from the beginning reference, so a viewer can fetch the picture for a given distance.
 * ImageStation derives its station from the image's trigger sequence, or from the file name when
 * there is none, and records whether that worked. ImageStationsX builds the array in file
 * write-time order and searches consecutive pairs of offsets for the image that brackets a
 * requested station. Visible also works as a one-shot flag: GetClosestImageStation hides what it
 * returns until ResetVolatileList shows everything again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

using UnitsLib;

namespace FenveDor.Utility
{
    /// <summary>
    /// Used to visualize collected TurboTamp or Coledge Plus images
    /// </summary>
    [Serializable]
    public class ImageStation : IComparable
    {
        /// <summary>
        /// _remove is the hide flag set by callers, and _valid records whether a station could be
        /// worked out; Visible needs both.
        /// </summary>
        private bool _remove = false;
        private bool _valid = false;
        private bool _postStationRequired = false;
        private string _path = "";
        private double _station = 0;
        private double _ref = 0;
        /// <summary>
        /// Flips the sign of Offset; ImageStationsX passes its Reversed value here.
        /// </summary>
        private bool _neg;

        private GPSPoint _gps = new GPSPoint();

        /// <summary>
        /// Empty instance with no path that is not valid, so Visible is false;
        /// GetClosestImageStation returns one of these when nothing matches.
        /// </summary>
        public ImageStation()
        {
        }

        public ImageStation(string path, RaltalinData data, bool negative)
        {
            _path = path;
            _ref = data.BeginningReference;
            _neg = negative;
            _postStationRequired = (data.BeginTriggerSource == TriggerSource.PostStationGPS || data.EndTriggerSource == TriggerSource.PostStationGPS);

            string stationName = _path.Remove(0, _path.LastIndexOf('_') + 1).Replace(".jpg", "").Replace("+", "");

            // Coordinate tags are read once here, so later property reads never touch the file's
            // metadata again.
            _gps = FenveDor.Utility.ImageTools.ReadCoordinatesFromFile(path, true, "");

            if (_gps.TriggerSequence == 0) //TRIGGER_SEQUENCE_ID
            {
                // Without a trigger sequence, PRE_ files get station -1 and stay invalid, so they
                // are never visible.
                if (_path.Contains("PRE_"))
                {
                    _station = -1;
                    return;
                }
                else
                {
                    // Otherwise the file-name station counts only if it parses: _0012+50.jpg gives
                    // 1250, and a failed parse leaves the image hidden.
                    _valid = double.TryParse(stationName, out _station);
                }
            }
            else
            {
                // A nonzero trigger sequence always marks the station valid.
                _valid = true;
                switch (data.ReferenceUnits)
                {
                    case LengthUnits.Feet:
                        // station = reference + (trigger - BeginTrigger) * FeetPerTrigger,
                        // converted to the reference units. For example, reference 100, trigger
                        // 110, begin 100 and 2.5 ft per trigger give 125 in feet.
                        _station = data.BeginningReference + (_gps.TriggerSequence - data.BeginTrigger) * data.FeetPerTrigger;
                        break;
                    case LengthUnits.Miles:
                        _station = data.BeginningReference + (_gps.TriggerSequence - data.BeginTrigger) * data.FeetPerTrigger * Conversions.FEET_TO_MILES;
                        break;
                    case LengthUnits.Meters:
                        _station = data.BeginningReference + (_gps.TriggerSequence - data.BeginTrigger) * data.FeetPerTrigger * Conversions.FEET_TO_METERS;
                        break;
                    case LengthUnits.Kilometers:
                        _station = data.BeginningReference + (_gps.TriggerSequence - data.BeginTrigger) * data.FeetPerTrigger * Conversions.FEET_TO_KILOMETERS;
                        break;
                }
            }

        }

        /// <summary>
        /// Gets or sets whether the item will be used to generate the volatile list
        /// </summary>
        public bool Visible
        {
            get { return !_remove && _valid; }
            // The setter only changes the hide flag, so setting true cannot make an invalid
            // station visible.
            set { _remove = !value; }
        }

        public string Path
        {
            get { return _path; }
        }

        /// <summary>
        /// Reads the Image from the image file
        /// and returns an image object
        /// </summary>
        public Image Image
        {
            get
            {
                if (_path != "")
                {
                    // Each access loads a new image from disk and tags it with its path; the
                    // caller owns the result.
                    Image img = Image.FromFile(_path);
                    img.Tag = _path;
                    if (_postStationRequired)
                    {
                        if(_gps.TriggerSequence != 0)
                        {
                            // The label is always formatted as feet stationing here, whatever the
                            // data's reference units are.
                            AddStationToImage(img, this.RefStation, LengthUnits.Feet);
                        }
                    }
                    return img;
                }
                else
                {
                    return Image.FromStream(new MemoryStream());
                }
            }
        }

        /// <summary>
        /// Gets the station.
        /// </summary>
        public double RefStation { get { return _station; } }

        /// <summary>
        /// Gets the distance from the beginningReference
        /// </summary>
        public double Offset
        {
            get
            {
                if (!_neg)
                {
                    // Station minus reference: station 1250 with reference 1000 gives 250, or -250
                    // when the run is reversed.
                    return (_station - _ref);
                }
                else
                {
                    return -1 * (_station - _ref);
                }
            }
        }

        public int CompareTo(object obj)
        {
            // obj must be an ImageStation; ordering uses the raw station, not Offset.
            return this.RefStation.CompareTo((obj as ImageStation).RefStation);
        }

        private Image AddStationToImage(Image i, double station, LengthUnits unit)
        {

            using (Graphics g = Graphics.FromImage(i))
            {
                double fHeight = (i.Height * (0.03));
                Font stationFont = new Font("Segoe UI Semibold", (int)fHeight, FontStyle.Regular);

                RectangleF rect = new RectangleF(i.Width * .005f, i.Height * .95f, i.Width * .99f, i.Height * .05f);
                StringFormat sf = new StringFormat();

                sf.Alignment = StringAlignment.Far;
                sf.LineAlignment = StringAlignment.Center;
                string stationValue = "";
                switch (unit)
                {
                    case LengthUnits.Feet:
                        // The plus sign in the format is a literal, so 1250 renders as 0012+50 and
                        // any fraction is rounded away.
                        stationValue = string.Format("{0:0000+00}", station);
                        break;
                    case LengthUnits.Miles:
                        // Miles show three decimals, so 1.23456 becomes 1.235 mi.
                        stationValue = string.Format("{0:#0.000} mi", station);
                        break;
                    case LengthUnits.Meters:
                    case LengthUnits.Kilometers:
                        // Metric puts the plus sign before the last three digits, so 12345 becomes
                        // 012+345.
                        stationValue = string.Format("{0:000+000}", station);
                        break;
                    default:
                        break;
                }

                // No background box is drawn here, and a unit with no case draws an empty string.
                g.DrawString(stationValue, stationFont, Brushes.White, rect, sf);
            }
            return i;
        }

    }

    public class ImageStationsX
    {

        /// <summary>
        /// Starts as an empty array so the searches still work when loading fails.
        /// </summary>
        public ImageStation[] Values = new ImageStation[0];
        /// <summary>
        /// True when the collection and analysis directions disagree; each ImageStation receives it
        /// as its negative flag.
        /// </summary>
        public bool Reversed;

        private Image _blank;
        private readonly string _extension = "*.jpg";
        public ImageStationsX(RaltalinData Data)
        {
            // One 50x50 bitmap, returned by GetClosestImage whenever no image brackets the
            // station.
            _blank = new Bitmap(50, 50);

            // this used to put a large amount of data on the graphics controler
            // images over 1700 images were taking over 556M of RAM!!!

            //Create the table containing the image data
            try
            {
                FileInfo data = new FileInfo(Data.FilePath);

                // The image folder sits beside the data file and is named after it, with the
                // extension replaced by Images, so run1.xyz maps to run1Images.
                string folder = data.FullName.Replace(data.Extension, "Images");

                DirectoryInfo imageDir = new DirectoryInfo(folder);
                if (imageDir.Exists)
                {
                    //Get Direction info
                    AnalysisDirection ana = Data.AnalysisDir;
                    CollectionDirection col = Data.CollectionDir;
                    if (col == CollectionDirection.Negative && ana == AnalysisDirection.Forward || col == CollectionDirection.Positive && ana == AnalysisDirection.Reverse)
                    {
                        Reversed = true;
                    }

                    // Change the order of the images containted in the folder from date/alpha to the LastWriteTimeUtc value
                    FileInfo[] fileinfo = imageDir.GetFiles(_extension, SearchOption.TopDirectoryOnly).OrderBy(f => f.LastWriteTimeUtc).ToArray();
                    // Offsets are later scanned in this order, so the bracket searches rely on
                    // write time following travel along the run.
                    List<ImageStation> imgList = new List<ImageStation>();

                    //Add the data from the files to the RAM
                    foreach (FileInfo f in fileinfo)
                    {
                        imgList.Add(new ImageStation(f.FullName, Data, Reversed));
                    }

                    // Values is assigned only after every file has loaded; an exception from any
                    // one of them, caught below, leaves it empty.
                    Values = imgList.ToArray();
                }
            }
            catch (Exception)
            {
            }
        }

        public Image GetClosestImage(double Station)
        {
            // Scans consecutive pairs and returns the later image of the first pair that brackets
            // Station from below: offsets 0, 10, 20 with station 12 give the image at 20. Only
            // ascending offsets can match.
            for (int i = 1; i < Values.Length; i++)
            {
                if (Values[i - 1].Offset <= Station && Station < Values[i].Offset)
                {
                    return Values[i].Image;
                }
            }

            return this._blank;
        }

        public void ResetVolatileList()
        {
            // Clears every hide flag set by callers; entries that never got a valid station stay
            // hidden.
            foreach (ImageStation x in this.Values)
            {
                x.Visible = true;
            }
        }

        public ImageStation GetClosestImageStation(double Station)
        {
            for (int i = 1; i < Values.Length; i++)
            {
                if (Values[i - 1].Offset <= Station && Station < Values[i].Offset)
                {
                    // The first bracketing entry is handed out once and then hidden. If it is
                    // already hidden, the search stops instead of trying later pairs.
                    if (Values[i].Visible)
                    {
                        Values[i].Visible = false;

                        return Values[i];
                    }
                    else
                    {
                        break;
                    }
                }
            }

            // No match returns a fresh empty ImageStation, whose Path is empty and Visible is
            // false.
            return new ImageStation();
        }

        public int GetClosestImageIndex(double Station)
        {
            int c = Values.Length;

            for (int i = 1; i < c; i++)
            {
                // Accepts descending pairs as well as ascending ones: offsets 20, 10, 0 with
                // station 15 match the first test at i = 1. Returns -1 when nothing brackets the
                // station.
                if ((Values[i - 1].Offset >= Station && Station > Values[i].Offset) ||
                    (Values[i - 1].Offset <= Station && Station < Values[i].Offset))
                {
                    return i;
                }
            }

            return -1;
        }

    }



}

using System;
using System.Drawing;
using System.IO;
using UnitsLib;

namespace FenveDor.Photo
{
    /// <summary>
    /// A JPEG stored inside a run archive, read from its file at the entry's offset when needed.
    /// </summary>
    [Serializable]
    public class ArchivePhoto : IPhoto
    {
        readonly string _archivePath;
        readonly long _position;
        readonly long _size;
        readonly StationUnits _units;
        readonly double _beginTrigger;
        readonly double _feetPerTrigger;
        GPSPoint _gps;

        public ArchivePhoto(RaltalinData data, StationUnits units, string label, string name, string archivePath, long position, long size, bool negative)
        {
            CameraDirection = label;
            Name = name;
            _archivePath = archivePath;
            _position = position;
            _size = size;
            _units = units;
            _beginTrigger = data.BeginTrigger;
            _feetPerTrigger = data.FeetPerTrigger;
        }

        public string Name { get; private set; }

        public string CameraDirection { get; private set; }

        /// <summary>
        /// The JPEG bytes of the entry.
        /// </summary>
        private byte[] ReadBytes()
        {
            using (var fs = new FileStream(_archivePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                byte[] b = new byte[_size];
                fs.Seek(_position, SeekOrigin.Begin);
                int read = 0;
                while (read < b.Length)
                {
                    int n = fs.Read(b, read, b.Length - read);
                    if (n <= 0) break;
                    read += n;
                }
                return b;
            }
        }

        /// <summary>
        /// A new image on each call; a missing or unreadable entry gives a 1x1 bitmap.
        /// </summary>
        public Image Image
        {
            get
            {
                try
                {
                    return System.Drawing.Image.FromStream(new MemoryStream(ReadBytes()));
                }
                catch
                {
                    return new Bitmap(1, 1);
                }
            }
        }

        public GPSPoint GPS
        {
            get
            {
                if (_gps == null)
                    _gps = Utility.ImageTools.ReadCoordinatesFromImage(Image, true, "");
                return _gps;
            }
        }

        /// <summary>
        /// Distance of the photo's trigger from the begin trigger, in the length unit of the
        /// stationing (feet, meters or miles); -1 without a trigger.
        /// </summary>
        public double Distance
        {
            get
            {
                if (GPS == null || GPS.TriggerSequence == 0)
                    return -1;
                double feet = (GPS.TriggerSequence - _beginTrigger) * _feetPerTrigger;
                LengthUnits unit = _units == StationUnits.Metric ? LengthUnits.Meters
                    : _units == StationUnits.MileMarker ? LengthUnits.Miles : LengthUnits.Feet;
                return UnitConverter.Convert(feet, LengthUnits.Feet, unit);
            }
        }

        /// <summary>
        /// Writes the JPEG to path, making its folder; false when that fails.
        /// </summary>
        public bool SaveFile(string path)
        {
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
                File.WriteAllBytes(path, ReadBytes());
                return true;
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write("ArchivePhoto", "SaveFile - " + ex.Message);
                return false;
            }
        }

        public void Open()
        {
            // The entry is read on each use, so there is nothing to keep open
        }

        public void Close()
        {
        }
    }
}

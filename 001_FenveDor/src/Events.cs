using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace FenveDor
{
    /// <summary>
    /// The markers, ignores, notes and errors of a run, kept in location order. Stored as XML
    /// (the .evt entry of a run).
    /// </summary>
    [Serializable]
    public class Events
    {
        private List<Marker> _markers = new List<Marker>();
        private List<Ignore> _ignores = new List<Ignore>();

        [XmlArray("Markers")]
        public Marker[] MarkerValues
        {
            get { return _markers.ToArray(); }
            set { _markers = new List<Marker>(value ?? new Marker[0]); }
        }

        [XmlArray("Ignores")]
        public Ignore[] IgnoreValues
        {
            get { return _ignores.ToArray(); }
            set { _ignores = new List<Ignore>(value ?? new Ignore[0]); }
        }

        public NoteMarker[] Notes { get; set; } = new NoteMarker[0];

        /// <summary>
        /// Data errors met while reading, by location and sample identifier.
        /// </summary>
        public List<ProfileError> Errors { get; set; } = new List<ProfileError>();

        /// <summary>
        /// Whether the markers were already shifted for the profile delay; null in files written
        /// before this was recorded.
        /// </summary>
        public bool? ShiftApplied { get; set; }

        /// <summary>
        /// Inserts the marker in location order; markers at the same location keep the order
        /// they were added in.
        /// </summary>
        public void AddMarker(Marker marker)
        {
            int i = _markers.Count;
            while (i > 0 && _markers[i - 1].LocationFeetFromStart > marker.LocationFeetFromStart) i--;
            _markers.Insert(i, marker);
        }

        public void AddError(double locationFeet, ushort type)
        {
            Errors.Add(new ProfileError { Location = locationFeet, Type = type });
        }

        /// <summary>
        /// Adds an ignored section. With merge, a section that overlaps existing ones is joined
        /// with them into one section that covers all of them.
        /// </summary>
        public void AddIgnore(Ignore ignore, bool merge)
        {
            if (merge)
            {
                foreach (Ignore other in _ignores.Where(x => x.CollidesWith(ignore) || ignore.CollidesWith(x)).ToArray())
                {
                    ignore.StartingPointFt = Math.Min(ignore.StartingPointFt, other.StartingPointFt);
                    ignore.StoppingPointFt = Math.Max(ignore.StoppingPointFt, other.StoppingPointFt);
                    _ignores.Remove(other);
                }
            }
            _ignores.Add(ignore);
        }

        public bool HasMarkerOfType(EventType type)
        {
            return _markers.Any(m => m.EventType == type);
        }

        public void SortIgnores()
        {
            _ignores.Sort(new IgnoreComparer());
        }

        /// <summary>
        /// Drops the markers outside start to end (feet) and clips the ignores to it.
        /// </summary>
        public void TrimMarkers(double startFeet, double endFeet)
        {
            _markers.RemoveAll(m => m.LocationFeetFromStart < startFeet || m.LocationFeetFromStart > endFeet);
            _ignores.RemoveAll(x => x.StoppingPointFt < startFeet || x.StartingPointFt > endFeet);
            foreach (Ignore x in _ignores)
            {
                x.StartingPointFt = Math.Max(x.StartingPointFt, startFeet);
                x.StoppingPointFt = Math.Min(x.StoppingPointFt, endFeet);
            }
        }

        /// <summary>
        /// Writes the events as XML to path, encrypted when asked.
        /// </summary>
        public void Serialize(string path, bool encrypt)
        {
            XmlSerializer xs = new XmlSerializer(typeof(Events));
            using (StreamWriter sw = new StreamWriter(path))
                xs.Serialize(sw, this);
            if (encrypt)
                Crypto.EncryptFile(path, path);
        }

        /// <summary>
        /// Reads events written by Serialize; on failure the error is logged and no events are
        /// returned.
        /// </summary>
        public static Events Deserialize(Stream stream)
        {
            Events tmp = new Events();
            try
            {
                XmlSerializer xs = new XmlSerializer(typeof(Events));
                var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                using (var reader = XmlReader.Create(stream, settings))
                    tmp = (Events)xs.Deserialize(reader);
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "Events", "Deserialize - " + ex.Message);
            }
            return tmp;
        }
    }
}

/*
 * Holds one event marker on a profile: its text, event type, waypoint index, key and
 * latitude/longitude, each kept as a typed property inside one PropertyCollection. The constructor
 * registers the six properties under fixed ids and subscribes to the collection's ValueChanged
 * event. moProperties_ValueChanged turns that event into the public Changed event, which carries
 * the marker's key. SetCoordinates writes both coordinates as one update and raises Changed
 * itself.
 */
using System;
using System.Xml;
using LORDATIX.Collections;
using LORDATIX.Properties;
using XmlReader = LORDATIX.Properties.XMLReader;
using XmlWriter = LORDATIX.Properties.XMLWriter;



namespace LORDATIX.Profiles
{
    public class EventMarker : IKey<string>
    {
        private PropertyCollection _properties;

        //-------------------------------------------
        public event ChangedEventHandler Changed;
        public delegate void ChangedEventHandler(string asKey);

        //-------------------------------------------
        private enum PropertyId { Text = 1, Type = 2, PointIndex = 3, Key = 4, Latitude = 5, Longitude = 6 }
        
        //-------------------------------------------
        /// <summary>
        /// Key is the unique identifier of the EventMarker class instance
        /// </summary>
        public TGString Key { get; }

        public TGString Text { get; }

        public EventMarkerType Type { get; }

        /// <summary>
        /// index of waypoint according to GPS recording
        /// </summary>
        public TGInt32 PointIndex { get; }

        public TGDouble Latitude { get; }
        public TGDouble Longitude { get; }

        string IKey<string>.Key
        {
            get { return this.Key.GetValue(); }
        }

        public bool HasCoordinates
        {
            get
            {
                // Both values must be non-zero, so a marker whose latitude or longitude is exactly
                // 0.0 is reported as having no coordinates.
                return(this.Latitude.GetValue() != 0.0 && this.Longitude.GetValue() != 0.0);
            }
        }

        //-------------------------------------------
        public EventMarker()
        {
            _properties = new PropertyCollection();

            Type = new EventMarkerType((int)PropertyId.Type);
            _properties.Add(Type);

            Text = new TGString((int)PropertyId.Text, "Text");
            _properties.Add(Text);

            PointIndex = new TGInt32((int)PropertyId.PointIndex, "PointIndex");
            _properties.Add(PointIndex);

            Key = new TGString((int)PropertyId.Key, "Key");
            _properties.Add(Key);

            Latitude = new TGDouble((int)PropertyId.Latitude, "Latitude");
            _properties.Add(Latitude);

            Longitude = new TGDouble((int)PropertyId.Longitude, "Longitude");
            _properties.Add(Longitude);

            _properties.ValueChanged += this.moProperties_ValueChanged;
        }
        //-------------------------------------------
        private void moProperties_ValueChanged(int id)
        {
            // Only the five listed ids raise Changed. A change to Key (id 4), or any other id, is
            // ignored, so changing the key does not notify listeners.
            switch((PropertyId)id)
            {
                case(PropertyId.Text):
                case(PropertyId.Type):
                case(PropertyId.PointIndex):
                case(PropertyId.Latitude):
                case(PropertyId.Longitude):
                    this.Changed?.Invoke(this.Key.GetValue());
                    break;
            }
        }
        //-------------------------------------------
        public void SetCoordinates(double afX, double afY)
        {
            // Note the argument order: afY goes to Latitude and afX to Longitude. AllowEvents is
            // off for the two writes and back on afterwards. Changed is then raised directly,
            // once, with the current key.
            _properties.AllowEvents = false;
            Latitude.SetValue(afY);
            Longitude.SetValue(afX);
            _properties.AllowEvents = true;
            this.Changed?.Invoke(this.Key.GetValue());
        }
    }
}

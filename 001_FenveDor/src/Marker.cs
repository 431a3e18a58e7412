/*
 * Describes a point event at a distance in feet from the start. It is stored as a numeric type
 * code and serialized by XmlSerializer as attributes. The code maps to an EventType and from there
 * to a coarser EventCategory. An empty description falls back to the event type name. On read, the
 * Description attribute also carries the source: a value naming an EventSource sets Source instead
 * of the text. MarkerComparer orders markers by location.
 */
using System;
using System.Xml.Serialization;

namespace FenveDor
{
    [Serializable]
    public class Marker
    {
        [XmlAttribute("Location")]
        public double LocationFeetFromStart { get; set; }
        [XmlAttribute("Type")]
        public UInt16 TypeCode { get; set; }
        /// <summary>
        /// This single field backs both Description and DescriptionAttribute; only the attribute
        /// setter can send a value to Source instead.
        /// </summary>
        private string _description = string.Empty;
        [XmlAttribute("Comment")]
        public string Comment { get; set; } = string.Empty;
        [XmlIgnore]
        public string Description
        {
            get
            {
                // With no text set, the type name is shown in upper case with underscores turned
                // to spaces, so GPSDMI_Dropout reads "GPSDMI DROPOUT".
                if (!String.IsNullOrEmpty(_description))
                    return _description;
                else
                    return EventType.ToString().ToUpper().Replace("_"," ");
            }
            set { _description = value; }
        }
        /// <summary>
        /// A type code with no matching enum member still casts without error and lands in the
        /// Other category.
        /// </summary>
        public EventType EventType { get { return (EventType)(TypeCode); } }
        [XmlAttribute("Description")]
        public string DescriptionAttribute {
            get { return _description; }
            // A value that Enum.TryParse accepts, whether a member name or a numeric string, sets
            // Source and leaves _description empty, so the getter then writes an empty attribute.
            set
            {
                EventSource keyPressType;
                if(Enum.TryParse<EventSource>(value, out keyPressType))
                    Source = keyPressType;
                else
                    Description = value;
            }
        }

        public EventCategory Category
        {
            get
            {
                EventCategory category = EventCategory.Other;
                switch (EventType)
                {
                    case EventType.Begin:
                    case EventType.End: category = EventCategory.BeginningEnd; break;

                    case EventType.Event: category = EventCategory.Event; break;

                    case EventType.IgnoreBegin:
                    case EventType.IgnoreEnd: category = EventCategory.Ignore; break;

                    case EventType.KEY_Z:
                    case EventType.KEY_X:
                    case EventType.KEY_C:
                    case EventType.KEY_V:
                    case EventType.KEY_B:
                    case EventType.KEY_N:
                    case EventType.KEY_M: category = EventCategory.Key; break;

                    case EventType.GPSDMI_Dropout:
                    case EventType.GPSDMI_Recovery: category = EventCategory.GPS; break;

                    case EventType.Station_Equation: category = EventCategory.StationEquation; break;
                    default: category = EventCategory.Other; break;
                }
                return category; 
            }
        }
        [XmlIgnore]
        public EventSource Source { get; set; } = EventSource.Manual;

        /// <summary>
        /// XmlSerializer needs this parameterless constructor; it starts the location at -1 and the
        /// type code at 0.
        /// </summary>
        public Marker()
        {
            LocationFeetFromStart = -1;
        }
        public Marker(double location)
        {
            LocationFeetFromStart = location;
        }
        public Marker(double location, UInt16 type)
        {
            LocationFeetFromStart = location;
            TypeCode = type;
        }
        public Marker(double locationFeet, EventType etype, EventSource source, string description = "", string comment = "")
        {
            LocationFeetFromStart = locationFeet;
            TypeCode = (UInt16)etype;
            Source = source;
            Description = description;
            Comment = comment;
        }
        /// <summary>
        /// Unlike the overload above, this one leaves Source at its Manual default.
        /// </summary>
        public Marker(double locationFeet, EventType etype, string description = "", string comment = "")
        {
            LocationFeetFromStart = locationFeet;
            TypeCode = (UInt16)etype;
            Description = description;
            Comment = comment;
        }
    }

    internal class MarkerComparer : System.Collections.Generic.IComparer<Marker>
    {
        public int Compare(Marker x, Marker y)
        {
            // Only locations are compared, so markers at the same distance sort as equal whatever
            // their type.
            return x.LocationFeetFromStart.CompareTo(y.LocationFeetFromStart);
        }
    }
}

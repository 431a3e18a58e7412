/*
 * Describes one event marker (its type, source and trigger number) as an XML type named "Events".
 * The parameterless constructor defaults to a manual event at trigger zero.
 */
using System.Xml.Serialization;
using FenveDor;

namespace FileFormatsStorage.ARD.Header
{
	[XmlType(TypeName = "Events")]
	[System.Serializable]
	public class EventMarker
	{
		[XmlElement] public EventType Type { get; set; }
		[XmlElement] public EventSource Source { get; set; }
		[XmlElement] public double TriggerNumber { get; set; }

		public EventMarker()
		{
			Type = EventType.Event;
			Source = EventSource.Manual;
			TriggerNumber = 0;
		}

		public EventMarker(EventType type, EventSource source, double trigger)
		{
			Type = type;
			Source = source;
			TriggerNumber = trigger;
		}
	}
}

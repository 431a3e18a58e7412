/*
 * Stores GPS points for a begin trigger, a list of events and an end trigger as XML. It writes
 * them to a UTF-16 file and reads them back from a MemoryStream, swallowing errors both ways, so a
 * failed read yields an empty reference. PrePostSettings pairs a padding mode with a trim distance
 * in meters and compares by value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD
{
	/// <summary>
	/// Latitude, Longitude
	/// </summary>
	[XmlRoot("Point")]
	public class LatLon
	{
		[XmlElement] public double Latitude { get; set; }
		[XmlElement] public double Longitude { get; set; }

		/// <summary>
		/// A point counts as set only when both coordinates are nonzero, so (0.0, 12.5) on the
		/// equator is treated as unset.
		/// </summary>
		[XmlIgnore] internal bool Use { get { return Latitude != 0.0 && Longitude != 0.0; } }
	}

	/// <summary>
	/// Trigger Begin; List of event; Trigger End
	/// </summary>
	[XmlRoot("InternalGPSReference")]
	public class InternalGPSReference
	{
		[XmlElement] public LatLon BeginTrigger { get; set; }
		[XmlElement] public List<LatLon> Events { get; set; } = new List<LatLon>();
		[XmlElement] public LatLon EndTrigger { get; set; }

		internal InternalGPSReference()
		{
			Events = new List<LatLon>();
		}

		internal void Serialize(string path)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(InternalGPSReference));
			// StreamWriter with append false creates or truncates the file before serializing
			// starts.
			using (TextWriter WriteFileStream = new StreamWriter(path, false, Encoding.Unicode))
			{
				try { serializer.Serialize(WriteFileStream, this); } catch (Exception) { }
				return;
			}
		}

		internal static InternalGPSReference Deserialize(MemoryStream ms)
		{
			InternalGPSReference tmp = new InternalGPSReference();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(InternalGPSReference));

				// Rewinds so a stream just written by the caller can be passed in directly.
				ms.Position = 0;
				try { tmp = (InternalGPSReference)serializer.Deserialize(ms); } catch (Exception) { }
			}
			catch (Exception) { }
			return tmp;
		}
	}

	public class PrePostSettings
	{
		public enum PrePostMode { File, User, NoPadding };
		internal static readonly PrePostSettings Default = new PrePostSettings(PrePostMode.NoPadding, 300); // pre/post padding disabled

		public PrePostSettings(PrePostMode mode, double trim)
		{
			Mode = mode;
			TrimMeters = trim;
		}

		internal PrePostMode Mode { get; private set; }
		internal double TrimMeters { get; private set; }

		public override bool Equals(object obj)
		{
			if (obj == null || obj.GetType() != GetType()) return false;

			PrePostSettings other = (PrePostSettings)obj;
			return (Mode == other.Mode && TrimMeters == other.TrimMeters);
		}

		public override int GetHashCode()
		{
			// Equal settings build the same string, for example "NoPadding300", so the hash agrees
			// with Equals.
			return (Mode.ToString() + TrimMeters).GetHashCode();
		}
	}
}

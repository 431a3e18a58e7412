using System;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// Settings of the SPAN inertial receiver entry (.span): its zero pitch and roll, in degrees.
	/// </summary>
	[XmlRoot("SpanHeader")]
	public class SpanHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		[XmlElement] public double PitchZero { get; set; }
		[XmlElement] public double RollZero { get; set; }

		/// <summary>
		/// Returns false and gives a default header when parsing fails.
		/// </summary>
		public static bool Deserialize(byte[] b, out SpanHeader t)
		{
			t = new SpanHeader();
			try
			{
				t = (SpanHeader)new XmlSerializer(typeof(SpanHeader)).Deserialize(new MemoryStream(b));
				return true;
			}
			catch (Exception e)
			{
				Console.WriteLine("SpanHeader > Deserialize - " + e.Message);
			}
			return false;
		}
	}
}

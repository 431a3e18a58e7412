using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// Settings of the transverse profile camera entry (.tps).
	/// </summary>
	[XmlRoot("TpsHeader")]
	public class TpsHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		[XmlElement] public string SerialNumber { get; set; }
		[XmlElement] public double ExposureTime { get; set; }
		[XmlElement] public bool ReverseX { get; set; }
		[XmlElement] public bool ReverseY { get; set; }

		public static TpsHeader Deserialize(MemoryStream ms)
		{
			ms.Seek(0, SeekOrigin.Begin);
			return (TpsHeader)new XmlSerializer(typeof(TpsHeader)).Deserialize(ms);
		}
	}
}

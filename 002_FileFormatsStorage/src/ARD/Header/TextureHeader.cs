using System;
using System.IO;
using System.Xml.Serialization;
using FenveDor;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// Settings of one texture entry (.txt1-5). A TriggersPerFoot of 0 defers to the metadata header.
	/// </summary>
	[XmlRoot("TextureHeader")]
	public class TextureHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		[XmlElement] public DeviceType LaserType { get; set; }
		[XmlElement] public double TriggersPerFoot { get; set; }
		[XmlElement] public double XOffset { get; set; }
		[XmlElement] public double YOffset { get; set; }
		[XmlElement] public double LaserScaleOneInch { get; set; }
		[XmlElement] public double LaserZero { get; set; }

		public static TextureHeader Deserialize(byte[] b, ValueOverrides vo)
		{
			var th = (TextureHeader)new XmlSerializer(typeof(TextureHeader)).Deserialize(new MemoryStream(b));
			if (vo != null) { th.TriggersPerFoot = vo.GetOverrideValude(OverrideKey.TriggersPerFoot, th.TriggersPerFoot); }
			return th;
		}
	}
}

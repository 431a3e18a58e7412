using System;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// Settings of one profile entry (.pro1-5): its sensors, sampling and storage format.
	/// </summary>
	[XmlRoot("ProfileHeader")]
	public class ProfileHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		[XmlElement] public string Label { get; set; }
		/// <summary>
		/// Names of a DeviceAttribute and a DeviceType.
		/// </summary>
		[XmlElement] public string EngineType { get; set; }
		[XmlElement] public string LaserType { get; set; }
		[XmlElement] public PofileStorageFormat StorageFormat { get; set; } = PofileStorageFormat.Full;
		[XmlElement] public double HorizontalCalibrationFactor { get; set; } = 80;
		[XmlElement] public double TriggersPerFoot { get; set; }
		[XmlElement] public double SamplesPerFoot { get; set; }
		[XmlElement] public int SampleDivisor { get; set; }
		[XmlElement] public double InternalSamplesPerSecond { get; set; }
		[XmlElement] public double CollectionHighPassSeconds { get; set; }
		[XmlElement] public double DigitalDelay { get; set; }
		[XmlElement] public double AnalogFilter { get; set; }
		[XmlElement] public int AntiAliasing { get; set; }
		[XmlElement] public double LeadInLeadOutFeet { get; set; }
		[XmlElement] public double XOffset { get; set; }
		[XmlElement] public double YOffset { get; set; }
		[XmlElement] public double AccelerometerScale2G { get; set; }
		[XmlElement] public double LaserZero { get; set; }
		[XmlElement] public double LaserScaleOneInch { get; set; }
		[XmlElement] public double TriggerOffset { get; set; }
		[XmlElement] public double BiasInch { get; set; }

		/// <summary>
		/// The overrides of TriggersPerFoot and HorizontalCalibrationFactor replace the stored values.
		/// Bad input raises the XmlSerializer's exception.
		/// </summary>
		public static ProfileHeader Deserialize(byte[] b, ValueOverrides vo)
		{
			var ph = (ProfileHeader)new XmlSerializer(typeof(ProfileHeader)).Deserialize(new MemoryStream(b));
			if (vo != null)
			{
				ph.TriggersPerFoot = vo.GetOverrideValude(OverrideKey.TriggersPerFoot, ph.TriggersPerFoot);
				ph.HorizontalCalibrationFactor = vo.GetOverrideValude(OverrideKey.HorizontalCalibrationFactor, ph.HorizontalCalibrationFactor);
			}
			return ph;
		}
	}
}

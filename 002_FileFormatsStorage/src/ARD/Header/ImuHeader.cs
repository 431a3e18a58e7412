using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// This class provides detailed information about the imu used to capture the data in the ARD file
	/// </summary>
	[XmlRoot("ImuHeader")]
	public class ImuHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		/// <summary>
		/// Get sets the model of the IMU
		/// </summary>
		[XmlElement] public string ImuType { get; set; } = "";

		/// <summary>
		/// Gets sets the serial number of the IMU
		/// </summary>
		[XmlElement] public string ImuSerialNumber { get; set; } = "";

		/// <summary>
		/// Get sets the firmware of the IMU
		/// </summary>
		[XmlElement] public string ImuFirmware { get; set; } = "";

		/// <summary>
		/// Get sets the sampling rate of the IMU
		/// </summary>
		[XmlElement] public double SampleRateHz { get; set; } = 2000.00;

		/// <summary>
		/// Gets sets the timestamp of the system time at the occurance of the zero pitch and roll
		/// </summary>
		[XmlElement] public DateTime CalibrationTime { get; set; }

		/// <summary>
		/// Get sets the timestamp of the system time at occurance of the startup self test
		/// </summary>
		[XmlElement] public DateTime SelfTestTime { get; set; }

		/// <summary>
		/// Gets sets the pitch reading of the IMU to assume when zeroing and aligning, in Degrees
		/// </summary>
		[XmlElement] public double ZeroPitch { get; set; }

		/// <summary>
		/// Get sets the roll reading of the IMU to assume when zeroing and aligning, in degrees
		/// </summary>
		[XmlElement] public double ZeroRoll { get; set; }

		/// <summary>
		/// Gets sets the bias measurement of the IMU Gyros on X in raw counts
		/// </summary>
		[XmlElement] public double XGyroBias { get; set; }

		/// <summary>
		/// Gets sets the bias measurement of the IMU Gyros on Y in raw counts
		/// </summary>
		[XmlElement] public double YGyroBias { get; set; }

		/// <summary>
		/// Gets sets the bias measurement of the Gyros on Z in raw counts
		/// </summary>
		[XmlElement] public double ZGyroBias { get; set; }

		/// <summary>
		/// Defaults to 1.0, and the setter keeps it there unless a value in range is given.
		/// </summary>
		private double _accelerometerScaleFactor = 1.00;
		/// <summary>
		/// Gets sets the scale factor change on the accelerometers due to a recal during configuration, default = 1.0
		/// </summary>
		[XmlElement] public double AccelerometerScaleFactor
		{
			get { return _accelerometerScaleFactor; }
			set
			{
				// Only values strictly between 0.9 and 1.1 are accepted; anything else, including
				// exactly 0.9 or 1.1, is ignored without error. For example, setting 1.2 leaves
				// the previous value in place.
				if (value > .9 && value < 1.1)
					_accelerometerScaleFactor = value;
			}
		}

		public ImuHeader()
		{
		}

		public ImuHeader(string model, string serialnumber, string firmware, double sampleHz)
		{
			ImuType = model;
			ImuSerialNumber = serialnumber;
			ImuFirmware = firmware;
			SampleRateHz = sampleHz;
		}

		/// <summary>
		/// The accelerometer scale goes through the setter, so an out-of-range argument leaves the
		/// factor at 1.0.
		/// </summary>
		public ImuHeader(string imu, double sampleHz = 2000, double xBias = 0, double yBias = 0, double zBias = 0,
			double accelerometerScale = 1)
		{
			ImuType = imu;
			SampleRateHz = sampleHz;
			XGyroBias = xBias;
			YGyroBias = yBias;
			ZGyroBias = zBias;
			AccelerometerScaleFactor = accelerometerScale;
		}

		public byte[] SerializeByteArray()
		{
			byte[] mret = new byte[0];
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(ImuHeader));
				MemoryStream ms = new MemoryStream();
				serializer.Serialize(ms, this);
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				mret = ms.ToArray();
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("ImuHeader > Serialize - " + e.Message);
			}
			return mret;
		}

		/// <summary>
		/// ASCII decoding turns any non-ASCII characters in names or serial numbers into '?', so
		/// the text does not round-trip them.
		/// </summary>
		public string Serialize()
		{
			string mret = "";
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(ImuHeader));
				MemoryStream ms = new MemoryStream();
				StreamWriter sw = new StreamWriter(ms, new UTF8Encoding(false));
				serializer.Serialize(sw, this);
				sw.Flush();
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				// Written as UTF-8 without a byte-order mark, so ASCII decoding leaves no stray
				// characters at the start of the string.
				mret = Encoding.ASCII.GetString(ms.ToArray());
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("ImuHeader > Serialize - " + e.Message);
			}
			return mret;
		}

		/// <summary>
		/// Re-encodes as ASCII, so text that lost characters in Serialize loads back with those
		/// characters replaced.
		/// </summary>
		public static bool Deserialize(string s, out ImuHeader t)
		{
			return Deserialize(Encoding.ASCII.GetBytes(s), out t);
		}

		/// <summary>
		/// Returns false and gives a default header when parsing fails; the caller must check the
		/// result before trusting t.
		/// </summary>
		public static bool Deserialize(byte[] b, out ImuHeader t)
		{
			t = new ImuHeader();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(ImuHeader));
				MemoryStream ms = new MemoryStream(b);
				ms.Seek(0, SeekOrigin.Begin);
				t = (ImuHeader)serializer.Deserialize(ms);
				ms.Close();
				return true;
			}
			catch (Exception e)
			{
				Console.WriteLine("ImuHeader > Deserialize - " + e.Message);
			}
			return false;
		}
	}
}

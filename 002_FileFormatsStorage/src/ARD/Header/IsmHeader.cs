using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using FenveDor;

namespace FileFormatsStorage.ARD.Header
{
	public class IsmArguments
	{
		/// <summary>
		/// Shared sentinel with no attribute and a range of -1, used to mean no ISM arguments.
		/// </summary>
		public static IsmArguments None { get; private set; } = new IsmArguments(DeviceAttribute.Undefined, -1);

		public DeviceAttribute Attribute { get; private set; }

		public double RangeMillimeters { get; private set; }

		public IsmArguments(DeviceAttribute attrib, double mm)
		{
			Attribute = attrib;
			RangeMillimeters = mm;
		}
	}

	/// <summary>
	/// This class provides detailed information about the laser camera system used to capture the data in the ARD file
	/// </summary>
	[XmlRoot("IsmHeader")]
	public class IsmHeader
	{
		[XmlElement] public string FileVersion = "1.0";
		/// <summary>
		/// For IAC interfaced cameras, gets sets the unique camera ID, for IRAD, gets sets the unique handle for the laser
		/// distance meter
		/// </summary>
		[XmlElement] public string CameraSerialNumber { get; set; }

		/// <summary>
		/// Gets sets the maximum distance in mm returned from the distance sensor
		/// </summary>
		[XmlElement] public double RangeMaxMillimeters { get; set; }

		/// <summary>
		/// Gets sets the minimum range in mm returned from the distance sensor
		/// </summary>
		[XmlElement] public double RangeMinMillimeters { get; set; }

		public IsmHeader()
		{
		}

		/// <summary>
		/// The serial number defaults to an empty string, while the parameterless constructor
		/// leaves it null.
		/// </summary>
		public IsmHeader(double rangeMaxMillimeters, double rangeMinMillimeters, string cameraSerialNumber = "")
		{
			CameraSerialNumber = cameraSerialNumber;
			RangeMaxMillimeters = rangeMaxMillimeters;
			RangeMinMillimeters = rangeMinMillimeters;
		}

		public byte[] SerializeByteArray()
		{
			byte[] mret = new byte[0];
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(IsmHeader));
				MemoryStream ms = new MemoryStream();
				serializer.Serialize(ms, this);
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				mret = ms.ToArray();
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("IsmHeader > Serialize - " + e.Message);
			}
			return mret;
		}

		public string Serialize()
		{
			string mret = "";
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(IsmHeader));
				MemoryStream ms = new MemoryStream();
				StreamWriter sw = new StreamWriter(ms, new UTF8Encoding(false));
				serializer.Serialize(sw, this);
				sw.Flush();
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				// The UTF-8 output has no byte-order mark; ASCII decoding replaces any non-ASCII
				// serial characters with '?'.
				mret = Encoding.ASCII.GetString(ms.ToArray());
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("IsmHeader > Serialize - " + e.Message);
			}
			return mret;
		}

		public static bool Deserialize(string s, out IsmHeader t)
		{
			return Deserialize(Encoding.ASCII.GetBytes(s), out t);
		}

		/// <summary>
		/// Returns false and gives a default header with null serial and zero ranges when parsing
		/// fails.
		/// </summary>
		public static bool Deserialize(byte[] b, out IsmHeader t)
		{
			t = new IsmHeader();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(IsmHeader));
				MemoryStream ms = new MemoryStream(b);
				ms.Seek(0, SeekOrigin.Begin);
				t = (IsmHeader)serializer.Deserialize(ms);
				ms.Close();
				return true;
			}
			catch (Exception e)
			{
				Console.WriteLine("IsmHeader > Deserialize - " + e.Message);
			}
			return false;
		}
	}
}

/*
 * Records the GPS receiver name and software version and converts them to and from XML bytes with
 * XmlSerializer. Both directions catch every exception, print it to the console, and return either
 * an empty array or a default-valued header.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// Stores the version of GPS receiver software for the log dll
	/// </summary>
	public class GpsHeader
	{
		[XmlElement] public string FileVersion = "1.1";
		/// <summary>
		/// Private, so XmlSerializer neither writes nor reads it.
		/// </summary>
		private string GpsDevice { get; set; }
		/// <summary>
		/// DefaultValue makes XmlSerializer omit the element when it equals "", and a missing
		/// element leaves the initializer's value.
		/// </summary>
		[XmlElement, DefaultValue("")] public string Receiver = "";
		/// <summary>
		/// An omitted element reads back as 0, matching the initializer.
		/// </summary>
		[XmlElement, DefaultValue(0)] public int SoftwareVersion = 0;

		/// <summary>
		/// Serialize object into byte array
		/// </summary>
		/// <returns></returns>
		public byte[] Serialize()
		{
			byte[] mret = new byte[0];
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(GpsHeader));
				MemoryStream ms = new MemoryStream();
				serializer.Serialize(ms, this);
				ms.Seek(0, System.IO.SeekOrigin.Begin);
				mret = ms.ToArray();
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("GpsHeader > Serialize - " + e.Message);
			}
			return mret;
		}

		public static GpsHeader Deserialize(byte[] b)
		{
			// Returned unchanged if the bytes are not valid GpsHeader XML.
			GpsHeader retVal = new GpsHeader();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(GpsHeader));
				MemoryStream ms = new MemoryStream(b);
				ms.Seek(0, SeekOrigin.Begin);
				retVal = (GpsHeader)serializer.Deserialize(ms);
				ms.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine("GpsHeader > Deserialize - " + e.Message);
			}
			return retVal;
		}
	}
}

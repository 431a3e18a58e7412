/*
 * Holds the COM port logging settings and round-trips them as XML bytes through XmlSerializer and
 * a MemoryStream. Neither direction throws: a failed Serialize returns an empty array, and a
 * failed Deserialize returns a header with default values, after the error message is printed to
 * the console.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	public class ComHeader
	{
		/// <summary>
		/// This is a public field, so XmlSerializer writes it as an element like the properties. If
		/// the XML lacks it, the initializer's "1.0" remains.
		/// </summary>
		[XmlElement] public string FileVersion = "1.0";
		[XmlElement] public ComLoggingFunction Function { get; set; }
		[XmlElement] public string PortName { get; set; }
		[XmlElement] public int BaudRate { get; set; }

		/// <summary>
		/// XmlSerializer needs this public parameterless constructor to create the instance in
		/// Deserialize.
		/// </summary>
		public ComHeader() { }

		public ComHeader(ComLoggingFunction function, string portName, int baudRate)
		{
			Function = function;
			PortName = portName;
			BaudRate = baudRate;
		}

		public byte[] Serialize()
		{
			byte[] tmp = new byte[0];
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(ComHeader));
				MemoryStream ms = new MemoryStream();
				serializer.Serialize(ms, this);
				ms.Seek(0, SeekOrigin.Begin);
				tmp = ms.ToArray();
				ms.Close();
			}
			catch (Exception e) { Console.WriteLine("DiagnosticsHeader > Serialize - " + e.Message); }
			return tmp;
		}

		public static ComHeader Deserialize(byte[] b)
		{
			ComHeader header = new ComHeader();
			try
			{
				XmlSerializer serializer = new XmlSerializer(typeof(ComHeader));
				MemoryStream ms = new MemoryStream(b);
				ms.Seek(0, SeekOrigin.Begin);
				header = (ComHeader)serializer.Deserialize(ms);
				ms.Close();
			}
			catch (Exception e) { Console.WriteLine("DiagnosticsHeader > Deserialize - " + e.Message); }
			return header;
		}
	}
}

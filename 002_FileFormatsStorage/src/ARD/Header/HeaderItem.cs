using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
	/// <summary>
	/// One named system parameter of the metadata header.
	/// </summary>
	public class HeaderItem
	{
		[XmlElement] public string Key { get; set; }
		[XmlElement] public string Value { get; set; }

		public HeaderItem() { }

		public HeaderItem(string key, string value)
		{
			Key = key;
			Value = value;
		}
	}
}

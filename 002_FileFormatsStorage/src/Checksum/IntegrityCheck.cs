using System;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.Checksum
{
    /// <summary>
    /// The CRC-32 of the header, data and events entries of an .adf package, stored in its .chk entry.
    /// </summary>
    public class IntegrityCheck
    {
        [XmlElement] public uint Header { get; set; }
        [XmlElement] public uint Data { get; set; }
        [XmlElement] public uint Events { get; set; }

        public bool Matches(IntegrityCheck other)
        {
            return other != null && Header == other.Header && Data == other.Data && Events == other.Events;
        }

        public static IntegrityCheck Deserialize(MemoryStream ms)
        {
            ms.Seek(0, SeekOrigin.Begin);
            return (IntegrityCheck)new XmlSerializer(typeof(IntegrityCheck)).Deserialize(ms);
        }
    }
}

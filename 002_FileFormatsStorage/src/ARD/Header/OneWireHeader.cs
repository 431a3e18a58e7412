/*
 * Keeps a map of ROM ids to offset strings and stores it in XML as a single `RomTable` text
 * element. The getter flattens the dictionary into bracketed pairs, and the setter parses them
 * back into a new dictionary. `Serialize` and `Deserialize` only write errors to the console and
 * return an empty array or a new empty header instead.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace FileFormatsStorage.ARD.Header
{
    public class OneWireHeader
    {
        [XmlElement]
        public string FileVersion = "1.0";

        /// <summary>
        /// The getter renders entries in dictionary order as "[id,offset]", so {"A1":"5","B2":""}
        /// becomes "[A1,5][B2,]".
        /// </summary>
        [XmlElement]
        [System.ComponentModel.DefaultValue("")]
        public string RomTable
        {
            get
            {
                var sb = new System.Text.StringBuilder();
                foreach (var k in RomDictionary)
                {
                    sb.Append($"[{k.Key},{k.Value}]");
                }

                return sb.ToString();
            }
            set
            {
                // Each assignment replaces the whole dictionary, and null or empty text leaves it
                // empty.
                RomDictionary = new Dictionary<string, string>();
                if (!string.IsNullOrEmpty(value))
                {
                    // Splitting on both brackets and dropping empty pieces turns "[A1,5][B2]" into
                    // "A1,5" and "B2".
                    var arr = value.Split(new char[] { '[', ']' }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (var s in arr)
                    {
                        var romId = "";
                        var romOffset = "";
                        // One part gives an id with an empty offset, two parts give an id and an
                        // offset, and three or more leave the id empty so the piece is skipped; a
                        // repeated id keeps its last offset.
                        var kvp = s.Split(new char[] { ',' }, StringSplitOptions.None);
                        if (kvp.Length == 1)
                        {
                            romId = kvp[0];
                        }
                        else if (kvp.Length == 2)
                        {
                            romId = kvp[0];
                            romOffset = kvp[1];
                        }
                        if (!string.IsNullOrEmpty(romId))
                        {
                            if (RomDictionary.ContainsKey(romId))
                            {
                                RomDictionary[romId] = romOffset;
                            }
                            else
                            {
                                RomDictionary.Add(romId, romOffset);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Marked `XmlIgnore`, so the map is saved and loaded only through `RomTable`.
        /// </summary>
        [XmlIgnore]
        public Dictionary<string, string> RomDictionary { get; set; } = new Dictionary<string, string>();

        public OneWireHeader()
        {
        }

        public byte[] Serialize()
        {
            // Stays empty when serialization fails, because the exception is only printed.
            var b = new byte[0];

            try
            {
                var ser = new XmlSerializer(typeof(OneWireHeader));
                var ms = new MemoryStream();

                ser.Serialize(ms, this);
                ms.Seek(0, SeekOrigin.Begin);
                b = ms.ToArray();

                ms.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine("OneWireHeader > Serialize - " + ex.Message);
            }

            return b;
        }

        public static OneWireHeader Deserialize(byte[] b)
        {
            // Unlike `MetadataHeader.Deserialize`, a failed parse is not rethrown: the caller gets
            // this new, empty header.
            var header = new OneWireHeader();

            try
            {
                var xs = new XmlSerializer(typeof(OneWireHeader));
                var ms = new MemoryStream(b);

                ms.Seek(0, SeekOrigin.Begin);

                header = (OneWireHeader)xs.Deserialize(ms);

                ms.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine("OneWireHeader > Deserialize - " + ex.Message);
            }

            return header;
        }
    }
}

using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace FenveDor
{
    [Serializable]
    [XmlRoot("DynamicHeader")]
    public class DynamicHeader
    {
        [XmlElement("Profiles")]
        public String Name { get; set; }

        [XmlElement("Version")]
        public int Version {  get; set; }

        [XmlElement("Update")]
        public int Update { get; set; }

        /// <summary>
        /// Identifies whether or not to show in dropdown list
        /// </summary>
        [XmlElement("Show")]
        public bool ShowInList { get; set; } = true;

        [XmlElement("Items")]
        public DynamicHeaderItem[] Item { get; set; }

        public DynamicHeader()
        {
            Name = "";
            Item = new DynamicHeaderItem[0];
        }

        public DynamicHeader(string name, DynamicHeaderItem[] items)
        {
            Name = name;
            Item = items;
        }

        public string State
        {
            get
            {
                string s = "";
                string n = Name.ToLower();
                if(n.Contains("texas"))
                {
                    s = "TX";
                }
                else if(n.Contains("oregon"))
                {
                    s = "OR";
                }

                return s;
            }
        }

        public static DynamicHeader Deserialize(string Path)
        {
            DynamicHeader header = new DynamicHeader();
            try
            {
                if (File.Exists(Path))
                {
                    XmlSerializer reader = new XmlSerializer(typeof(DynamicHeader));
                    StreamReader file = new StreamReader(Path);
                    header = (DynamicHeader)reader.Deserialize(file);
                    file.Close();
                }
                else
                {
                    Console.WriteLine("File not found.");
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }

            return header;
        }

        public static DynamicHeader Deserialize(StringBuilder sb)
        {
            DynamicHeader header = new DynamicHeader();
            try
            {
                MemoryStream strm = new MemoryStream();
                StreamWriter wrtr = new StreamWriter(strm);
                wrtr.Write(sb.ToString());
                wrtr.Flush();
                strm.Position = 0;

                StreamReader rdr = new StreamReader(wrtr.BaseStream);
                XmlSerializer reader = new XmlSerializer(typeof(DynamicHeader));
                header = (DynamicHeader)reader.Deserialize(rdr);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }

            return header;
        }


        public static DynamicHeader Deserialize(Stream stream)
        {
            DynamicHeader header = new DynamicHeader();
            try
            {
                using (StreamReader sr = new StreamReader(stream))
                {
                    XmlSerializer reader = new XmlSerializer(typeof(DynamicHeader));
                    header = (DynamicHeader)reader.Deserialize(sr);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }

            return header;
        }

        public bool Serialize(string path)
        {
            try
            {
                XmlSerializer writer = new XmlSerializer(typeof(DynamicHeader));
                TextWriter file = new StreamWriter(path, false, Encoding.Unicode);
                writer.Serialize(file, this);
                file.Close();

                return true;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }

            return false;
        }

        public static DynamicHeader Universal
        {
            get
            {
                string universal = @"<?xml version=""1.0"" encoding=""utf-16""?> 
<DynamicHeader xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""> 
  <Profiles>Universal</Profiles>\
  <Items>\
    <Key>BEGINNING_STATION</Key>\
    <Description>Beginning Station</Description>
    <Mask><![CDATA[9999999.999]]></Mask>
  </Items>
  <Items>
    <Key>Job</Key>
    <Description>Job</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>Progject</Key>
    <Description>Project</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items> 
  <Items>
    <Key>District</Key>
    <Description>District</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
    <NewLine>true</NewLine>
  </Items>
  <Items>
    <Key>Pavement</Key>
    <Description>Pavement</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>Route</Key>
    <Description>Route</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>County</Key>
    <Description>County</Description>
    <Mask>999</Mask>
  </Items>
  <Items>
    <Key>Divison</Key>
    <Description>Divison</Description>
    <Mask>99</Mask>
  </Items>
  <Items>
    <Key>Residence</Key>
    <Description>Residence</Description>
    <Mask>99</Mask>
    <NewLine>true</NewLine>
  </Items>
  <Items>
    <Key>Lane</Key>
    <Description>Lane</Description>
    <Mask><![CDATA[&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>Highway</Key>
    <Description>Highway</Description>
    <Mask><![CDATA[&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>WheelPath</Key>
    <Description>Wheel Path</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>Pass</Key>
    <Description>Pass</Description>
    <Mask><![CDATA[&&&&&&&&&&]]></Mask>
    <NewLine>true</NewLine>
  </Items>
  <Items>
    <Key>Comments</Key>
    <Description>Comments</Description>
    <Mask></Mask>
  </Items>
  <Items>
    <Key>SITE</Key>
    <Description>Site Identification</Description>
    <Mask><![CDATA[&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>OPERATOR</Key>
    <Description>Operator and Driver</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>VEHICLE</Key>
    <Description>Vehicle Identification</Description>
    <Mask><![CDATA[&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>ROAD</Key>
    <Description>Road Description</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>LANE</Key>
    <Description>Lane Measured</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>INSIDE</string>
      <string>OUTSIDE</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>TRAVEL</Key>
    <Description>Travel Direction</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>NORTH</string>
      <string>EAST</string>
      <string>SOUTH</string>
      <string>WEST</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>HORIZ_OFFSET</Key>
    <Description>Horizontal Offset (m)</Description>
    <Mask><![CDATA[999.99]]></Mask>
  </Items>
  <Items>
    <Key>TAPE_WIDTH</Key>
    <Description>Tape Width (mm)</Description>
    <Mask><![CDATA[999.9]]></Mask>
    <Value>50.8</Value>
  </Items>
  <Items>
    <Key>BEGINNING_DESCRIPTION</Key>
    <Description>Beginning Description</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>ENDING_DESCRIPTION</Key>
    <Description>Ending Description</Description>
    <Mask><![CDATA[&&&&&&&&&&&&&&&&&&&&&&&&&]]></Mask>
  </Items>
  <Items>
    <Key>ENDING_STATION</Key>
    <Description>Ending Station</Description>
    <Mask><![CDATA[9999999.99]]></Mask>
  </Items>
  <Items>
    <Key>USER_DISTANCE</Key>
    <Description>Stop Distance (m)</Description>
    <Mask><![CDATA[9999.9]]></Mask>
  </Items>
  <Items>
    <Key>SURFACE_TYPE</Key>
    <Description>Surface Type</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>A-CC</string>
      <string>P-CC</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>SURFACE_CONDITION</Key>
    <Description>Surface Condition</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>V. GOOD</string>
      <string>GOOD</string>
      <string>FAIR</string>
      <string>POOR</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>CLOUD_CONDITIONS</Key>
    <Description>Cloud Conditions</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>CLEAR</string>
      <string>P. CLOUDY</string>
      <string>CLOUDY</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>OTHER_WEATHER</Key>
    <Description>Other Weather Conditions</Description>
    <Mask></Mask>
    <ValueOptions>
      <string>CONDITIONS OK</string>
      <string>STEADY CROSSWIND</string>
      <string>WIND GUSTS</string>
      <string>HOT AND HUMID</string>
      <string>HAZY</string>
      <string>LOW SUN ANGLE</string>
    </ValueOptions>
  </Items>
  <Items>
    <Key>FILTER</Key>
    <Description>Filter Wavelength (m)</Description>
    <Mask><![CDATA[999.9]]></Mask>
  </Items>
  <Items>
    <Key>SPIKE</Key>
    <Description>Spike Tolerance (mm)</Description>
    <Mask><![CDATA[999.9]]></Mask>
  </Items>
  <Items>
    <Key>USER_AIR_TEMP</Key>
    <Description>Air Temperature</Description>
    <Mask><![CDATA[#99.9]]></Mask>
  </Items>
  <Items>
    <Key>USER_SURFACE_TEMP</Key>
    <Description>Surface Temperature</Description>
    <Mask><![CDATA[#99.9]]></Mask>
  </Items>
</DynamicHeader>";
                return Deserialize(new MemoryStream(Encoding.ASCII.GetBytes(universal)));
            }
        }
    }

    [Serializable]
    public class DynamicHeaderItem
    {
        public DynamicHeaderItem()
        {
            Key = "";
            Description = "";
            Mask = "";
            NewLine = false;
            Visible = true;
        }


        public string Key { get; set; }

        public string Description { get; set; }

        public string Tooltip { get; set; }
        
        public string Mask { get; set; }

        public string SpecialFormat { get; set; }

        public string[] ValueOptions { get; set; }

        public bool NewLine { get; set; }

        public bool EventOnValidChange { get; set; }

        public bool Visible { get; set; } = true;

        public bool CanBeEmpty { get; set; } = true;

        public double Min { get; set; } = Double.MinValue;

        public double Max { get; set; } = Double.MaxValue;
    }

    /// <summary>
    /// Methods and properties used to encode and decode 
    /// user selected dynamic metadata.
    /// </summary>
    public class DynamicProperty
    {
        /// <summary>
        /// Indicates whether or not the struct is valid
        /// </summary>
        public bool Valid;
        public string Key;
        public string Description;
        public string Value;

        private readonly char[] separator = new char[] { '#', '$', '@' };

        public DynamicProperty(string s)
        {
            if (s == null)
                return;

            if (s.StartsWith("#"))
                s = s.Substring(1);

            var items = s.Split(separator);
            if (items.Length == separator.Length)
            {
                Key = items[0];
                Description = items[1];
                Value = items[2];
                Valid = true;
            }
            else
            {
                Valid = false;
            }
        }

        public DynamicProperty(string key, string description, string value)
        {
            Key = key;
            Description = description;
            Value = value;
            Valid = true;
        }

        /// <summary>
        /// Returns a serialized version of the struct.
        /// </summary>
        /// <value>The key, description and value joined by the separators.</value>
        public string Serialized
        {
            get
            {
                return $"#{Key}${Description}@{Value}";
            }
        }
    }
}

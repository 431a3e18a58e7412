/*
 * Parses comma-separated diagnostic log lines into Message objects and writes lists of them as
 * XML. A Message keeps the hex-coded address, device type and attribute as integers and turns them
 * into display names when read. Address 0 uses the master tables and any other address uses the
 * slave tables. The first character of the log text sets the message type. MessageList gathers
 * messages and serializes itself with XmlSerializer under a DocumentElement root.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace Packets.RealTimeDiagnostics
{
    class Rs485Address
    {
        /// <summary>
        /// Any address not listed here, such as 3, returns an empty string.
        /// </summary>
        internal static string AddressToString(int addr)
        {
            string s = "";
            switch (addr)
            {
                case 0:
                    s = "DAU";
                    break;
                case 1:
                    s = "ODS 1";
                    break;
                case 2:
                    s = "ODS 2";
                    break;
                case 4:
                    s = "Switch Pod";
                    break;
                case 8:
                    s = "Photo Cell";
                    break;
                case 16:
                    s = "ODS 3";
                    break;
                case 32:
                    s = "ODS 4";
                    break;
                case 64:
                    s = "ODS 5";
                    break;
                case 128:
                    s = "Texture 1";
                    break;
                case 129:
                    s = "Texture 2";
                    break;
            }
            return s;
        }
    }

    class SlaveDevice
    {
        /// <summary>
        /// Unlisted type codes return an empty string, and unlisted attribute codes below do the
        /// same.
        /// </summary>
        internal static string TypeToString(int type)
        {
            string s = "";
            switch (type)
            {
                case 1:
                    s = "SLS5200";
                    break;
                case 2:
                    s = "TriODS";
                    break;
                case 3:
                    s = "RoLine 1K";
                    break;
                case 4:
                    s = "RoLine 3K";
                    break;
                case 5:
                    s = "Optocator 62.5K";
                    break;
                case 6:
                    s = "AR700";
                    break;
                case 7:
                    s = "RoadMap";
                    break;
            }
            return s;
        }
        internal static string AttributeToString(int attrib)
        {
            string s = "";
            switch (attrib)
            {
                case 1:
                    s = "0.3 Radian Analog Filter";
                    break;
                case 2:
                    s = "0.3 Radian Analog Filter with 24 Hz Anti-Aliasing Filter";
                    break;
                case 3:
                    s = "0.8 Radian Analog Filter";
                    break;
                case 4:
                    s = "0.8 Radian Analog Filter with 132 Hz Anti-Aliasing Filter";
                    break;
                case 5:
                    s = "0.7 Radian Analog Filter";
                    break;
                case 6:
                    s = "0.7 Radian Analog Filter with 75 Hz Anti-Aliasing Filter";
                    break;
                case 7:
                    s = "Digital Profiling System";
                    break;
                case 8:
                    s = "0.5 Radian Analog Filter with 132 Hz Anti-Aliasing Filter";
                    break;
                case 9:
                    s = "RTP Profiling System";
                    break;
                case 10:
                    s = "Digital Network Module (Profile)";
                    break;
                case 11:
                    s = "Digital Network Module (Laser)";
                    break;
            }
            return s;
        }
    }

    public class MasterDevice
    {
        internal static string TypeToString(int type)
        {
            string s = "";
            switch (type)
            {
                case 4:
                    s = "Rabbit 3000 System";
                    break;
                case 6:
                    s = "Rabbit 6000 System";
                    break;
            }
            return s;
        }
        internal static string AttributeToString(int attrib)
        {
            // For example 3 gives "Version 3"; zero or a negative value gives an empty string.
            if (attrib > 0)
                return string.Format("Version {0}", attrib);
            else
                return "";
        }
    }

    public class Message
    {
        private int _rs485Address;       //0 = DAU, 1 = ODS1, 2 = ODS2, 4 = Switch, 8 = Photo Cell, 16 = ODS3, 32 = ODS4, 64 = ODS5, 128 = Texture1, 129 = Texture2
        private int _deviceType;        //Rabbit 6000 | Rabbit 3000 | Ro-Line 1K | Ro-Line 3K | Optocator 62.5K | TriODS | SLS-5200 | AR700 | RoadMap
        private int _deviceAttribute;   //Master Device: Version #     Slave Devices: {FIR Filter bandwith options Plus DPS or RTP}
        public string SecondsSinceBoot { get; set; } = ""; 
        public string IpAddress { get; set; } = "";
        public string LogString { get; set; } = "";

        public Message()
        {
        }
        private static char[] fieldSeparator = new char[] { ',' };
        /// <summary>
        /// Fields are address, type, attribute, seconds since boot, IP address and log text, in
        /// that order. A line with fewer than six fields leaves every property at its default and
        /// IsValid false.
        /// </summary>
        public Message(string s)
        {
            string[] fields = s.Split(fieldSeparator);
            if (fields.Length >= 6)
            {
                // The three codes are hexadecimal, so "1A" reads as 26. Text that fails to parse
                // leaves 0, which the display properties treat as the master address.
                int.TryParse(fields[0], System.Globalization.NumberStyles.HexNumber, CultureInfo.CurrentCulture, out _rs485Address);
                int.TryParse(fields[1], System.Globalization.NumberStyles.HexNumber, CultureInfo.CurrentCulture, out _deviceType);
                int.TryParse(fields[2], System.Globalization.NumberStyles.HexNumber, CultureInfo.CurrentCulture, out _deviceAttribute);
                SecondsSinceBoot = fields[3];
                IpAddress = fields[4];
                if (fields[5].Length > 0)
                {
                    // The marker character chooses the type and is then dropped from the log text.
                    switch (fields[5][0])
                    {
                        case '!': Type = MessageType.Error;
                            break;
                        case '$': Type = MessageType.GPS;
                            break;
                        case '>': Type = MessageType.Diagnostic;
                            break;

                        default: Type = MessageType.Unknown;
                            break;
                    }
                    LogString = fields[5].Substring(1);
                    // Commas inside the log text were split apart above, so extra fields are
                    // rejoined with single spaces; ">temp" and "ok" give "temp ok".
                    for (int i = 6; i < fields.Length; i++)
                    {
                        LogString += String.Format(" {0}", fields[i]);
                    }

                    IsValid = true;
                }
                else
                {
                    // An empty log field marks the message invalid, while the first five fields
                    // stay parsed.
                    LogString = "";
                    IsValid = false;
                }
            }
        }

        public string[] Params
        {
            get
            {
                // Display strings are listed in the same order as the input fields.
                return new string[] { Rs485Adress, DeviceType, DeviceAttribute, SecondsSinceBoot, IpAddress, LogString };
            }
        }
        public string Rs485Adress
        {
            get
            {
                return Rs485Address.AddressToString(_rs485Address);
            }
        }
        public string DeviceType
        {
            get
            {
                // Address 0 is the master; every other address uses the slave tables.
                if (_rs485Address != 0)
                    return SlaveDevice.TypeToString(_deviceType);
                else
                    return MasterDevice.TypeToString(_deviceType);
            }
        }
        public string DeviceAttribute
        {
            get 
            {
                if (_rs485Address != 0)
                    return SlaveDevice.AttributeToString(_deviceAttribute);
                else
                    return MasterDevice.AttributeToString(_deviceAttribute);
            }
        }
        /// <summary>
        /// Type and IsValid are kept out of the XML.
        /// </summary>
        [XmlIgnore]
        public MessageType Type { get; private set; }
        [XmlIgnore]
        public bool IsValid { get; private set; }
    }

    [XmlRoot("DocumentElement")]
    public class MessageList
    {
        List<Message> _list = new List<Message>();
        public MessageList()
        {
            _list = new List<Message>();
        }
        public void Add(Message m)
        {
            _list.Add(m);
        }
        /// <summary>
        /// The getter returns a new array each time, so changing that array leaves the list as it
        /// was. The setter discards any value assigned to it.
        /// </summary>
        public Message[] Data
        {
            get { return _list.ToArray(); }
            set { }
        }

        /// <summary>
        /// Returns the stream rewound to its start so the caller can read it at once. If
        /// serialization throws, the error goes to the console and the stream may be empty or
        /// partial.
        /// </summary>
        public MemoryStream Serialize()
        {
            MemoryStream ms = new MemoryStream();
            try
            {
                XmlSerializer mySerializer = new XmlSerializer(typeof(MessageList));
                mySerializer.Serialize(ms, this);
                ms.Seek(0, SeekOrigin.Begin);
            }
            catch(Exception ex)
            {
                Console.WriteLine(ex);
            }
            return ms;
        }
    }
}

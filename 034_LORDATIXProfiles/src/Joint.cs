/*
 * A joint or crack note on a profile, identified by a string key. It carries a JointType note (id
 * 4) and a location index (id 6) as properties in a PropertyCollection. A new instance gets a
 * fresh GUID key. Read replaces that key and the property values from XML. Write emits a Joint
 * element with the Key attribute that Read expects.
 */
using System;
using System.Xml;
using System.Xml.XPath;

using LORDATIX.Properties;

namespace LORDATIX.Profiles
{
    public class Joint
    {
        public string Key { get; private set; }

        protected PropertyCollection Properties { get; }

        public JointType JointNote { get; }
        public TGDouble LocationIndex { get; }

        public Joint()
        {
            this.Key = Guid.NewGuid().ToString("D");

            this.Properties = new PropertyCollection();
            this.JointNote = new JointType(4);
            this.Properties.Add(this.JointNote);

            this.LocationIndex = new TGDouble(6, "LocationIndex");
            this.Properties.Add(this.LocationIndex);
        }

        public void Read(XmlNode node)
        {
            // If the node has no Key attribute, SelectSingleNode returns null and reading
            // InnerText throws.
            this.Key = node.SelectSingleNode("@Key").InnerText;

            XMLReader.LoadData(this.Properties, node);
        }

        public void Read(XPathNavigator navigator)
        {
            this.Key = navigator.SelectSingleNode("@Key").Value;
            XMLReader.LoadData(this.Properties, navigator);
        }

        public void Write(XmlWriter writer)
        {
            writer.WriteStartElement("Joint");
            writer.WriteAttributeString("Key", this.Key);
            XMLWriter.Write(this.Properties, writer);
            writer.WriteEndElement();
        }

        public void SetUnitSystem(bool isMetric)
        {
            this.Properties.SetUnitSystem(isMetric);
        }
    }
}

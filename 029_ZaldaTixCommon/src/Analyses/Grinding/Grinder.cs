/*
 * Keeps a grinder's settings (a name and four numeric values, three of them with unit settings) in
 * one property collection under a string key. Value changes in the collection are passed on as
 * PropertyChanged, named after the changed property. XML serialization writes the key and then the
 * properties, and reading restores both. CopyTo transfers every setting to another instance with
 * that instance's events off.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Schema;
using System.Xml.Serialization;
using LORDATIX;
using LORDATIX.Units;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.Grinding
{
    public sealed class Grinder : IXmlSerializable, INotifyPropertyChanged
    {
        /// <summary>
        /// The integer values are the IDs the properties are created with, and
        /// Properties_ValueChanged uses them to look a property up again.
        /// </summary>
        private enum eProperty : int { Wheelbase = 1, HeadPosition = 2, TandemSpread = 3, ShortWavelengthCutoff = 5, Name = 6, }

        public event PropertyChangedEventHandler? PropertyChanged;

        /// <summary>
        /// Starts as a fresh GUID string; ReadXml and the keyed constructor replace it.
        /// </summary>
        public string Key { get; private set; }

        private PropertyCollection Properties { get; }

        public TGString Name { get; }

        public TGSingle Wheelbase { get; }
        public TGSingle HeadPosition { get; }
        public TGSingle TandemSpread { get; }
        public TGSingle ShortWavelengthCutoff { get; }
        /// <summary>
        /// Chains to the parameterless constructor first, so all properties exist before the
        /// generated key is overwritten.
        /// </summary>
        public Grinder(string key) : this()
		{
            Key = key;
		}

        public Grinder()
        {
            Key = Guid.NewGuid().ToString();
            Properties = new PropertyCollection();

            Name = new TGString((int)eProperty.Name, "Name");
            Properties.Add(Name);

            Wheelbase = new TGSingle((int)eProperty.Wheelbase, "Wheelbase");
            Wheelbase.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            Properties.Add(Wheelbase);

            HeadPosition = new TGSingle((int)eProperty.HeadPosition, "HeadPosition");
            Properties.Add(HeadPosition);

            TandemSpread = new TGSingle((int)eProperty.TandemSpread, "TandemSpread");
            TandemSpread.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            Properties.Add(TandemSpread);

            ShortWavelengthCutoff = new TGSingle((int)eProperty.ShortWavelengthCutoff, "ShortWavelengthCutoff");
            ShortWavelengthCutoff.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            ShortWavelengthCutoff.NumberDecimalDigits = 3;
            Properties.Add(ShortWavelengthCutoff);

            // Subscribed only after every property has been added, so later value changes are
            // passed on as PropertyChanged.
            Properties.ValueChanged += new PropertyCollection.ValueChangedEventHandler(Properties_ValueChanged);
        }

        private void Properties_ValueChanged(int aiID)
        {
            // aiID is the changed property's ID, so a change to TandemSpread arrives as 3 and is
            // reported under the name "TandemSpread".
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(Properties[aiID].Name));
        }

        public void Read(XPathNavigator parentNode)
        {
            XMLReader.Load(Properties, parentNode);
        }

        public void CopyTo(Grinder target, bool useTargetUnits)
        {
            // Events on the target collection are switched off for the whole copy and switched
            // back on at the end.
            target.Properties.AllowEvents = false;
            target.Name.SetValue(Name.GetValue());
            target.HeadPosition.SetValue(HeadPosition.GetValue());
            // When true, each numeric value goes over with the source's unit ID and the target's
            // own unit is not set. Otherwise the target is first given the source's unit, and then
            // the number is copied as it is.
            if (useTargetUnits)
            {
                target.ShortWavelengthCutoff.SetValue(ShortWavelengthCutoff.GetValue(), ShortWavelengthCutoff.Unit.ID);
                target.TandemSpread.SetValue(TandemSpread.GetValue(), TandemSpread.Unit.ID);
                target.Wheelbase.SetValue(Wheelbase.GetValue(), Wheelbase.Unit.ID);
            }
            else
            {
                target.ShortWavelengthCutoff.SetUnit(ShortWavelengthCutoff.Unit.ID, false);
                target.ShortWavelengthCutoff.SetValue(ShortWavelengthCutoff.GetValue());
                target.TandemSpread.SetUnit(TandemSpread.Unit.ID, false);
                target.TandemSpread.SetValue(TandemSpread.GetValue());
                target.Wheelbase.SetUnit(Wheelbase.Unit.ID, false);
                target.Wheelbase.SetValue(Wheelbase.GetValue());
            }
            target.Properties.AllowEvents = true;
        }

        public void SetUnitSystem(bool abMetric)
        {
            Properties.SetUnitSystem(abMetric);
        }

        public XmlSchema? GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Loads the element's subtree into an XPath document and moves to its first child. It
        /// reads the Key child, then the property data, then consumes the element's end tag, so a
        /// Key child is required.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            {
                using var subReader = reader.ReadSubtree();
                subReader.Read();
                XPathDocument doc = new XPathDocument(subReader);
                XPathNavigator nav = doc.CreateNavigator();
                nav.MoveToFirstChild();
                Key = nav.SelectSingleNode("Key").Value;

                XMLReader.LoadData(Properties, nav);
            }
            reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter writer)
        {
            // Key is written before the properties, which is the layout ReadXml expects.
            writer.WriteElementString("Key", Key);
            XMLWriter.Write((IEnumerable<IProperty>)Properties, writer);
        }
    }
}

/*
 * Holds one grinding strategy: its settings as typed property objects registered in a single
 * PropertyCollection, plus a grinder and a list of grinding locations. The constructor builds each
 * property with its unit and default, then subscribes to change events from the collection and the
 * grinder. Both handlers re-raise PropertyChanged with an empty name, except for changes to
 * TotalGrindingLength. Read and Write round-trip the key, properties, grinder and locations
 * through XML. CopyTo, UpdateTotalGround and SetUnits copy settings to another strategy, derive
 * the total ground length, and switch unit systems down through the grinder and every location.
 */
using System;
using System.ComponentModel;
using System.Xml;
using System.Xml.XPath;
using LORDATIX.Collections;
using LORDATIX.Properties;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Grinding
{
    /// <summary>
    /// Identified by the string Key through IKey&lt;string&gt;, and observable through
    /// INotifyPropertyChanged so bound views refresh when any setting changes.
    /// </summary>
    public sealed class GrindingStrategy : IKey<string>, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public string Key { get; private set; }

        /// <summary>
        /// Registration in this collection is what lets XMLReader and XMLWriter load and save a
        /// property and what routes its changes to Properties_ValueChanged.
        /// </summary>
        private PropertyCollection Properties { get; }

        public TGString Name { get; }

        public TGString Comments { get; }

        public TGString FileKey { get; }

        public TGString OriginalKey { get; }

        public TGSingle TotalGrindingLength { get; }

        public TGSingle MaxGrindingDepth { get; }

        public Grinder Grinder { get; }

        public TGBoolean AvoidDeepGrinding { get; }

        public TGBoolean UseMinGroundLength { get; }

        public TGSingle MinGroundLength { get; }

        public TGBoolean UseMinGroundGap { get; }

        public TGSingle MinGroundGap { get; }

        public GrindingLocationCollection GrindingLocations { get; }

        public GrindingStrategy()
        {
            // Each new strategy gets a fresh GUID in hyphenated "D" form; the string constructor
            // and Read may replace it afterwards.
            this.Key = Guid.NewGuid().ToString("D");

            // Read and CopyTo update this grinder in place rather than replacing it, so the
            // subscription made at the end of the constructor stays attached.
            this.Grinder = GrinderFactory.Create25Foot();
            this.GrindingLocations = new GrindingLocationCollection();

            // Every property below follows the same pattern: create it with its eProperty ID and
            // XML name, set unit and default, then add it to Properties.
            this.Properties = new PropertyCollection();
            this.FileKey = new TGString(eProperty.FileKey, "FileKey");
            this.Properties.Add(this.FileKey);

            this.Comments = new TGString(eProperty.Comments, "Comments");
            this.Properties.Add(this.Comments);

            this.OriginalKey = new TGString(eProperty.OriginalKey, "OriginalKey");
            this.Properties.Add(this.OriginalKey);

            this.Name = new TGString(eProperty.Name, "Name");
            this.Properties.Add(this.Name);

            this.AvoidDeepGrinding = new TGBoolean(eProperty.AvoidDeepGrinding, "AvoidDeepGrinding");
            this.Properties.Add(this.AvoidDeepGrinding);

            this.TotalGrindingLength = new TGSingle(eProperty.TotalGrindingLength, "TotalGrindingLength");
            this.TotalGrindingLength.SetUnit(eUnit.Feet, false);
            this.TotalGrindingLength.NumberDecimalDigits = 0;
            this.Properties.Add(this.TotalGrindingLength);

            this.MaxGrindingDepth = new TGSingle(eProperty.MaxGrindingDepth, "MaxGrindingDepth");
            this.MaxGrindingDepth.SetUnit(eUnit.Inches, false);
            // Defaults are a 0.3 inch depth limit, a 5 foot minimum ground length and a 10 foot
            // minimum gap, with both minimum checks switched on.
            this.MaxGrindingDepth.SetValue(0.3f);
            this.MaxGrindingDepth.DisplayFormat.NumberDecimalDigits = 2;
            this.Properties.Add(this.MaxGrindingDepth);

            this.UseMinGroundLength = new TGBoolean(eProperty.UseMinGroundLength, "UseMinGroundLength");
            this.UseMinGroundLength.SetValue(true);
            this.Properties.Add(this.UseMinGroundLength);

            this.MinGroundLength = new TGSingle(eProperty.MinGroundLength, "MinGroundLength");
            this.MinGroundLength.SetUnit(eUnit.Feet, false);
            this.MinGroundLength.SetValue(5);
            this.Properties.Add(this.MinGroundLength);

            this.UseMinGroundGap = new TGBoolean(eProperty.UseMinGroundGap, "UseMinGroundGap");
            this.UseMinGroundGap.SetValue(true);
            this.Properties.Add(this.UseMinGroundGap);

            this.MinGroundGap = new TGSingle(eProperty.MinGroundGap, "MinGroundGap");
            this.MinGroundGap.SetUnit(eUnit.Feet, false);
            this.MinGroundGap.SetValue(10);
            this.Properties.Add(this.MinGroundGap);

            // Subscribing only after all defaults are set means the SetValue calls above do not
            // reach the handlers and raise PropertyChanged during construction.
            this.Properties.ValueChanged += Properties_ValueChanged;
            this.Grinder.PropertyChanged += Grinder_PropertyChanged;
        }

        /// <summary>
        /// aiID is the eProperty ID of the changed property. TotalGrindingLength is skipped because
        /// UpdateTotalGround recomputes it, so a recalculation alone raises no notification. The
        /// empty name tells listeners that all properties may have changed.
        /// </summary>
        private void Properties_ValueChanged(int aiID)
        {
            if (aiID == eProperty.TotalGrindingLength)
                return;

            this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(string.Empty));
        }

        private void Grinder_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(string.Empty));
        }

        /// <summary>
        /// Chains to the default constructor so every property and subscription exists before the
        /// GUID key is overwritten with asKey.
        /// </summary>
        public GrindingStrategy(string asKey) : this()
        {
            this.Key = asKey;
        }

        /// <summary>
        /// A null node leaves the strategy unchanged.
        /// </summary>
        public void Read(XmlNode aoStrategyNode)
        {
            if (aoStrategyNode == null)
                return;

            // An empty Key attribute keeps the current key. Templates written with an empty key
            // therefore keep the GUID made at construction when they are loaded.
            if (!string.IsNullOrEmpty(aoStrategyNode.SelectSingleNode("@Key").InnerText))
            {
                Key = aoStrategyNode.SelectSingleNode("@Key").InnerText;
            }

            XMLReader.LoadData(this.Properties, aoStrategyNode);

            // The Grinder element is optional; without it the grinder keeps its current settings.
            var grinderNode = aoStrategyNode.CreateNavigator().SelectSingleNode("Grinder");
            if (grinderNode != null)
                this.Grinder.Read(grinderNode);

            // Locations are appended without clearing the collection first, so reading into a
            // strategy that already has locations adds to them.
            foreach (XmlNode grindingLocationNode in aoStrategyNode.SelectNodes("GrindingLocations/GrindingLocation"))
            {
                var grindingLocation = new GrindingLocation();
                grindingLocation.Read(grindingLocationNode);
                this.GrindingLocations.Add(grindingLocation);
            }
        }

        /// <summary>
        /// The caller must have the strategy element open. The Key attribute is written first
        /// because XmlWriter accepts attributes only before child content. Templates get an empty
        /// key and no GrindingLocations element.
        /// </summary>
        public void Write(XmlWriter writer, bool asTemplate)
        {
            if (asTemplate)
                writer.WriteAttributeString("Key", "");
            else
                writer.WriteAttributeString("Key", this.Key);

            XMLWriter.Write(this.Properties, writer);

            writer.WriteStartElement("Grinder");
            this.Grinder.WriteXml(writer);
            writer.WriteEndElement();

            if (!asTemplate)
            {
                writer.WriteStartElement("GrindingLocations");
                this.GrindingLocations.Write(writer);
                writer.WriteEndElement();
            }
        }

        public void CopyTo(GrindingStrategy target, bool useTargetUnits)
        {
            // Turns off the target collection's events while many values change; they are turned
            // back on at the end.
            target.Properties.AllowEvents = false;
            // With useTargetUnits, the target keeps its own units and each value is passed with
            // the source's unit ID. Otherwise the target first takes the source's units and then
            // the value. Name, Comments, OriginalKey and Key are not copied in either case.
            if (useTargetUnits)
            {
                target.MaxGrindingDepth.SetValue(this.MaxGrindingDepth.GetValue(), this.MaxGrindingDepth.Unit.ID);
                target.TotalGrindingLength.SetValue(this.TotalGrindingLength.GetValue(), this.TotalGrindingLength.Unit.ID);
                target.MinGroundLength.SetValue(this.MinGroundLength.GetValue(), this.MinGroundLength.Unit.ID);
                target.MinGroundGap.SetValue(this.MinGroundGap.GetValue(), this.MinGroundGap.Unit.ID);
            }
            else
            {
                target.MaxGrindingDepth.SetUnit(this.MaxGrindingDepth.Unit.ID, false);
                target.MaxGrindingDepth.SetValue(this.MaxGrindingDepth.GetValue());

                target.TotalGrindingLength.SetUnit(this.TotalGrindingLength.Unit.ID, false);
                target.TotalGrindingLength.SetValue(this.TotalGrindingLength.GetValue());

                target.MinGroundLength.SetUnit(this.MinGroundLength.Unit.ID, false);
                target.MinGroundLength.SetValue(this.MinGroundLength.GetValue(), this.MinGroundLength.Unit.ID);

                target.MinGroundGap.SetUnit(this.MinGroundGap.Unit.ID, false);
                target.MinGroundGap.SetValue(this.MinGroundGap.GetValue(), this.MinGroundGap.Unit.ID);
            }
            
            target.FileKey.SetValue(this.FileKey.GetValue());
            target.AvoidDeepGrinding.SetValue(this.AvoidDeepGrinding.GetValue());
            target.UseMinGroundGap.SetValue(this.UseMinGroundGap.GetValue());
            target.UseMinGroundLength.SetValue(this.UseMinGroundLength.GetValue());

            // Clearing first makes the target's locations a replacement copy rather than a merge.
            target.GrindingLocations.Clear();
            this.GrindingLocations.CopyTo(target.GrindingLocations);

            this.Grinder.CopyTo(target.Grinder, true);

            target.Properties.AllowEvents = true;
        }

        /// <summary>
        /// Sums Distance[StopIndex] minus Distance[StartIndex] over the enabled locations only, and
        /// stores the total in the file's distance unit. For example, enabled spans at distances
        /// 100 to 150 and 300 to 320 give 70, and an empty or fully disabled list gives 0.
        /// </summary>
        public void UpdateTotalGround(DataFile aoFile)
        {
            double totalLength = 0;
            foreach (var loc in this.GrindingLocations)
            {
                if (loc.Enabled.GetValue())
                {
                    totalLength += (aoFile.Distance.GetValue(loc.StopIndex.GetValue())) - (aoFile.Distance.GetValue(loc.StartIndex.GetValue()));
                }
            }
            this.TotalGrindingLength.SetValue((float)totalLength, aoFile.Distance.Unit.ID);
        }

        /// <summary>
        /// Metric uses millimetres for depth and metres for lengths; imperial uses inches and feet
        /// and resets depth to two decimals. The grinder and every location are then switched to
        /// the same system.
        /// </summary>
        public void SetUnits(UnitInformation aoUnits)
        {
            if (aoUnits.UsingMetric)
            {
                this.MaxGrindingDepth.SetUnit(eUnit.Millimeters, true);
                this.MinGroundLength.SetUnit(eUnit.Meters, true);
                this.MinGroundGap.SetUnit(eUnit.Meters, true);
                this.TotalGrindingLength.SetUnit(eUnit.Meters, true);
            }
            else
            {
                this.MaxGrindingDepth.SetUnit(eUnit.Inches, true);
                this.MaxGrindingDepth.DisplayFormat.NumberDecimalDigits = 2;
                this.MinGroundLength.SetUnit(eUnit.Feet, true);
                this.MinGroundGap.SetUnit(eUnit.Feet, true);
                this.TotalGrindingLength.SetUnit(eUnit.Feet, true);
            }

            this.Grinder.SetUnitSystem(aoUnits.UsingMetric);
            foreach (var gLoc in this.GrindingLocations)
            {
                gLoc.SetUnits(aoUnits);
            }
        }

        /// <summary>
        /// IDs given to each property's constructor and reported back through ValueChanged;
        /// Properties_ValueChanged compares against them, so each must stay distinct.
        /// </summary>
        private static class eProperty
        {
            public const int Name = 1;
            public const int Comments = 2;
            public const int FileKey = 4;
            public const int TotalGrindingLength = 5;
            public const int OriginalKey = 6;
            public const int MaxGrindingDepth = 7;
            public const int AvoidDeepGrinding = 8;
            public const int UseMinGroundLength = 9;
            public const int MinGroundLength = 10;
            public const int UseMinGroundGap = 11;
            public const int MinGroundGap = 12;
        }
    }
}

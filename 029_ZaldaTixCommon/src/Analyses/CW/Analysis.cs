/*
 * Holds the settings of the CurlAndWarp analysis type (the Pcc values, k-value, joint window and a
 * joint flag) with their defaults and units, and a list of per-profile results. The settings are
 * read and written as Property XML elements keyed by ID. Any change that could make the results
 * stale goes through ClearAnalysis, which empties ProfileResults and raises StateChanged. Such
 * changes are an edited setting, a change to the selected profiles, or a change, removal or
 * retyping of a file or section those profiles use. Validate checks that profiles are selected and
 * that each has both left and right channels.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.Linq;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using LORDATIX.Properties;
using LORDATIX.Profiles;
using LORDATIX.Collections;
using LORDATIX.Units;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.CW
{
    public class Analysis : IAnalysis
    {
        /// <summary>
        /// Raised by ClearAnalysis after results are emptied, with empty event data, so listeners
        /// know ProfileResults is stale.
        /// </summary>
        public event EventHandler StateChanged;

        public override TGString TemplateKey { get; }
        public override string Filename { get; }
        public TGSingle PccThickness { get; }
        public TGSingle PccModulus { get; }
        public TGSingle PccPoissonsRatio { get; }
        public TGSingle JointWindow { get; }
        public TGSingle KValue { get; }
        public TGBoolean IncludeJointsInLeaveOuts { get; }
        /// <summary>
        /// Emptied by ClearAnalysis whenever an input changes; SetUnitSystem updates the units of
        /// each entry's PseudoGradient.
        /// </summary>
        public Collection<ProfileResult> ProfileResults { get; }
        /// <summary>
        /// Drops every selection from the removed file before clearing, so no selection points at a
        /// missing file; removing an unrelated file keeps the results.
        /// </summary>
        private void Files_FileRemoved(string asFileKey, string asName)
        {
            if(SelectedProfiles.ContainsFile(asFileKey))
            {
                SelectedProfiles.RemoveByFile(asFileKey);
                ClearAnalysis();
            }
        }

        /// <summary>
        /// A data change anywhere in a selected file makes results stale, whichever section
        /// changed.
        /// </summary>
        private void Files_FileDataChanged(string asFileKey)
        {
            if(SelectedProfiles.ContainsFile(asFileKey))
            {
                ClearAnalysis();
            }
        }

        /// <summary>
        /// Unlike the file-level handlers, this clears only when some selection names both this
        /// file and this section; a change to another section of a selected file keeps the results.
        /// </summary>
        private void Files_SectionDataChanged(string asFileKey, string asSectionKey)
        {
            if(SelectedProfiles.Any(item => item.FileKey.GetValue() == asFileKey && item.SectionKey.GetValue() == asSectionKey))
            {
                ClearAnalysis();
            }
        }

        /// <summary>
        /// A retyped section clears results if its file is used by any selection, even when a
        /// different section of that file is selected.
        /// </summary>
        private void Files_SectionTypeChanged(string asFileKey, string asSectionKey)
        {
            if(SelectedProfiles.ContainsFile(asFileKey))
            {
                ClearAnalysis();
            }
        }

        /// <summary>
        /// Selections on the removed section are moved to the file's total section rather than
        /// dropped, and results are cleared once after the loop, only if at least one selection
        /// changed.
        /// </summary>
        private void Files_SectionRemoved(string asFileKey, string asSectionKey, eSectionType aiType)
        {
            bool lbCleared = false;
            foreach(SelectedProfile loItem in SelectedProfiles)
            {
                if(loItem.FileKey.GetValue() == asFileKey && loItem.SectionKey.GetValue() == asSectionKey)
                {
                    // The file must still be in Files under this key, since the indexer is used
                    // without a check.
                    loItem.SectionKey.SetValue(Files[loItem.FileKey.GetValue()].Sections.TotalSectionKey);
                    lbCleared = true;
                }
            }
            if(lbCleared)
            {
                ClearAnalysis();
            }
        }

        private void SelectedProfiles_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            ClearAnalysis();
        }

        /// <summary>
        /// Sets customary-unit defaults (thickness 8 in, modulus 5000 ksi, ratio 0.17, k-value 300
        /// psi per inch, joint window 3 in, joints excluded) before any handler is attached.
        /// </summary>
        public Analysis(UnitInformation unitInfo, DataFileCollection files) : base(unitInfo, files)
        {
            Filename = "AnalysisCW.xml";
            AnalysisType.SetValue(eAnalysisType.CurlAndWarp);
            PccThickness = new TGSingle(1, "PccThickness");
            PccThickness.SetUnit(eUnit.Inches, false);
            PccThickness.SetValue(8f);
            PccModulus = new TGSingle(2, "PccModulus");
            PccModulus.SetUnit(eUnit.KSI, false);
            PccModulus.SetValue(5000f);
            PccPoissonsRatio = new TGSingle(3, "PccPoissonsRatio");
            PccPoissonsRatio.SetValue(0.17f);
            KValue = new TGSingle(4, "KValue");
            KValue.SetUnit(eUnit.SpcWtPsiPerInch, false);
            KValue.SetValue(300f);
            JointWindow = new TGSingle(6, "JointWindow");
            JointWindow.SetUnit(eUnit.Inches, false);
            JointWindow.SetValue(3f);
            IncludeJointsInLeaveOuts = new TGBoolean(7, "IncludeJointsInLeaveOuts");
            IncludeJointsInLeaveOuts.SetValue(false);

            TemplateKey = new TGString(8, "TemplateKey");
            TemplateKey.SetValue("9961F4CF-4F5E-494A-AA02-1FA350F36D66");
            Properties.Add(TemplateKey);
            ProfileResults = new Collection<ProfileResult>();
            if(Files != null)
            {
                files.FileDataChanged += new DataFileCollection.FileDataChangedEventHandler(Files_FileDataChanged);
                files.FileRemoved += new DataFileCollection.FileRemovedEventHandler(Files_FileRemoved);
                files.SectionDataChanged += new DataFileCollection.SectionDataChangedEventHandler(Files_SectionDataChanged);
                files.SectionTypeChanged += new DataFileCollection.SectionTypeChangedEventHandler(Files_SectionTypeChanged);
                files.SectionRemoved += new DataFileCollection.SectionRemovedEventHandler(Files_SectionRemoved);
            }
            // Handlers are attached only after every property and ProfileResults exist, so a
            // ClearAnalysis they trigger has a collection to clear.
            SelectedProfiles.CollectionChanged += SelectedProfiles_CollectionChanged;
            PccThickness.ValueChanged += Property_ValueChanged;
            PccPoissonsRatio.ValueChanged += Property_ValueChanged;
            PccModulus.ValueChanged += Property_ValueChanged;
            KValue.ValueChanged += Property_ValueChanged;
            JointWindow.ValueChanged += Property_ValueChanged;
            IncludeJointsInLeaveOuts.ValueChanged += Property_ValueChanged;
            // Runs once so ValidationMessages describe the starting selection.
            Validate();
        }

        /// <summary>
        /// The changed property's ID is ignored; every watched setting invalidates results the same
        /// way.
        /// </summary>
        private void Property_ValueChanged(int aiID)
        {
            ClearAnalysis();
        }

        /// <summary>
        /// Returns a freshly built default template from CreateTemplateXml, not the current
        /// property values.
        /// </summary>
        public override XmlDocument GetXmlDocument()
        {
            return CreateTemplateXml();
        }

        /// <summary>
        /// Settings are read first, then selections are matched against a read-only view of the
        /// files loaded at that moment.
        /// </summary>
        public override void LoadFromFile(XmlNode aoNode)
        {
            ReadProperties(aoNode);
            this.SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary());
        }

        public override bool LoadFromPV2(XmlNode aoNode)
        {
            //No previous content: Return true.
            return true;
        }

        /// <summary>
        /// A null template leaves all values as they are; otherwise the template's values are read
        /// and SetUnitSystem then applies aoUnitInfo to them.
        /// </summary>
        public override void LoadFromTemplate(AnalysisTemplate aTemplate, UnitInformation aoUnitInfo) //override to load defaults
        {
            if(aTemplate == null)
            {
                return;
            }
            ReadProperties(aTemplate.AnalysisNode);
            SetUnitSystem(aoUnitInfo);
        }

        /// <summary>
        /// Writes the seven settings as children of aoNode; selections are added only when not
        /// saving as a template, so a template carries settings but no data selection.
        /// </summary>
        public override void Save(XmlNode aoNode, bool abAsTemplate)
        {
            // The writer is disposed before SelectedProfiles.Save touches aoNode, so its output is
            // committed into the node first.
            using(XmlWriter writer = aoNode.CreateNavigator().AppendChild())
            {
                XMLWriter.Write(PccModulus, writer);
                XMLWriter.Write(PccPoissonsRatio, writer);
                XMLWriter.Write(PccThickness, writer);
                XMLWriter.Write(JointWindow, writer);
                XMLWriter.Write(KValue, writer);
                XMLWriter.Write(IncludeJointsInLeaveOuts, writer);
                XMLWriter.Write(TemplateKey, writer);
            }
            if(abAsTemplate == false)
            {
                SelectedProfiles.Save(aoNode);
            }
        }

        /// <summary>
        /// Clears old messages, then fails with the select-file message on an empty selection, or
        /// with one left/right message at the first selection whose file lacks either channel; true
        /// only when every selection has both.
        /// </summary>
        public override bool Validate()
        {
            ValidationMessages.Clear();
            bool lbResult;
            if(SelectedProfiles.Count == 0) //make sure some data has been selected
            {
                lbResult = false;
                AddValidationMessage(Strings.ValidationSelectFile);
            }
            else
            {
                lbResult = true;
            }

            if(lbResult)
            {
                //Make sure that there is a left and right profile for all the selected profiles
                foreach(SelectedProfile loProfile in SelectedProfiles)
                {
                    ExpandedSelection loExpanded = loProfile.Expand(FilesReadOnly);
                    lbResult = loExpanded.File.Profiles.Contains(eChannelType.Left) && loExpanded.File.Profiles.Contains(eChannelType.Right);
                    if(lbResult == false)
                    {
                        AddValidationMessage(Strings.ValidationLeftRight);
                        break;
                    }
                }
            }

            return lbResult;
        }

        private void ClearAnalysis()
        {
            ProfileResults.Clear();
            StateChanged?.Invoke(this, EventArgs.Empty);
        }

        private void ReadProperties(XmlNode propertiesNode)
        {
            XPathNavigator loNav = propertiesNode.CreateNavigator();
            XPathNavigator loValue = loNav.SelectSingleNode($"Property[@ID={PccModulus.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(PccModulus, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={PccPoissonsRatio.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(PccPoissonsRatio, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={PccThickness.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(PccThickness, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={JointWindow.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(JointWindow, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={KValue.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(KValue, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={IncludeJointsInLeaveOuts.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(IncludeJointsInLeaveOuts, loValue);
            }
            loValue = loNav.SelectSingleNode($"Property[@ID={TemplateKey.ID}]");
            if(loValue != null)
            {
                XMLReader.LoadData(TemplateKey, loValue);
            }
        }

        /// <summary>
        /// Builds the default template: an AnalysisTemplate root (Version 2) with six header
        /// Property elements (key, analysis type, original and default flags, name, comments) and
        /// an AnalysisProperties element (Version 1) holding an empty SelectedProfiles.
        /// </summary>
        public static XmlDocument CreateTemplateXml()
        {
            XmlDocument loDoc = new XmlDocument();
            using(XmlWriter writer = loDoc.CreateNavigator().AppendChild())
            {
                writer.WriteStartDocument();
                writer.WriteStartElement("AnalysisTemplate");
                writer.WriteAttributeString("Version", "2");

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "1");
                writer.WriteAttributeString("Name", "Key");
                writer.WriteAttributeString("DataType", "9");
                // Same literal as the constructor's TemplateKey default.
                writer.WriteElementString("Value", "9961F4CF-4F5E-494A-AA02-1FA350F36D66");
                writer.WriteEndElement();

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "2");
                writer.WriteAttributeString("Name", "AnalysisType");
                writer.WriteAttributeString("DataType", "15");
                writer.WriteElementString("Value", "18");
                writer.WriteEndElement();

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "3");
                writer.WriteAttributeString("Name", "IsOriginal");
                writer.WriteAttributeString("DataType", "13");
                writer.WriteElementString("Value", "true");
                writer.WriteEndElement();

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "4");
                writer.WriteAttributeString("Name", "IsDefault");
                writer.WriteAttributeString("DataType", "13");
                writer.WriteElementString("Value", "true");
                writer.WriteEndElement();

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "5");
                writer.WriteAttributeString("Name", "Name");
                writer.WriteAttributeString("DataType", "9");
                writer.WriteElementString("Value", "Original");
                writer.WriteEndElement();

                writer.WriteStartElement("Property");
                writer.WriteAttributeString("ID", "6");
                writer.WriteAttributeString("Name", "Comments");
                writer.WriteAttributeString("DataType", "9");
                writer.WriteElementString("Value", "Original defaults.");
                writer.WriteEndElement();

                // SelectedProfiles is written empty, matching how Save omits selections for a
                // template.
                writer.WriteStartElement("AnalysisProperties");
                writer.WriteAttributeString("Version", "1");
                writer.WriteElementString("SelectedProfiles", "");
                writer.WriteEndElement();

                writer.WriteEndElement();
                writer.WriteEndDocument();
            }
            return loDoc;
        }

        /// <summary>
        /// Switches the four dimensioned settings between metric (meters, MPa, kPa per meter) and
        /// customary units (inches, ksi, psi per inch); Poisson's ratio and the joint flag have no
        /// unit and are left alone.
        /// </summary>
        public override void SetUnitSystem(UnitInformation aoUnitInfo)
        {
            base.SetUnitSystem(aoUnitInfo);
            if(aoUnitInfo.UsingMetric)
            {
                JointWindow.SetUnit(eUnit.Meters, true);
                KValue.SetUnit(eUnit.SpcWtKPaPerMeter, true);
                PccModulus.SetUnit(eUnit.MegaPa, true);
                PccThickness.SetUnit(eUnit.Meters, true);
            }
            else
            {
                JointWindow.SetUnit(eUnit.Inches, true);
                KValue.SetUnit(eUnit.SpcWtPsiPerInch, true);
                PccModulus.SetUnit(eUnit.KSI, true);
                PccThickness.SetUnit(eUnit.Inches, true);
            }

            // Stored results follow the same unit system as the settings.
            foreach(ProfileResult item in ProfileResults)
            {
                item.PseudoGradient.SetUnits(aoUnitInfo);
            }
        }
    }
}

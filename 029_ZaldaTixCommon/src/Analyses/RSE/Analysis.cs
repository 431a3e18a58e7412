using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Xml;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using ZaldaTix.Languages;
using LORDATIX.Units;
using System.IO;

namespace ZaldaTix.Common.Analyses.RSE
{
    public class Analysis : IAnalysis
    {
        public const string XmlFilename = "AnalysisRSE.xml";

        private enum PropertyId
        {
            TemplateKey = 1,
            StraightedgeLength,
            DeviationThreshold,
            SelectedResultsKey,
        }

        public event EventHandler StateChanged;

        public override string Filename => XmlFilename;

        public override TGString TemplateKey { get; }

        public TGSingle StraightedgeLength { get; }

        public TGSingle DeviationThreshold { get; }

        public TGString SelectedResultsKey { get; }

        public Dictionary<string, Result> Results { get; }

        public bool Analyzed { get; set; }

        /// <summary>
        /// The ID arrives as an int from the property collection and is cast to PropertyId; IDs
        /// that are not listed fall through the switch without effect.
        /// </summary>
        private void Properties_ValueChanged(int aiID)
        {
            PropertyId lProperty = (PropertyId)aiID;

            // Clear the Results and template when any analysis-relevant settings 
            // are changed.
            switch (lProperty)
            {
                // Changing the length or the threshold makes any existing results out of date, and
                // it also breaks the link to the template the settings came from.
                case PropertyId.StraightedgeLength:
                case PropertyId.DeviationThreshold:
                    ClearResults();
                    ClearTemplate();
                    break;

                default:
                    break;
            }
        }

        private void Files_FileRemoved(string asFileKey, string asName)
        {
            // Results are cleared only when the removed file held one of this analysis's
            // selections.
            if (SelectedProfiles.ContainsFile(asFileKey))
            {
                SelectedProfiles.RemoveByFile(asFileKey);
                ClearResults();
            }
        }

        private void Files_FileDataChanged(string asFileKey)
        {
            // Remove analysis results if a selected file has changed
            if (SelectedProfiles.ContainsFile(asFileKey))
            {
                ClearResults();
            }
        }

        private void Files_SectionDataChanged(string asFileKey, string asSectionKey)
        {
            // Remove analysis results if a selected section has changed
            if (SelectedProfiles.Any(item => (item.FileKey.GetValue() == asFileKey) && (item.SectionKey.GetValue() == asSectionKey)))
            {
                ClearResults();
            }
        }

        /// <summary>
        /// The selection is kept but moved back to the file's total section, so results are cleared
        /// instead of the profile being dropped.
        /// </summary>
        private void Files_SectionRemoved(string asFileKey, string asSectionKey, eSectionType aiType)
        {
            bool lbSectionRemoveLeadToClearResults = false;

            foreach (var s in SelectedProfiles)
            {
                if ((s.FileKey.GetValue() == asFileKey) && (s.SectionKey.GetValue() == asSectionKey))
                {
                    lbSectionRemoveLeadToClearResults = true;

                    // fall back to total section
                    s.SectionKey.SetValue(Files[s.FileKey.GetValue()].Sections.TotalSectionKey);
                }
            }

            if (lbSectionRemoveLeadToClearResults)
            {
                ClearResults();
            }
        }

        public Analysis(bool abUsingMetric, DataFileCollection aoFiles)
            : base(abUsingMetric, aoFiles)
        {
            // Set up the type of analysis
            AnalysisType.SetValue(eAnalysisType.RollingStraightedge);

            // Set up the template key used to identify this type of analysis in the
            // templates list.
            TemplateKey = new TGString(
                ((int)PropertyId.TemplateKey),  // ID used to write the key in the template xml
                nameof(TemplateKey));   // name of the property to store the key
            Properties.Add(TemplateKey);

            // Set up the length of the straightedge
            StraightedgeLength = new TGSingle(
                ((int)PropertyId.StraightedgeLength),    // ID to write length in the template xml
                nameof(StraightedgeLength));    // locate of the property to store the length
            StraightedgeLength.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            // The default is 10 feet, because feet is the base unit given to InitializeUnits on
            // the line above.
            StraightedgeLength.SetValue(10.0f); // set a arbitrary default value
            Properties.Add(StraightedgeLength);

            // Set up the deviation threshold
            DeviationThreshold = new TGSingle(
                ((int)PropertyId.DeviationThreshold),    // ID to write length in the template xml
                nameof(DeviationThreshold));    // locate of the property to store the length
            DeviationThreshold.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Millimeters);
            // The default is 0.1 inch, in the base unit of inches.
            DeviationThreshold.SetValue(0.1f);  // set a default intuitive value
            DeviationThreshold.NumberDecimalDigits = 3; // for inch and millimeter default 2 digits are not enough to display everything
            Properties.Add(DeviationThreshold);

            // Set up the key for the graph and result to display
            SelectedResultsKey = new TGString(
                ((int)PropertyId.SelectedResultsKey),
                nameof(SelectedResultsKey));
            Properties.Add(SelectedResultsKey);

            // Initialize the (empty) results
            Results = new Dictionary<string, Result>();

            // Register for DataFiles Events
            if (aoFiles != null)
            {
                aoFiles.FileRemoved += Files_FileRemoved;
                aoFiles.FileDataChanged += Files_FileDataChanged;
                aoFiles.SectionDataChanged += Files_SectionDataChanged;
                aoFiles.SectionRemoved += Files_SectionRemoved;
            }

            // This handler is hooked up only after all defaults are set, so setting them does not
            // clear results or the template.
            Properties.ValueChanged += Properties_ValueChanged;
        }

        public override XmlDocument GetXmlDocument()
        {
            return CreateTemplateXml();
        }

        public void AddSelection(string asFileKey, string asProfileKey)
        {
            // A new selection always starts on the file's default section.
            var defKey = Files[asFileKey].DefaultSectionKey.GetValue();

            SelectedProfile sp = SelectedProfiles.Add(asFileKey, asProfileKey, defKey);
            ApplyFilterTemplate(sp);
        }

        public void AddSelection(eChannelType aiProfileLocation, IEnumerable<DataFile> aoFiles)
        {
            int liLocation = (int)aiProfileLocation;

            foreach (DataFile f in aoFiles)
            {
                foreach (Profile p in f.Profiles)
                {
                    // Profile types are compared as ints, using the numeric value of the channel
                    // type.
                    if (p.Type.GetValue() == liLocation)
                    {
                        AddSelection(f.Key.GetValue(), p.Key);
                    }
                }
            }
        }

        public void AddSelectionAll(IEnumerable<DataFile> aoFiles)
        {
            foreach (DataFile f in aoFiles)
            {
                foreach (Profile p in f.Profiles)
                {
                    AddSelection(f.Key.GetValue(), p.Key);
                }
            }
        }

        public void ClearResults()
        {
            Analyzed = false;

            StateChanged?.Invoke(this, EventArgs.Empty);
            OnChanged();
        }

        /// <summary>
        /// Create XML Template for analysis
        /// </summary>
        /// <returns>XML Template for analysis</returns>
        public static XmlDocument CreateTemplateXml()
        {
            // The resource name has to match the namespace plus the file name of the embedded XML;
            // if it doesn't, the stream is null and loading fails.
            Assembly lAssembly = typeof(Analysis).Assembly;
            var xmlDoc = new XmlDocument();
            using (Stream xmlStream = lAssembly.GetManifestResourceStream("ZaldaTix.Common.Analyses.RSE.AnalysisRSE.xml"))
            {
                using (var reader = XmlReader.Create(xmlStream, new XmlReaderSettings()))
                {
                    xmlDoc.Load(reader);
                }
            }

            return xmlDoc;
        }

        public override void LoadFromFile(XmlNode aoNode)
        {
            // Load the data for the Properties object
            LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode);

            // Read the selections
            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary());
        }

        public override bool LoadFromPV2(XmlNode aoNode)
        {
            // If the import was successful try to import nodes that may be unique to
            // this analysis type
            Properties.AllowEvents = false;

            // Straightedge length              
            Zaldatix2Helpers.ImportProperty(aoNode, 1, StraightedgeLength);

            // Events come back on with no try/finally, so an exception during the import leaves
            // them turned off.
            Properties.AllowEvents = true;
            return true;
        }

        public override void LoadFromTemplate(AnalysisTemplate aTemplate, UnitInformation aoUnitInfo)
        {
            if (aTemplate == null)
            {
                return;
            }

            // The template may contain values for the following properties.
            LORDATIX.Properties.XMLReader.LoadData(Properties, aTemplate.AnalysisNode);

            // Store the template's wavelength filter
            FilterTemplate.Read(aTemplate.FilterInputs);

            // Apply wavelength filter to each selected profile
            foreach (SelectedProfile sp in SelectedProfiles)
            {
                ApplyFilterTemplate(sp);
            }

            // Start fresh on results (though they should already be cleared)
            ClearResults();

            SetUnitSystem(aoUnitInfo);
        }

        public override void Save(XmlNode aoNode, bool abAsTemplate)
        {
            // Save our properties
            LORDATIX.Properties.XMLWriter.Write(Properties, aoNode);

            // Save the wavelength filter used as a template
            FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"));

            // Save the selections only if the analysis is being saved.
            if (!abAsTemplate)
            {
                SelectedProfiles.Save(aoNode);
            }
        }

        public override void SetUnitSystem(UnitInformation aoUnitInfo)
        {
            base.SetUnitSystem(aoUnitInfo);

            foreach (Result r in Results.Values)
            {
                r.SetUnitSystem(aoUnitInfo.UsingMetric);
            }
        }

        public override bool Validate()
        {
            bool lbResult = false;

            ValidationMessages.Clear();

            // Validate that there is something selected
            if (SelectedProfiles.Count == 0)
            {
                AddValidationMessage(Strings.ValidationSelectProfile);
            }
            else
            {
                lbResult = true;
            }

            // Validate that we have only one selection per file
            if (lbResult)
            {
                foreach (var lFileKey in SelectedProfiles.FileKeys)
                {
                    // Every selection from one file has to use the same section, so the number of
                    // distinct section keys for each file must be exactly one.
                    lbResult =
                        SelectedProfiles
                        .Where(item => item.FileKey.GetValue() == lFileKey)
                        .Select(item => item.SectionKey.GetValue())
                        .Distinct().Count() == 1;

                    if (!lbResult)
                    {
                        AddValidationMessage(Strings.ValidationFileSameSection);
                        break;
                    }
                }
            }

            // Validate Wavelength Filter inputs (if used)
            if (lbResult)
            {
                lbResult = ValidateSelectionsFilters();
            }

            if (lbResult)
            {
                // Check if the length of every section is longer than the straight edge length
                float lfSELen = this.StraightedgeLength.GetValue(eUnit.Meters);
                foreach(var sp in SelectedProfiles)
                {
                    var s = sp.Expand(this.Files.AsReadOnlyDictionary());
                    // The section length is the sample count times the interval, for example (999
                    // - 0 + 1) × 0.25 m = 250 m.
                    float lfSecLen = (s.Section.StopIndex - s.Section.StartIndex + 1) * s.File.SampleInterval.GetValue(eUnit.Meters);
                    // A straightedge that is as long as the section or longer cannot roll along
                    // it, so equal lengths also fail validation.
                    if (lfSELen >= lfSecLen)
                    {
                        // found section that is too short, fail
                        lbResult = false;
                        AddValidationMessage(Strings.RSEValidationBaselength);
                        break;
                    }
                }

            }

            return lbResult;
        }
    }
}

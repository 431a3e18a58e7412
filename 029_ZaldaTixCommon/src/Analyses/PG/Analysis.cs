/*
 * Holds the settings, profile selections and cached results of a profilograph analysis, and keeps
 * those results from going stale. The constructor registers every setting with the shared
 * Properties collection under a fixed numeric ID, then subscribes to property and data-file
 * events. Any change to an input setting, or to a file or section that a selection uses, goes
 * through ClearResults, which empties Results and raises StateChanged. Settings are loaded from a
 * saved file, a template or the older PV2 layout, and saved back through the same Properties
 * collection. Validate checks selections, sections, filters and segment length, and records a
 * message for each failure it finds.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Languages;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.PG
{
    public sealed class Analysis : IAnalysis
    {
        /// <summary>
        /// Raised by ClearResults after all result state has been reset, just before OnChanged is
        /// called.
        /// </summary>
        public event EventHandler StateChanged;

        public override string Filename => XmlFilename;

        /// <summary>
        /// Name of the XML resource read by CreateTemplateXml; Filename returns the same value.
        /// </summary>
        public const string XmlFilename = "AnalysisPG.xml";

        #region Properties

        public override TGString TemplateKey { get; }

        public TGSingle BlankingBand { get; private set; }

        public TGSingle MinScallopWidth { get; private set; }

        public TGSingle MinScallopHeight { get; private set; }

        public TGSingle ScallopRoundingIncrement { get; private set; }

        public TGBoolean UseRoundedPI { get; private set; }

        public TGInt32 WheelCount { get; private set; }

        public TGSingleArray WheelOffsets { get; private set; }

        public ScallopViewType ScallopsView { get; private set; }

        #endregion

        #region AnalyzeProperties

        public TGSingle SegmentLength { get; private set; }

        public ViewType SelectedView { get; private set; }

        public TGString ScallopsSelectionKey { get; private set; }

        public Dictionary<string, Result> Results { get; private set; }

        /// <summary>
        /// Reset to null by ClearResults along with the other result state.
        /// </summary>
        public ReadOnlyCollection<int> CroppedSegmentIndexes { get; set; }

        /// <summary>
        /// Set to false by ClearResults; only code in this assembly can set it.
        /// </summary>
        public bool Analyzed
        {
            get;
            internal set;
        }

        /// <summary>
        /// Numeric IDs under which each setting is registered. The change handlers cast incoming
        /// IDs to this enum, and saved XML refers to properties by number, so existing values must
        /// not change. No member has ID 10, which is why SelectedView is given 11 explicitly; the
        /// last two follow as 12 and 13.
        /// </summary>
        private enum PropertyId
        {
            TemplateKey = 1,
            BlankingBand,
            MinScallopWidth,
            MinScallopHeight,
            ScallopRoundingIncrement,
            UseRoundedPI,
            WheelCount,
            WheelOffsets,
            SegmentLength,
            SelectedView = 11,
            ScallopsSelectionKey,
            ScallopsView
        }

        #endregion

        /// <summary>
        /// Six default offsets. LoadFromPV2 derives WheelCount as twice the offset count, and 6 × 2
        /// gives the default WheelCount of 12.
        /// </summary>
        private static readonly float[] DefaultWheelOffsets = new[] { 8.75f, 11.25f, 13.75f, 16.25f, 11.25f, 13.75f };

        #region Constructors

        /// <summary>
        /// Creates every setting with its default value and ID, then subscribes to file and
        /// property events. aoFiles may be null; in that case no file events are hooked, and
        /// selections are not cleared when files change.
        /// </summary>
        public Analysis(bool abUsingMetric, DataFileCollection aoFiles)
            : base(abUsingMetric, aoFiles)
        {
            base.AnalysisType.SetValue(eAnalysisType.Profilograph);

            //
            // Input Properties
            //

            TemplateKey = new TGString((int)PropertyId.TemplateKey, nameof(TemplateKey));
            TemplateKey.SetValue("E6089367-F831-4246-BBD2-8B521D7B1C49");
            Properties.Add(TemplateKey);

            BlankingBand = new TGSingle((int)PropertyId.BlankingBand, nameof(BlankingBand));
            BlankingBand.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Millimeters);
            BlankingBand.NumberDecimalDigits = 2;
            BlankingBand.SetValue(0.2f);
            Properties.Add(BlankingBand);

            MinScallopWidth = new TGSingle((int)PropertyId.MinScallopWidth, nameof(MinScallopWidth));
            MinScallopWidth.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            MinScallopWidth.NumberDecimalDigits = 3;
            MinScallopWidth.SetValue(2f);
            Properties.Add(MinScallopWidth);

            MinScallopHeight = new TGSingle((int)PropertyId.MinScallopHeight, nameof(MinScallopHeight));
            MinScallopHeight.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Millimeters);
            MinScallopHeight.NumberDecimalDigits = 3;
            MinScallopHeight.SetValue(0.03f);
            Properties.Add(MinScallopHeight);

            ScallopRoundingIncrement = new TGSingle((int)PropertyId.ScallopRoundingIncrement, nameof(ScallopRoundingIncrement));
            ScallopRoundingIncrement.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Millimeters);
            ScallopRoundingIncrement.NumberDecimalDigits = 2;
            ScallopRoundingIncrement.SetValue(0.05f);
            Properties.Add(ScallopRoundingIncrement);

            UseRoundedPI = new TGBoolean((int)PropertyId.UseRoundedPI, nameof(UseRoundedPI));
            UseRoundedPI.SetValue(true);
            Properties.Add(UseRoundedPI);

            WheelCount = new TGInt32((int)PropertyId.WheelCount, nameof(WheelCount));
            WheelCount.SetValue(12);
            Properties.Add(WheelCount);

            WheelOffsets = new TGSingleArray((int)PropertyId.WheelOffsets, nameof(WheelOffsets));
            WheelOffsets.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            WheelOffsets.SetValues(DefaultWheelOffsets);
            Properties.Add(WheelOffsets);

            //
            // Analyze Properties
            //

            SegmentLength = new TGSingle((int)PropertyId.SegmentLength, "SectionLength");
            SegmentLength.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters);
            SegmentLength.SetValue(528f);
            Properties.Add(SegmentLength);

            SelectedView = new ViewType((int)PropertyId.SelectedView);
            SelectedView.SetValue(ViewType.eViewType.Simulation);
            Properties.Add(SelectedView);

            ScallopsSelectionKey = new TGString((int)PropertyId.ScallopsSelectionKey, nameof(ScallopsSelectionKey));
            // No initial value is set here; ClearResults sets it to an empty string.
            Properties.Add(ScallopsSelectionKey);

            ScallopsView = new ScallopViewType((int)PropertyId.ScallopsView);
            ScallopsView.SetValue(ScallopViewType.eScallopViewType.All);
            Properties.Add(ScallopsView);

            Results = new Dictionary<string, Result>();

            //
            // Events
            //

            // Subscribe to file events
            if (aoFiles != null)
            {
                aoFiles.FileRemoved += Files_FileRemoved;
                aoFiles.FileDataChanged += Files_FileDataChanged;
                aoFiles.SectionDataChanged += Files_SectionDataChanged;
                aoFiles.SectionRemoved += Files_SectionRemoved;
            }

            // Subscribe to properties changed events

            Properties.ValueChanged += Properties_ValueChanged;
            Properties.ArrayValueChanged += Properties_ArrayValueChanged;
        }

        /// <summary>
        /// Drops cached results when an input setting changes. TemplateKey and the view and
        /// scallop-selection settings are left out, so switching views keeps the results. Because
        /// ScallopsSelectionKey is not in the list, the reset of that key inside ClearResults does
        /// not lead back here into a second clear.
        /// </summary>
        private void Properties_ValueChanged(int aiID)
        {
            switch ((PropertyId)aiID)
            {
                case PropertyId.BlankingBand:
                case PropertyId.MinScallopWidth:
                case PropertyId.MinScallopHeight:
                case PropertyId.ScallopRoundingIncrement:
                case PropertyId.UseRoundedPI:
                case PropertyId.WheelCount:
                case PropertyId.SegmentLength:
                    ClearResults();
                    break;
            }
        }

        /// <summary>
        /// A change to any single element of WheelOffsets invalidates the results, whatever its
        /// index.
        /// </summary>
        private void Properties_ArrayValueChanged(int aiID, int aiIndex)
        {
            switch ((PropertyId)aiID)
            {
                case PropertyId.WheelOffsets:
                    ClearResults();
                    break;
            }
        }

        #endregion

        #region Event Handling

        /// <summary>
        /// Removes every selection that refers to the removed file and clears the results. A file
        /// with no selections is ignored.
        /// </summary>
        private void Files_FileRemoved(string asFileKey, string asName)
        {
            if (SelectedProfiles.ContainsFile(asFileKey))
            {
                SelectedProfiles.RemoveByFile(asFileKey);
                ClearResults();
            }
        }

        private void Files_FileDataChanged(string asFileKey)
        {
            if (SelectedProfiles.ContainsFile(asFileKey))
            {
                ClearResults();
            }
        }

        /// <summary>
        /// Results are cleared only when some selection uses this exact pair of file and section.
        /// </summary>
        private void Files_SectionDataChanged(string asFileKey, string asSectionKey)
        {
            if (SelectedProfiles.Any(item => item.FileKey.GetValue() == asFileKey && item.SectionKey.GetValue() == asSectionKey))
            {
                ClearResults();
            }
        }

        /// <summary>
        /// Selections on a removed section are kept but moved to the file's total section. Results
        /// are cleared once, after the loop, however many selections moved.
        /// </summary>
        private void Files_SectionRemoved(string asFileKey, string asSectionKey, eSectionType aiType)
        {
            bool lbClearResults = false;
            foreach (var item in SelectedProfiles)
            {
                if (item.FileKey.GetValue() == asFileKey && item.SectionKey.GetValue() == asSectionKey)
                {
                    item.SectionKey.SetValue(Files[item.FileKey.GetValue()].Sections.TotalSectionKey);
                    lbClearResults = true;
                }
            }

            if (lbClearResults)
            {
                ClearResults();
            }
        }

        #endregion

        #region Save/Load XML

        public override XmlDocument GetXmlDocument()
        {
            return CreateTemplateXml();
        }

        #endregion

        /// <summary>
        /// Returns the existing selection for this file and profile, or adds a new one on the
        /// file's default section. The filter template is applied in both cases, so adding a
        /// selection that already exists applies the template to it again.
        /// </summary>
        public SelectedProfile AddSelection(string asFileKey, string asProfileKey)
        {
            SelectedProfile loSelected;

            if (SelectedProfiles.Contains(asFileKey, asProfileKey))
            {
                loSelected = SelectedProfiles.GetItem(asFileKey, asProfileKey);
            }
            else
            {
                string lsSectionKey = Files[asFileKey].DefaultSectionKey.GetValue();
                loSelected = SelectedProfiles.Add(asFileKey, asProfileKey, lsSectionKey);
            }
            ApplyFilterTemplate(loSelected);

            return loSelected;
        }

        /// <summary>
        /// Adds every profile whose Type value equals the given channel type, compared as an int.
        /// Profiles that are already selected are handled by the single-selection overload.
        /// </summary>
        public void AddSelection(eChannelType aiProfileLocation, IEnumerable<DataFile> aoFiles)
        {
            foreach (DataFile loFile in aoFiles)
            {
                foreach (Profile loProfile in loFile.Profiles)
                {
                    if (loProfile.Type.GetValue() == (int)aiProfileLocation)
                    {
                        AddSelection(loFile.Key.GetValue(), loProfile.Key);
                    }
                }
            }
        }

        /// <summary>
        /// Adds every profile of every given file, whatever its type.
        /// </summary>
        public void AddSelectionAll(IEnumerable<DataFile> aoFiles)
        {
            foreach (DataFile loFile in aoFiles)
            {
                foreach (Profile loProfile in loFile.Profiles)
                {
                    AddSelection(loFile.Key.GetValue(), loProfile.Key);
                }
            }
        }

        /// <summary>
        /// Central invalidation point, used by the property and file handlers and by
        /// LoadFromTemplate. All result state is reset before listeners are notified, so
        /// StateChanged handlers already see an empty Results and Analyzed set to false.
        /// </summary>
        public void ClearResults()
        {
            Analyzed = false;
            Results.Clear();
            ScallopsSelectionKey.SetValue("");
            CroppedSegmentIndexes = null;

            StateChanged?.Invoke(this, EventArgs.Empty);
            OnChanged();
        }

        /// <summary>
        /// Builds a fresh document from the AnalysisPG.xml resource. The Type overload of
        /// GetManifestResourceStream prefixes the name with the namespace of Analysis.
        /// GetXmlDocument returns this same default document.
        /// </summary>
        public static XmlDocument CreateTemplateXml()
        {
            var loAssembly = typeof(Analysis).Assembly;

            XmlDocument loDoc = new();
            using (Stream loXmlStream = loAssembly.GetManifestResourceStream(typeof(Analysis), XmlFilename))
            {
                using (XmlReader loReader = XmlReader.Create(loXmlStream, new XmlReaderSettings()))
                {
                    loDoc.Load(loReader);
                }
            }

            return loDoc;
        }

        /// <summary>
        /// Order matters. UpdateTemplate brings the node to the current version before its property
        /// values are read, and selections are read last, against the files that are currently
        /// loaded.
        /// </summary>
        public override void LoadFromFile(XmlNode aoNode)
        {
            UpdateTemplate(aoNode);
            XMLReader.LoadData(Properties, aoNode);
            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary());
        }

        /// <summary>
        /// Imports settings from the older PV2 layout, whose property IDs differ from PropertyId.
        /// IDs 1 to 4 feed BlankingBand through ScallopRoundingIncrement, 6 holds the wheel
        /// offsets, 7 the segment length and its unit, 10 the scallop view, and 15 the inverse of
        /// UseRoundedPI. Property events are turned off for the import and turned back on before
        /// returning true.
        /// </summary>
        public override bool LoadFromPV2(XmlNode aoNode)
        {
            Properties.AllowEvents = false;
            Zaldatix2Helpers.ImportProperty(aoNode, 1, BlankingBand);
            Zaldatix2Helpers.ImportProperty(aoNode, 2, MinScallopWidth);
            Zaldatix2Helpers.ImportProperty(aoNode, 3, MinScallopHeight);
            Zaldatix2Helpers.ImportProperty(aoNode, 4, ScallopRoundingIncrement);
            Zaldatix2Helpers.ImportProperty(aoNode, 6, WheelOffsets);
            // The wheel count is derived rather than imported: six offsets give 12.
            WheelCount.SetValue(WheelOffsets.Length * 2);
            // The stored flag has the opposite sense, so True in the file sets UseRoundedPI to
            // false. bool.Parse accepts only True or False text, in any case.
            UseRoundedPI.SetValue(!bool.Parse(aoNode.SelectSingleNode("Property[@iID=15]/vValue").InnerText));

            var wheelSpacingXml = aoNode.SelectSingleNode("Property[@iID=7]");
            // Only the first ArrayElement of property 7 is read. It is parsed with the invariant
            // culture, so a decimal point works under any locale. Without that element the default
            // of 528 stays.
            if (wheelSpacingXml.SelectSingleNode("ArrayElement") != null)
            {
                SegmentLength.SetValue(float.Parse(wheelSpacingXml.SelectSingleNode("ArrayElement").InnerText, CultureInfo.InvariantCulture));
            }
            if (SegmentLength.HasUnits)
            {
                // Enum.Parse accepts iUnit as either an enum member name or its number.
                eUnit unit = (eUnit)Enum.Parse(typeof(eUnit), wheelSpacingXml.SelectSingleNode("iUnit").InnerText);
                SegmentLength.SetUnit(unit, false);
            }

            // ScallopsView is imported through its TGInt32 form.
            Zaldatix2Helpers.ImportProperty(aoNode, 10, (TGInt32)ScallopsView);

            Properties.AllowEvents = true;
            return true;
        }

        /// <summary>
        /// A null template leaves everything unchanged. Otherwise the settings and filter inputs
        /// are loaded and the new filter template is applied to every existing selection. Results
        /// are then cleared, because the inputs may have changed, and the unit system is set last.
        /// </summary>
        public override void LoadFromTemplate(AnalysisTemplate aTemplate, UnitInformation aoUnitInfo)
        {
            if (aTemplate == null)
            {
                return;
            }

            // Load Properties
            XMLReader.LoadData(Properties, aTemplate.AnalysisNode);
            FilterTemplate.Read(aTemplate.FilterInputs);
            foreach (var item in SelectedProfiles)
            {
                ApplyFilterTemplate(item);
            }
            ClearResults();

            // Set unit system
            SetUnitSystem(aoUnitInfo);
        }

        /// <summary>
        /// Filter inputs go to the WavelengthFilterInputs child of the parent node, not to aoNode
        /// itself. Selections are written only for a full save, so a template carries settings and
        /// filters but no profile choices.
        /// </summary>
        public override void Save(XmlNode aoNode, bool abAsTemplate)
        {
            XMLWriter.Write(Properties, aoNode);
            FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"));
            if (!abAsTemplate)
            {
                SelectedProfiles.Save(aoNode);
            }
        }

        /// <summary>
        /// The base class applies the unit system to the settings, then each cached result is
        /// switched to match.
        /// </summary>
        public override void SetUnitSystem(UnitInformation aoUnitInfo)
        {
            base.SetUnitSystem(aoUnitInfo);
            foreach (var item in Results.Values)
            {
                item.SetUnitSystem(aoUnitInfo.UsingMetric);
            }
        }

        /// <summary>
        /// Upgrades a saved properties node in place and reports whether it changed. Version 1 gets
        /// both edits and version 2 gets only the ID 10 edit; both end at version 3 and return
        /// true. Version 3, or anything higher, is left untouched and returns false.
        /// </summary>
        public static bool UpdateTemplate(XmlNode aoPropertiesNode)
        {
            bool lbModified = false;

            var liVersion = int.Parse(aoPropertiesNode.SelectSingleNode("@Version").Value, CultureInfo.InvariantCulture);
            if (liVersion > 3)
            {
                return false;
            }

            if (liVersion < 2)
            {
                // This edit does not set lbModified by itself. A node below version 2 is also
                // below 3, so the next block marks it modified and raises its version.
                aoPropertiesNode.SelectSingleNode("Property[@ID=13]/@DataType").InnerText = "1";
            }

            if (liVersion < 3)
            {
                aoPropertiesNode.SelectSingleNode("Property[@ID=10]/@DataType").InnerText = "8";
                aoPropertiesNode.SelectSingleNode("@Version").InnerText = 3.ToString(CultureInfo.InvariantCulture);

                lbModified = true;
            }

            return lbModified;
        }

        /// <summary>
        /// Runs the checks in sequence, each only when the earlier ones have passed, after clearing
        /// messages left by an earlier call. Returns true only when every check passes. The
        /// same-section check adds one message for each file that fails.
        /// </summary>
        public override bool Validate()
        {
            bool lbValid = false;

            ValidationMessages.Clear();

            if (SelectedProfiles.Count == 0)
            {
                AddValidationMessage(Strings.ValidationSelectProfile);
            }
            else
            {
                lbValid = true;
            }

            if (lbValid)
            {
                // One of the selections must be chosen as the basis.
                lbValid = SelectedProfiles.BasisSelection != null;
                if (!lbValid)
                {
                    AddValidationMessage(Strings.CCVSelectBasis);
                }
            }

            if (lbValid)
            {
                foreach (string lFileKey in SelectedProfiles.FileKeys)
                {
                    // All selections from one file must use the same section; it runs for every
                    // file, and any file that fails leaves lbValid false.
                    bool lbSameSection = SelectedProfiles.Where(item => item.FileKey.GetValue() == lFileKey)
                                              .Select(item => item.SectionKey.GetValue())
                                              .Distinct()
                                              .Count() == 1;
                    if (!lbSameSection)
                    {
                        lbValid = false;
                        AddValidationMessage(Strings.ValidationFileSameSection);
                    }
                }
            }

            if (lbValid)
            {
                // The result of ValidateSelectionsFilters decides whether the length check runs.
                lbValid = ValidateSelectionsFilters();
            }

            if (lbValid)
            {
                // Every selected section must be longer than one segment. The section length is
                // the sample count times the sample interval, in feet. For example, 1000 samples
                // at 0.5 ft give 500 ft, which is not above the default 528 ft, so validation
                // fails with BaselengthTooLong and the loop stops at that selection.
                float lfLength = SegmentLength.GetValue(eUnit.Feet);
                foreach (var item in SelectedProfiles)
                {
                    ExpandedSelection loExpanded = item.Expand(Files.AsReadOnlyDictionary());
                    if ((loExpanded.Section.StopIndex - loExpanded.Section.StartIndex + 1) * loExpanded.File.SampleInterval.GetValue(eUnit.Feet) <= lfLength)
                    {
                        lbValid = false;
                        AddValidationMessage(Strings.BaselengthTooLong);
                        break;
                    }
                }
            }

            return lbValid;
        }
    }
}

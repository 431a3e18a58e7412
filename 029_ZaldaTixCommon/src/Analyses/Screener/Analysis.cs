using ZaldaTix.Languages;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Collections.Specialized;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using System.Xml;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Represents a Screener-analysis.
    /// </summary>
    public class Analysis : IAnalysis
    {
        #region Events

        /// <summary>
        /// Event notifying when a profile involved in the screener analysis gets added, removed ,or modified.
        /// This will invalidate the current analysis results.
        /// </summary>
        public event EventHandler StateChanged;
        #endregion

        #region IAnalysis Members

        /// <summary>
        /// No template settings exist for this analysis, so there is no template key.
        /// </summary>
        public override TGString TemplateKey => null;

        public override string Filename { get; }

        #endregion

        #region Properties

        public Collection<FileResult> FileResults { get; }

        public Collection<ProfileResult> ProfileResults { get; }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Only clears results when a selection actually referenced the removed file, so unrelated
        /// file removals leave results intact.
        /// </summary>
        private void Files_FileRemoved(string asFileKey, string asName)
        {
            // if we have a selected profile from the deleted file, remove it and clear the analysis
            if (SelectedProfiles.ContainsFile(asFileKey) == true)
            {
                // Removing selections raises CollectionChanged, which already clears once; the
                // explicit clear below runs regardless of that handler.
                SelectedProfiles.RemoveByFile(asFileKey);
                ClearAnalysis();
            }
        }
        private void Files_FileDataChanged(string asFileKey)
        {
            if (SelectedProfiles.ContainsFile(asFileKey) == true)
            {
                // something changed in one or more files so clear the results
                ClearAnalysis();
            }
        }
        /// <summary>
        /// Compares both file and section keys, so a change to another section of the same file
        /// does not clear results.
        /// </summary>
        private void Files_SectionDataChanged(string asFileKey, string asSectionKey)
        {
            if (SelectedProfiles.Any(item =>
            item.FileKey.GetValue() == asFileKey &&
            item.SectionKey.GetValue() == asSectionKey) == true)
            {
                ClearAnalysis();
            }
        }

        /// <summary>
        /// Checks only the file key, not the section, because changing one section's type can alter
        /// the types of every section in that file.
        /// </summary>
        private void Files_SectionTypeChanged(string asFileKey, string asSectionKey)
        {
            if (SelectedProfiles.ContainsFile(asFileKey) == true)
            {
                // TotalSection changes also update the type of the other sections, so clear the results
                ClearAnalysis();
            }
        }

        /// <summary>
        /// A removed section is not dropped from the selection; the profile falls back to the
        /// file's total section so the selection survives.
        /// </summary>
        private void Files_SectionRemoved(string asFileKey, string asSectionKey, eSectionType aiType)
        {
            // if we have a selected profile from the deleted file and section, reset the section
            bool modified = false;
            foreach (SelectedProfile item in SelectedProfiles)
            {
                if (item.FileKey.GetValue() == asFileKey && item.SectionKey.GetValue() == asSectionKey)
                {
                    // Assumes the file still exists in Files; this lookup throws if the file key
                    // is no longer present.
                    item.SectionKey.SetValue(Files[item.FileKey.GetValue()].Sections.TotalSectionKey);
                    modified = true;
                }
            }
            if (modified)
            { 
                ClearAnalysis();
            }
        }
        /// <summary>
        /// Any add, remove or replace in the selection invalidates results, including selections
        /// restored while loading a project.
        /// </summary>
        private void SelectedProfiles_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            ClearAnalysis();
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the Analysis class.
        /// </summary>
        public Analysis(UnitInformation unitInfo, DataFileCollection files)
            : base(unitInfo, files)
        {
            // Filename and type are set before events are wired so handlers never see a
            // half-initialised analysis.
            AnalysisType.SetValue(eAnalysisType.Screener);
            Filename = "AnalysisScreener.xml";

            // add events for source data getting modified that might affect this analysis
            if(Files != null)
            {
                // Subscribes on the files argument while the guard checks the Files property; both
                // are expected to be the same collection passed to the base.
                files.FileDataChanged += new DataFileCollection.FileDataChangedEventHandler(Files_FileDataChanged);
                files.FileRemoved += new DataFileCollection.FileRemovedEventHandler(Files_FileRemoved);
                files.SectionDataChanged += new DataFileCollection.SectionDataChangedEventHandler(Files_SectionDataChanged);
                files.SectionTypeChanged += new DataFileCollection.SectionTypeChangedEventHandler(Files_SectionTypeChanged);
                files.SectionRemoved += new DataFileCollection.SectionRemovedEventHandler(Files_SectionRemoved);
            }

            SelectedProfiles.CollectionChanged += SelectedProfiles_CollectionChanged;

            // Result collections are created after the handler is attached, so a CollectionChanged
            // during construction would hit null collections.
            FileResults = new Collection<FileResult>();
            ProfileResults = new Collection<ProfileResult>();
        }
        #endregion

        #region IAnalysis Members
        public override XmlDocument GetXmlDocument()
        {
            return CreateTemplateXml();
        }

        /// <summary>
        /// Loads the content from a file node. Assumes the node is first validated.
        /// </summary>
        /// <param name="aoNode">Node to load content from.</param>
        public override void LoadFromFile(XmlNode aoNode)
        {
            // Only the selected profiles are persisted; results are always recomputed rather than
            // loaded.
            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary());
        }

        /// <summary>
        /// Indicates that the analysis does not exist in PV2.
        /// </summary>
        /// <param name="aoNode"></param>
        /// <returns>true if successful.</returns>
        public override bool LoadFromPV2(XmlNode aoNode)
        {
            // There is nothing to import from PV2, so loading always reports success without
            // reading the node.
            return true;
        }

        public override void LoadFromTemplate(AnalysisTemplate aTemplate, UnitInformation aoUnitInfo)
        {
            if (aTemplate == null)
            {
                return;
            }

            // A null template leaves the unit system unchanged; otherwise only units are applied,
            // since there are no other template settings.
            SetUnitSystem(aoUnitInfo);
        }

        public override void Save(XmlNode aoNode, bool abAsTemplate)
        {
            // Selections refer to specific data files, so nothing is written when saving as a
            // template.
            if (abAsTemplate) return;

            SelectedProfiles.Save(aoNode);
        }

        public override void SetUnitSystem(UnitInformation aoUnitInfo)
        {
            base.SetUnitSystem(aoUnitInfo);
        }

        public override bool Validate()
        {
            ValidationMessages.Clear();

            // At least one selected profile is required; the message list is cleared first so
            // stale messages never survive a revalidation.
            if (this.SelectedProfiles.Count == 0)
            {
                AddValidationMessage(Strings.ValidationSelectFile);
                return false;
            }

            return true;
        }
        #endregion

        /// <summary>
        /// Clears results, raises StateChanged for listeners holding results, then OnChanged so the
        /// project is marked modified.
        /// </summary>
        private void ClearAnalysis()
        {
            FileResults.Clear();
            ProfileResults.Clear();
            StateChanged?.Invoke(this, EventArgs.Empty);
            OnChanged();
        }

        /// <summary>
        /// Creates an XML document with the default properties.
        /// </summary>
        /// <returns></returns>
        public static XmlDocument CreateTemplateXml()
        {
            // Builds the default template in memory; the writer must be disposed before the
            // document holds the full content.
            XmlDocument loXmlDoc = new XmlDocument();
            using (XmlWriter loXmlOut = loXmlDoc.CreateNavigator().AppendChild())
            {
                // The AnalysisTemplate element is a wrapper element. 
                loXmlOut.WriteStartDocument();
                loXmlOut.WriteStartElement("AnalysisTemplate");
                loXmlOut.WriteAttributeString("Version", "2");

                // the GUID
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "1");
                loXmlOut.WriteAttributeString("Name", "Key");
                loXmlOut.WriteAttributeString("DataType", "9");
                // Fixed key that identifies this analysis's original template; changing it breaks
                // the match with stored templates.
                loXmlOut.WriteElementString("Value", "85DC078D-109C-4372-A1CC-3BF07735EDE7");
                loXmlOut.WriteEndElement();

                // the type of analysis this is template for
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "2");
                loXmlOut.WriteAttributeString("Name", "AnalysisType");
                loXmlOut.WriteAttributeString("DataType", "15");
                // Written as the enum's integer value, so renumbering eAnalysisType changes stored
                // templates.
                loXmlOut.WriteElementString("Value", ((int)eAnalysisType.Screener).ToString("d"));
                loXmlOut.WriteEndElement();

                // original == true, modified == false
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "3");
                loXmlOut.WriteAttributeString("Name", "IsOriginal");
                loXmlOut.WriteAttributeString("DataType", "13");
                loXmlOut.WriteElementString("Value", "true");
                loXmlOut.WriteEndElement();

                // default
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "4");
                loXmlOut.WriteAttributeString("Name", "IsDefault");
                loXmlOut.WriteAttributeString("DataType", "13");
                loXmlOut.WriteElementString("Value", "true");
                loXmlOut.WriteEndElement();

                // the name/title
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "5");
                loXmlOut.WriteAttributeString("Name", "Name");
                loXmlOut.WriteAttributeString("DataType", "9");
                loXmlOut.WriteElementString("Value", "Original");
                loXmlOut.WriteEndElement();

                // the comments
                loXmlOut.WriteStartElement("Property");
                loXmlOut.WriteAttributeString("ID", "6");
                loXmlOut.WriteAttributeString("Name", "Comments");
                loXmlOut.WriteAttributeString("DataType", "9");
                loXmlOut.WriteElementString("Value", "Original defaults.");
                loXmlOut.WriteEndElement();

                // The AnalysisProperties element is a wrapper for the LORDATIX analysis properties interchange file. 
                loXmlOut.WriteStartElement("AnalysisProperties");
                loXmlOut.WriteAttributeString("Version", "1");

                // Selected Profiles
                loXmlOut.WriteElementString("SelectedProfiles", "");

                // End the AnalysisProperties element
                loXmlOut.WriteEndElement();

                // End the AnalysisTemplate element. 
                loXmlOut.WriteEndElement();
                loXmlOut.WriteEndDocument();
            }

            return loXmlDoc;
        }
    }
}

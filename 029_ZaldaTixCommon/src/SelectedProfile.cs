using CommunityToolkit.Mvvm.ComponentModel;
using System;
using System.Collections.Generic;
using System.Xml;
using LORDATIX.Collections;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common
{
    /// <summary>
    /// This class holds information about a file and profile that have been selected for analysis to occur upon.
    /// </summary>
    public sealed class SelectedProfile : ObservableObject, IKey<string>
    {
        #region Enumeration
        /// <summary>
        /// This enumeration is basically a list of string for naming the selected profile property types.
        /// </summary>
        private enum eProperty
        {
            /// <summary>
            /// These numbers are the property IDs saved in the XML. Changing them breaks loading of
            /// existing files.
            /// </summary>
            FileKey = 1,
            ProfileKey = 2,
            SectionKey = 3,
            RunNumber = 4,
            IsReference = 5
        }
        #endregion

	    #region Properties

        /// <summary>
        /// Gets the key of the selection, made of the file key and the profile key.
        /// </summary>
        public string Key
        {
            get
            {
                string lsKey = FileKey.GetValue();
                string lsProfileKey = ProfileKey.GetValue();
                // With no profile, the key is just the file key; otherwise the file key, a pipe,
                // then the profile key.
                if (string.IsNullOrEmpty(lsProfileKey))
                    return lsKey;
                else
                    return lsKey + "|" + lsProfileKey;
            }
        }

        /// <summary>
        /// Gets the file key property to distinguish which file this selection is coming from.
        /// </summary>
        public TGString FileKey => (TGString)Item(eProperty.FileKey);

        /// <summary>
        /// The quantity which can be used to determine which profile is to be analyzed.
        /// Although each selection will have this value set, not all analysis's require a
        /// profile to be selected, only a user provided quantity, such as route data.
        /// </summary>
        public TGString ProfileKey => (TGString)Item(eProperty.ProfileKey);

        /// <summary>
        /// The quantity which can be used to determine which section is to be analyzed.
        /// Similar to ProfileKey, not all analysis types will require a profile be selected,
        /// though some may need a the entire profile broken into divisions, such as sections.
        /// </summary>
        public TGString SectionKey => (TGString)Item(eProperty.SectionKey);

        /// <summary>
        /// A collection of properties for allowing this profile to be filtered a certain way.
        /// </summary>
        public WavelengthFilterInputs WavelengthFilterInputs { get; }

        /// <summary>
        /// Run number of the profile. Good for when a single units has been driven on the same spot over and over.
        /// </summary>
        public TGInt32 RunNumber => (TGInt32)Item(eProperty.RunNumber);

        /// <summary>
        /// Boolean value which determines if the selected profile is for a reference profile.
        /// </summary>
        public TGBoolean IsReference => (TGBoolean)Item(eProperty.IsReference);

        /// <summary>
        /// Gets the properties of the object.
        /// </summary>
        private PropertyCollection Properties { get; }

        #endregion

        #region Constructors

        /// <summary>
        /// A default constructor which initializes the properties.
        /// </summary>
        private SelectedProfile()
        {
            Properties = new PropertyCollection();

            //Monitor when a property changes so that a message can be sent
            Properties.ValueChanged += Properties_ValueChanged;

            Properties.Add((int)eProperty.FileKey, eProperty.FileKey.ToString(), eDataType.DTString);
            Properties.Add((int)eProperty.ProfileKey, eProperty.ProfileKey.ToString(), eDataType.DTString);
            Properties.Add((int)eProperty.SectionKey, eProperty.SectionKey.ToString(), eDataType.DTString);
            Properties.Add((int)eProperty.RunNumber, eProperty.RunNumber.ToString(), eDataType.DTInt32);
            Properties.Add((int)eProperty.IsReference, eProperty.IsReference.ToString(), eDataType.DTBoolean);

            WavelengthFilterInputs = new WavelengthFilterInputs();
        }

        /// <summary>
        /// Each file is constructed when this object is constructed.
        /// Responsible for restoring the object based on the way it is saved.
        /// </summary>
        internal SelectedProfile(XmlNode aoNode) : this()
        {
            // Files with no attributes lack the Version attribute written by Save and get
            // converted before loading.
            if (aoNode.Attributes.Count == 0)
            {
                // We have an older version of the file where all of the data types were in the elements 
                // themselves. New files have a version attribute where the data types are 
                // now correctly included in the datafile attributes. We need to use the element name to 
                // determine type and convert old selected profiles to the new format.
                XMLReader.ConvertDataTypes(aoNode);
            }

            XMLReader.LoadData(Properties, aoNode);
            // The WavelengthFilterInputs node must be present for Read to receive it.
            WavelengthFilterInputs.Read(aoNode.SelectSingleNode("WavelengthFilterInputs"));
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="asFileKey">The file key</param>
        internal SelectedProfile(string asFileKey) : this(asFileKey, "")
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="asFileKey">The file key</param>
        /// <param name="asProfileKey">The profile key</param>
        public SelectedProfile(string asFileKey, string asProfileKey) : this()
        {
            FileKey.SetValue(asFileKey);
            ProfileKey.SetValue(asProfileKey);
        }

        #endregion

        #region Save\Restore State

        /// <summary>
        /// Construct a xml writer and save this object to the selected profile node.
        /// </summary>
        /// <param name="aoParentNode">An xml node used to save all of the properties to the project file.</param>
        internal void Save(XmlNode aoParentNode)
        {
            // Closing the writer is what commits the appended child into the parent node.
            XmlWriter loXmlWriter = aoParentNode.CreateNavigator().AppendChild();

            Save(loXmlWriter);

            loXmlWriter.Close();
        }

        /// <summary>
        /// Similar to save, but we already have the xml writer.
        /// </summary>
        /// <param name="aoWriter">Object used to save the profile data to the project file.</param>
        internal void Save(XmlWriter aoWriter)
        {
            aoWriter.WriteStartElement("SelectedProfile");
            // The version attribute is what tells the loader the data types are already in the new
            // format.
            aoWriter.WriteAttributeString("Version", "2");

            XMLWriter.Write(Properties, aoWriter);

            aoWriter.WriteStartElement("WavelengthFilterInputs");

            WavelengthFilterInputs.Save(aoWriter);

            aoWriter.WriteEndElement();
            aoWriter.WriteEndElement();
        }

	    #endregion

	    #region Misc.

        /// <summary>
        /// Returns an expanded version of this object for display to the user.
        /// </summary>
        public ExpandedSelection Expand(IReadOnlyDictionary<string, DataFile> aoFiles)
        {
            //Create the expanded version
            ExpandedSelection loExpandedSelection = new();

            //File name
            loExpandedSelection.File = aoFiles[FileKey.GetValue()];
            loExpandedSelection.Key = Key;

            //Section if the selection selects one
            if ((SectionKey.Length > 0) && loExpandedSelection.File.Sections.TryGetValue(SectionKey.GetValue(), out Section? section))
            {
                loExpandedSelection.Section = section;
            }

            //Check that a profile is selected before requesting it
            if (ProfileKey.Length > 0)
            {
                //Profile 
                loExpandedSelection.Profile = loExpandedSelection.File.Profiles[ProfileKey.GetValue()];
            }

            //Wavelength filter
            loExpandedSelection.WavelengthFilterInputs = WavelengthFilterInputs;
            return loExpandedSelection;
        }

        #endregion

        private IProperty Item(eProperty aiID) => Properties[(int)aiID];

        private void Properties_ValueChanged(int aiID)
        {
            OnPropertyChanged(Properties[aiID].Name);
        }
    }
}

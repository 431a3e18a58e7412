using ZaldaTix.Languages;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using LORDATIX;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;
using CommunityToolkit.Mvvm.ComponentModel;
using Math = System.Math;

namespace ZaldaTix.Common
{
	/// <summary>
	/// An Abstract class used to define base objects in all analysis.
	/// </summary>
	public abstract class IAnalysis:CommunityToolkit.Mvvm.ComponentModel.ObservableObject
	{
		#region Function prototypes

		/// <summary>
		/// Gets an XmlDocument for storing.
		/// </summary>
		/// <returns></returns>
		public abstract XmlDocument GetXmlDocument();

		/// <summary>
		/// Loads the configuration from a file.
		/// </summary>
		/// <param name="aoNode"></param>
		public abstract void LoadFromFile(XmlNode aoNode);
		/// <summary>
		/// Reads settings saved in the older project format; returns false when the node could not
		/// be imported.
		/// </summary>
		public abstract bool LoadFromPV2(XmlNode aoNode);

		/// <summary>
		/// Loads the from template.
		/// </summary>
		/// <param name="aTemplate">The analysis template.</param>
		/// <param name="aoUnitInfo">The unit system information.</param>
		public abstract void LoadFromTemplate(AnalysisTemplate aTemplate, UnitInformation aoUnitInfo);

		/// <summary>
		/// Saves the configuration to the object.
		/// </summary>
		/// <param name="aoNode"></param>
		public abstract void Save(XmlNode aoNode, bool abAsTemplate);

		/// <summary>
		/// Validates the selected configuration options
		/// </summary>
		/// <returns>True if all parameters are valid</returns>
		public abstract bool Validate();

		#endregion

		/// <summary>
		/// Raised through OnChanged so that listeners can react to any change of the analysis
		/// settings.
		/// </summary>
		public event EventHandler Changed;

		/// <summary>
		/// Gets the properties of the analysis object.
		/// </summary>
		protected PropertyCollection Properties { get; }

		/// <summary>
		/// Gets the analysis type.
		/// </summary>
		public AnalysisType AnalysisType { get; }

		/// <summary>
		/// Gets the key for the analysis template in use.
		/// </summary>
		public abstract TGString TemplateKey { get; }

		/// <summary>
		/// Gets the file name of the analysis.
		/// </summary>
		public abstract string Filename { get; }

		/// <summary>
		/// Gets the collection of selected profiles.
		/// </summary>
		public SelectedProfileCollection SelectedProfiles { get; }

		/// <summary>
		/// Filled by AddValidationMessage during Validate; callers read it through
		/// ValidationMessages.
		/// </summary>
		private readonly List<ValidationMessage> moValidationMessages = [];
		public IList<ValidationMessage> ValidationMessages => moValidationMessages;


		// This is a stack, push this to push the state so it can be popped off easily
		// by outside methods or function calls.  It's a bool because we're only
		// dealing with a true false, basically if we're ready or not.
		private readonly Stack<bool> moReady = new([true]);

		/// <summary>
		/// Instance is ready
		/// </summary>
		protected bool Ready
		{
			// The stack starts with one true, so Ready is true until a caller sets it to false.
			get { return moReady.Peek(); }
			set
			{
				// Setting true pops and setting false pushes, so each false must be paired with
				// one true. An unpaired true empties the stack, and the next Peek throws.
				if (value == true)
					moReady.Pop();
				else
					moReady.Push(false);
			}
		}


		/// <summary>
		/// Project is using metric
		/// </summary>
		public bool UsingMetric { get; protected set; }
		/// <summary>
		/// Project unit settings
		/// </summary>
		public UnitInformation UnitInfo { get; private set; }

		/// <summary>
		/// Dataset file collection
		/// </summary>
		protected DataFileCollection Files { get; }
		public IReadOnlyDictionary<string, DataFile> FilesReadOnly => Files.AsReadOnlyDictionary();

		/// <summary>
		/// Wavelength filter template
		/// </summary>
		public WavelengthFilterInputs FilterTemplate { get; }

		/// <summary>
		/// Chains to the other constructor first, so UnitInfo is assigned after the base fields are
		/// set up.
		/// </summary>
		protected IAnalysis(UnitInformation aoUnitInfo, DataFileCollection aoFiles) : this(aoUnitInfo.UsingMetric, aoFiles)
		{
			UnitInfo = aoUnitInfo;
		}

		/// <summary>
		/// UnitInfo stays null when this constructor is called directly, until SetUnitSystem
		/// assigns it.
		/// </summary>
		protected IAnalysis(bool abUsingMetric, DataFileCollection aoFiles)
		{
			UsingMetric = abUsingMetric;
			Files = aoFiles;

			AnalysisType = new AnalysisType(0);
			// SelectedProfiles takes the unit system from UsingMetric, so UsingMetric must be set
			// before this line.
			SelectedProfiles = new SelectedProfileCollection(UsingMetric);

			Properties = new PropertyCollection();

			FilterTemplate = new WavelengthFilterInputs();
		}

		/// <summary>
		/// Adds a validation message for displaying problems with specific validation parameters.
		/// </summary>
		/// <param name="asMessage"></param>
		protected void AddValidationMessage(string asMessage)
		{
			moValidationMessages.Add(new ValidationMessage(AnalysisType.ToString(),
				asMessage, EventLogger.eEventType.Warning));
		}
		/// <summary>
		/// Adds a validation message for displaying problems with specific validation parameters.
		/// </summary>
		/// <param name="aoProperty"></param>
		/// <param name="asName"></param>
		protected void AddValidationMessage(TGSingle aoProperty, string asName)
		{
			// For example, "Name between 1.00 and 5.00m", with the unit placed straight after the
			// max with no space.
			string lsMessage = asName + " " + Strings.ValidationBetween + " " + aoProperty.RangeMinToString()
				+ " " + Strings.ValidationAnd + " " + aoProperty.RangeMaxToString() + aoProperty.Unit;
			moValidationMessages.Add(new ValidationMessage(AnalysisType.ToString(),
				lsMessage, EventLogger.eEventType.Warning));
		}


		/// <summary>
		/// Copies wavelength filter to selection
		/// </summary>
		/// <param name="aoSelection">Selected profile</param>
		protected void ApplyFilterTemplate(SelectedProfile aoSelection)
		{
			aoSelection.WavelengthFilterInputs.CopyFrom(FilterTemplate);
		}
		/// <summary>
		/// Sets the template to null, basically making it so that the next time the analysis is saved, it saves custom settings.
		/// </summary>
		public void ClearTemplate()
		{
			// An empty key marks the analysis as using custom settings rather than a template.
			TemplateKey.SetValue("");
		}

		/// <summary>
		/// Saves to new template.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <returns></returns>
		public AnalysisTemplate SaveToNewTemplate(string name)
		{
			// The template starts from this analysis's own XML, then gets fresh identity fields
			// before Save writes the settings into it.
			AnalysisTemplate analysisTemplate = new(GetXmlDocument());

			// A new GUID per call, so saving twice makes two separate templates.
			analysisTemplate.Key.SetValue(Guid.NewGuid().ToString("D"));
			analysisTemplate.Comments.SetValue("");
			analysisTemplate.IsOriginal.SetValue(false);
			analysisTemplate.IsDefault.SetValue(false);
			analysisTemplate.Name.SetValue(name);
			Save(analysisTemplate.AnalysisNode, true);

			return analysisTemplate;
		}
		/// <summary>
		/// Saves to existing template.
		/// </summary>
		/// <param name="template">The template.</param>
		public void SaveToExistingTemplate(AnalysisTemplate template)
		{
			Save(template.AnalysisNode, true);
		}

		/// <summary>
		/// Updates data for metric or English unit system
		/// </summary>
		/// <param name="aoUnitInfo">Unit system</param>
		public virtual void SetUnitSystem(UnitInformation aoUnitInfo)
		{
			Properties.SetUnitSystem(aoUnitInfo.UsingMetric);
			SelectedProfiles.SetUnitSystem(aoUnitInfo.UsingMetric);
			UsingMetric = aoUnitInfo.UsingMetric;
			UnitInfo = aoUnitInfo;
		}

		/// <summary>
		/// Stops at the first failing selection, so at most one filter message is added per call.
		/// An empty collection counts as valid.
		/// </summary>
		protected bool ValidateSelectionsFilters()
		{
			bool retVal = true;
			foreach (SelectedProfile sel in SelectedProfiles)
			{
				retVal = ValidateSelectionFilter(sel, sel.WavelengthFilterInputs);
				if (!retVal)
					break;
			}
			return retVal;
		}

		/// <summary>
		/// Validates wavelength filter
		/// </summary>
		/// <param name="aoSelection">Selected profile</param>       
		/// <param name="aoWavelengthFilterInputs">Wavelength filter inputs</param>
		/// <returns>True if wavelength filter values are valid otherwise false</returns>
		protected bool ValidateSelectionFilter(SelectedProfile aoSelection, WavelengthFilterInputs aoWavelengthFilterInputs)
		{
			// The cutoffs and the interval are compared in one unit: millimetres for metric,
			// inches otherwise.
			LORDATIX.Units.eUnit leSampIntervalUnit;
			if (UsingMetric)
				leSampIntervalUnit = LORDATIX.Units.eUnit.Millimeters;
			else
				leSampIntervalUnit = LORDATIX.Units.eUnit.Inches;

			float minWL = 0;
			// Throws if the selection's file key is not in Files.
			float sampInterval = Files[aoSelection.FileKey.GetValue()].SampleInterval.GetValue(leSampIntervalUnit);
			bool validSel = true;

			eWavelengthFilterType filter = aoWavelengthFilterInputs.FilterType.GetValue();
			if (filter == eWavelengthFilterType.Butterworth4Bandpass)
			{
				// The shortest allowed cutoff is 2.316466 times the sample interval. For example,
				// a 25 mm interval gives 57.91 mm.
				minWL = 2.316466f * sampInterval;
				if (aoWavelengthFilterInputs.BPShortCutoff.GetValue(leSampIntervalUnit) < minWL)
					validSel = false;
			}
			else if (filter == eWavelengthFilterType.Butterworth3Lowpass)
			{
				minWL = 2.316466f * sampInterval;
				if (aoWavelengthFilterInputs.LPShortCutoff.GetValue(leSampIntervalUnit) < minWL)
					validSel = false;
			}
			else if (filter == eWavelengthFilterType.MovingAverageBandpass)
			{
				// The moving average filters need at least two samples per wavelength. For
				// example, a 25 mm interval gives 50 mm.
				minWL = 2 * sampInterval;
				if (aoWavelengthFilterInputs.MABPShortCutoff.GetValue(leSampIntervalUnit) < minWL)
					validSel = false;
			}
			else if (filter == eWavelengthFilterType.MovingAverageLowpass)
			{
				minWL = 2 * sampInterval;
				if (aoWavelengthFilterInputs.MAShortCutoff.GetValue(leSampIntervalUnit) < minWL)
					validSel = false;
			}

			if (validSel == false)
			{
				// A fractional minimum is rounded to two places and then raised 0.01, so the limit
				// shown passes the check. For example, 57.9117 becomes 57.92.
				if (minWL - Math.Floor(minWL) != 0)
				{
					//convert to 2 digits passing the culture as InvariantCulture
					minWL = float.Parse(minWL.ToString("#0.00", CultureInfo.InvariantCulture),
										CultureInfo.InvariantCulture) + 0.01f;//round up
				}
				// Parsing above uses the invariant culture, but the text shown to the user uses
				// the current culture.
				string limits = minWL.ToString("#0.00", CultureInfo.CurrentCulture);

				string fileName = aoSelection.Expand(Files.AsReadOnlyDictionary()).Title;
				AddValidationMessage(
					string.Format(CultureInfo.CurrentCulture,
					Strings.AnalysisValidationFilter,
					limits, UnitConversion.Units[leSampIntervalUnit].ToString(LORDATIX.Units.UnitFormat.ShortNameNone),
					fileName));
			}

			return validSel;
		}

		protected void OnChanged()
		{
			Changed?.Invoke(this, EventArgs.Empty);
		}
	}
}

' Configures and runs a defect analysis over selected elevation profiles, keeping its settings as
' typed, unit-aware properties that are saved to XML, loaded from XML or templates, and imported
' from an older node layout. Analyze first splits the basis selection's section into whole
' segments and records each segment end as a sample index. It then builds one defect template from
' the settings and passes every selected profile, optionally wavelength-filtered, through Filter,
' storing one Result per selection key. Changes to a result-affecting setting, to a selected file
' or section, or a template load go through ClearResults, which drops results and raises
' StateChanged. Validate checks the conditions Analyze relies on: at least one selection, a basis
' selection and sections longer than one segment.
Imports LORDATIX

Namespace Analyses.PG
''' --------------------------------------------------------------------------------------------------------------------------------
Public NotInheritable Class Analysis

	Inherits IAnalysis

	''' <summary>
	''' Property IDs handed to each property's constructor and reported back by the change events,
	''' which the handlers below switch on; the value 10 is not assigned.
	''' </summary>
	Private Enum eProperty
		TemplateKey = 1
		BlankingBand = 2
		MinScallopWidth = 3
		MinScallopHeight = 4
		ScallopRoundingIncrement = 5
		UseRoundedPI = 6
		WheelCount = 7
		WheelOffsets = 8
		SegmentLength = 9
		SelectedView = 11
		ScallopsSelectionKey = 12
		ScallopsView = 13
	End Enum

	''' <summary>
	''' Raised by ClearResults so listeners can refresh after results are discarded.
	''' </summary>
	Public Event StateChanged()

	Private _Filename As String
	Private _TemplateKey As Properties.TGString
	Private _BlankingBand As Properties.TGSingle
	Private _MinScallopWidth As Properties.TGSingle
	Private _MinScallopHeight As Properties.TGSingle
	Private _ScallopRoundingIncrement As Properties.TGSingle
	Private _UseRoundedPI As Properties.TGBoolean
	Private _WheelCount As Properties.TGInt32
	Private _WheelOffsets As Properties.TGSingleArray
	Private _ScallopsView As ScallopViewType
	Private _SegmentLength As Properties.TGSingle
	Private _SelectedView As ViewType
	Private _ScallopsSelectionKey As Properties.TGString
	''' <summary>
	''' Keyed by SelectedProfile.Key; filled only by AnalyzeProfile and emptied by Analyze and
	''' ClearResults.
	''' </summary>
	Private _Results As Dictionary(Of String, Result)
	''' <summary>
	''' Sample offsets from the basis section start to each segment end, set by
	''' CreateSegmentLocations and set to Nothing by ClearResults.
	''' </summary>
	Private miCroppedSegmentIndexes() As Integer
	Private mbAnalyzed As Boolean

	''' <summary>
	''' LoadFromPV2 derives WheelCount as twice the offset count, so these six offsets match the
	''' default WheelCount of 12 set in the constructor.
	''' </summary>
	Private Shared ReadOnly DefaultWheelOffsets As Single() = {8.75F, 11.25F, 13.75F, 16.25F, 11.25F, 13.75F}

	Public Overrides ReadOnly Property Filename() As String
		Get
			Filename = _Filename
		End Get
	End Property
	Public Overrides ReadOnly Property TemplateKey() As Properties.TGString
		Get
			TemplateKey = _TemplateKey
		End Get
	End Property
	Public ReadOnly Property BlankingBand() As Properties.TGSingle
		Get
			BlankingBand = _BlankingBand
		End Get
	End Property
	Public ReadOnly Property MinScallopWidth() As Properties.TGSingle
		Get
			MinScallopWidth = _MinScallopWidth
		End Get
	End Property
	Public ReadOnly Property MinScallopHeight() As Properties.TGSingle
		Get
			MinScallopHeight = _MinScallopHeight
		End Get
	End Property
	Public ReadOnly Property ScallopRoundingIncrement() As Properties.TGSingle
		Get
			ScallopRoundingIncrement = _ScallopRoundingIncrement
		End Get
	End Property
	Public ReadOnly Property UseRoundedPI() As Properties.TGBoolean
		Get
			UseRoundedPI = _UseRoundedPI
		End Get
	End Property
	Public ReadOnly Property WheelCount() As Properties.TGInt32
		Get
			WheelCount = _WheelCount
		End Get
	End Property
	Public ReadOnly Property WheelOffsets() As Properties.TGSingleArray
		Get
			WheelOffsets = _WheelOffsets
		End Get
	End Property
	Public ReadOnly Property ScallopsView() As ScallopViewType
		Get
			ScallopsView = _ScallopsView
		End Get
	End Property
	Public ReadOnly Property SegmentLength() As Properties.TGSingle
		Get
			SegmentLength = _SegmentLength
		End Get
	End Property
	Public ReadOnly Property SelectedView() As ViewType
		Get
			SelectedView = _SelectedView
		End Get
	End Property
	Public ReadOnly Property ScallopsSelectionKey() As Properties.TGString
		Get
			ScallopsSelectionKey = _ScallopsSelectionKey
		End Get
	End Property
	Public ReadOnly Property Results() As Dictionary(Of String, Result)
		Get
			Results = _Results
		End Get
	End Property
	''' <summary>
	''' Builds a new read-only wrapper over the array on each call, so the array must already be
	''' set, as it is after CreateSegmentLocations and before any later ClearResults.
	''' </summary>
	Public ReadOnly Property CroppedSegmentIndexes() As ObjectModel.ReadOnlyCollection(Of Integer)
		Get
			CroppedSegmentIndexes = New ObjectModel.ReadOnlyCollection(Of Integer)(miCroppedSegmentIndexes)
		End Get
	End Property
	Public ReadOnly Property Analyzed() As Boolean
		Get
			Analyzed = mbAnalyzed
		End Get
	End Property

	''' <summary>
	''' Only settings that change the computed outcome clear results; TemplateKey, SelectedView,
	''' ScallopsView and ScallopsSelectionKey do not. Leaving ScallopsSelectionKey out also means
	''' the SetValue("") inside ClearResults cannot re-enter this handler if that write raises
	''' ValueChanged.
	''' </summary>
	Private Sub Properties_ValueChanged(ByVal aiID As Integer)

		Select Case DirectCast(aiID, eProperty)
			Case eProperty.BlankingBand, eProperty.MinScallopHeight, eProperty.MinScallopWidth, eProperty.ScallopRoundingIncrement, eProperty.UseRoundedPI, eProperty.WheelCount, eProperty.SegmentLength
				ClearResults()
		End Select

	End Sub
	''' <summary>
	''' Any element change in WheelOffsets, whatever its index, invalidates results.
	''' </summary>
	Private Sub Properties_ArrayValueChanged(ByVal aiID As Integer, aiIndex As Integer)

		Select Case DirectCast(aiID, eProperty)
			Case eProperty.WheelOffsets
				ClearResults()
		End Select

	End Sub

	''' <summary>
	''' Only files that some selection refers to matter; their selections are dropped before results
	''' are cleared.
	''' </summary>
	Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)

		If SelectedProfiles.ContainsFile(asFileKey) Then
			SelectedProfiles.RemoveByFile(asFileKey)
			ClearResults()
		End If

	End Sub
	Private Sub Files_FileDataChanged(ByVal asFileKey As String)

		If SelectedProfiles.ContainsFile(asFileKey) Then
			ClearResults()
		End If

	End Sub
	''' <summary>
	''' Clears once per matching selection, so two selections on the same file and section clear
	''' results and raise StateChanged twice.
	''' </summary>
	Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)

		For Each loSelection As SelectedProfile In SelectedProfiles
			If loSelection.FileKey.GetValue = asFileKey AndAlso loSelection.SectionKey.GetValue = asSectionKey Then
				ClearResults()
			End If
		Next

	End Sub
	''' <summary>
	''' Instead of dropping the selection, points it back at the file's TotalSectionKey section;
	''' only SectionKey changes, not the collection, so the loop can keep enumerating.
	''' </summary>
	Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As LORDATIX.Profiles.eSectionType)

		For Each loSelection As SelectedProfile In SelectedProfiles
			If loSelection.FileKey.GetValue = asFileKey AndAlso loSelection.SectionKey.GetValue = asSectionKey Then
				loSelection.SectionKey.SetValue(Files(loSelection.FileKey.GetValue).Sections.TotalSectionKey)
				ClearResults()
			End If
		Next

	End Sub

	''' <summary>
	''' Each property is created with its eProperty ID and a stored name, given units and decimal
	''' places where numeric, set to a default and added to Properties so the shared XML reader,
	''' writer and change events cover it.
	''' </summary>
	Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As Profiles.DataFileCollection)
		MyBase.New(abUsingMetric, aoFiles)

		Me.AnalysisType.SetValue(eAnalysisType.Pavement_Game)

		_Filename = "AnalysisPG.xml"

		_TemplateKey = New Properties.TGString(eProperty.TemplateKey, "TemplateKey")
		Me.TemplateKey.SetValue("E6089367-F831-4246-BBD2-8B521D7B1C49")
		Me.Properties.Add(Me.TemplateKey)

		_BlankingBand = New Properties.TGSingle(eProperty.BlankingBand, "BlankingBand")
		DirectCast(Me.BlankingBand, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Inch, Units.eUnit.Inch, Units.eUnit.Mil)
		DirectCast(Me.BlankingBand, Properties.IPropertyNumeric).NumberDecimalDigits = 2
		Me.BlankingBand.SetValue(0.2F)
		Me.Properties.Add(Me.BlankingBand)

		_MinScallopWidth = New Properties.TGSingle(eProperty.MinScallopWidth, "MinScallopWidth")
		DirectCast(Me.MinScallopWidth, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Foot, Units.eUnit.Foot, Units.eUnit.In)
		DirectCast(Me.MinScallopWidth, Properties.IPropertyNumeric).NumberDecimalDigits = 3
		Me.MinScallopWidth.SetValue(2)
		Me.Properties.Add(Me.MinScallopWidth)

		_MinScallopHeight = New Properties.TGSingle(eProperty.MinScallopHeight, "MinScallopHeight")
		DirectCast(Me.MinScallopHeight, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Inch, Units.eUnit.Inch, Units.eUnit.Mil)
		DirectCast(Me.MinScallopHeight, Properties.IPropertyNumeric).NumberDecimalDigits = 3
		Me.MinScallopHeight.SetValue(0.03F)
		Me.Properties.Add(Me.MinScallopHeight)

		_ScallopRoundingIncrement = New Properties.TGSingle(eProperty.ScallopRoundingIncrement, "ScallopRoundingIncrement")
		DirectCast(Me.ScallopRoundingIncrement, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Inch, Units.eUnit.Inch, Units.eUnit.Mil)
		DirectCast(Me.ScallopRoundingIncrement, Properties.IPropertyNumeric).NumberDecimalDigits = 2
		Me.ScallopRoundingIncrement.SetValue(0.05F)
		Me.Properties.Add(Me.ScallopRoundingIncrement)

		_UseRoundedPI = New Properties.TGBoolean(eProperty.UseRoundedPI, "UseRoundedPI")
		Me.UseRoundedPI.SetValue(True)
		Me.Properties.Add(Me.UseRoundedPI)

		_WheelCount = New Properties.TGInt32(eProperty.WheelCount, "WheelCount")
		Me.WheelCount.SetValue(12)
		Me.Properties.Add(Me.WheelCount)

		_WheelOffsets = New Properties.TGSingleArray(eProperty.WheelOffsets, "WheelOffsets")
		DirectCast(Me.WheelOffsets, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Foot, Units.eUnit.Foot, Units.eUnit.In)
		Me.WheelOffsets.SetValues(DefaultWheelOffsets)
		Me.Properties.Add(Me.WheelOffsets)

		' Stored under the name "SectionLength", which differs from the member name.
		_SegmentLength = New Properties.TGSingle(eProperty.SegmentLength, "SectionLength")
		DirectCast(Me.SegmentLength, Properties.IPropertyNumeric).InitializeUnits(Units.eUnit.Foot, Units.eUnit.Foot, Units.eUnit.In)
		' 528 feet by default; every use converts it to inches.
		Me.SegmentLength.SetValue(528)
		Me.Properties.Add(Me.SegmentLength)

		_SelectedView = New ViewType(eProperty.SelectedView)
		Me.SelectedView.SetValue(ViewType.eViewType.Simulation)
		Me.Properties.Add(Me.SelectedView)

		' Left empty until a successful Analyze sets it to the first selection's key.
		_ScallopsSelectionKey = New Properties.TGString(eProperty.ScallopsSelectionKey, "ScallopsSelectionKey")
		Me.Properties.Add(Me.ScallopsSelectionKey)

		_ScallopsView = New ScallopViewType(eProperty.ScallopsView)
		Me.ScallopsView.SetValue(ScallopViewType.eScallopViewType.All)
		Me.Properties.Add(Me.ScallopsView)

		_Results = New Dictionary(Of String, Result)

		' Without a file collection no file or section events are watched, so file changes never
		' clear results.
		If aoFiles IsNot Nothing Then
			AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
			AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
			AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
			AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
		End If

		' Property change events are hooked only after all defaults are set, so the SetValue calls
		' above do not trigger ClearResults.
		AddHandler MyBase.Properties.ValueChanged, AddressOf Properties_ValueChanged
		AddHandler MyBase.Properties.ArrayValueChanged, AddressOf Properties_ArrayValueChanged

	End Sub

	Public Overrides Function GetXmlDocument() As Xml.XmlDocument
		Dim loAssembly As Reflection.Assembly = GetType(Analysis).Assembly
		Dim loDocument As Xml.XmlDocument = New Xml.XmlDocument

		' The resource name resolves to "ZaldaTix.Common.AnalysisPG.xml".
		Using loStream As IO.Stream = loAssembly.GetManifestResourceStream($"ZaldaTix.Common.{Filename}")
			Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings)
				loDocument.Load(loReader)
			End Using
		End Using
		Return loDocument
	End Function
	''' <summary>
	''' An existing selection for the pair is returned as is, while a new one starts on the file's
	''' default section; the filter template is applied in both cases.
	''' </summary>
	Public Overloads Function AddSelection(ByVal asFileKey As String, ByVal asProfileKey As String) As SelectedProfile

		If SelectedProfiles.Contains(asFileKey, asProfileKey) Then
			AddSelection = SelectedProfiles.GetItem(asFileKey, asProfileKey)
		Else
			AddSelection = SelectedProfiles.Add(asFileKey, asProfileKey)
			AddSelection.SectionKey.SetValue(Files(asFileKey).DefaultSectionKey.GetValue)

		End If

		ApplyFilterTemplate(AddSelection)

	End Function
	''' <summary>
	''' Adds every profile whose Type equals the given channel; pairs already selected fall back to
	''' the existing selection through the single-pair overload.
	''' </summary>
	Public Overloads Sub AddSelection(ByVal aiProfileLocation As Profiles.eChannelType, ByVal aoFiles As IEnumerable(Of Profiles.DataFile))

		For Each loFile As Profiles.DataFile In aoFiles
			For Each loProfile As LORDATIX.Profiles.Profile In loFile.Profiles
				If loProfile.Type.GetValue = aiProfileLocation Then
					AddSelection(loFile.Key.GetValue, loProfile.Key)
				End If
			Next
		Next

	End Sub
	Public Overloads Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of Profiles.DataFile))

		For Each loFile As Profiles.DataFile In aoFiles
			For Each loProfile As LORDATIX.Profiles.Profile In loFile.Profiles
				AddSelection(loFile.Key.GetValue, loProfile.Key)
			Next
		Next

	End Sub
	''' <summary>
	''' Returns False when the basis section yields no whole segment or CreateSegmentLocations
	''' throws, or when any profile fails. Profiles after a failing one are not analyzed, but
	''' Results keeps those finished before it.
	''' </summary>
	Public Function Analyze(ByVal abUsingMileposts As Boolean) As Boolean

		Dim lbSuccess As Boolean

		mbAnalyzed = False
		Results.Clear()

		Dim loExpandedSelection As ExpandedSelection = SelectedProfiles.BasisSelection.Expand(Files.AsReadOnlyDictionary)
		' Must run before the loop because it also fills miCroppedSegmentIndexes, which each
		' Filter reads through CroppedSegmentIndexes; the returned locations are used here only
		' for their count.
		Dim laoSegmentLocations() As Double = CreateSegmentLocations(loExpandedSelection, abUsingMileposts)
		Dim loDefectTemplate As NativeMethods.FortranDefectTemplate

		If laoSegmentLocations.Length > 0 Then

			loDefectTemplate = CreateDefectTemplate()

			' Sorting first fixes both the order results are produced in and which selection is
			' SelectedProfiles(0) below.
			SelectedProfiles.Sort(Files.AsReadOnlyDictionary)

			For Each loSelection As SelectedProfile In SelectedProfiles
				' Every profile receives the basis section's start index, not that of its own
				' section.
				lbSuccess = AnalyzeProfile(loSelection, loDefectTemplate, loExpandedSelection.Section.StartIndex)
				If Not lbSuccess Then Exit For
			Next

			mbAnalyzed = lbSuccess

			If mbAnalyzed Then
				' The first sorted selection becomes the scallop display selection.
				ScallopsSelectionKey.SetValue(SelectedProfiles(0).Key)
			End If

		End If

		Return mbAnalyzed
	End Function
	''' <summary>
	''' Elevations are read in inches for the selection's own section. With no wavelength filter the
	''' whole array is used; otherwise the filter's uncropped output and the index range it reports.
	''' A failing wavelength filter returns False without logging, while a failing Filter logs its
	''' FortranEvent to the workspace event log.
	''' </summary>
	Private Function AnalyzeProfile(ByVal aSelection As SelectedProfile, ByVal aDefectTemplate As NativeMethods.FortranDefectTemplate, ByVal aBasisStartIndex As Integer) As Boolean

		Dim loExpandedSelection As ExpandedSelection = aSelection.Expand(Files.AsReadOnlyDictionary)
		Dim laSample() As Single = loExpandedSelection.File.GetElevationArray(aSelection.ProfileKey.GetValue, aSelection.SectionKey.GetValue, Units.eUnit.In)
		Dim lfSampleInterval As Single = loExpandedSelection.File.SampleInterval.GetValue(Units.eUnit.In)
		Dim liFilterStartIndex As Integer
		Dim liFilterStopIndex As Integer
		Dim loFilterResults As WavelengthFilterResults
		Dim lbFailure As Boolean

		If aSelection.WavelengthFilterInputs.FilterType.GetValue = eWavelengthFilterType.None Then
			liFilterStartIndex = 0
			liFilterStopIndex = laSample.Length - 1
		Else

			loFilterResults = (New Filters.WavelengthFilter(aSelection.WavelengthFilterInputs) With {
				.OutputType = Filters.eFilterOutputType.Uncropped
			}).RunFilter(lfSampleInterval, laSample)
			If loFilterResults.Success Then
				laSample = loFilterResults.UncroppedValues.GetValues
				liFilterStartIndex = loFilterResults.UncroppedStartIndex.GetValue
				liFilterStopIndex = loFilterResults.UncroppedStopIndex.GetValue
			Else
				lbFailure = True
			End If
		End If

		If Not lbFailure Then
			Dim loFilter As New Filter With {
				.DefectTemplate = aDefectTemplate,
				.CroppedSegmentIndexes = CroppedSegmentIndexes,
				.SampleInterval = lfSampleInterval,
				.StartLocationIndex = aBasisStartIndex,
				.WheelOffsets = WheelOffsets.GetValues(Units.eUnit.In)
			}

			Dim loResult As New Result()
			' On success each defect height is set to two decimals and the result takes the
			' analysis unit system before being stored under the selection key.
			If loFilter.RunFilter(laSample, liFilterStartIndex, liFilterStopIndex, loResult) Then
				For Each loDefectStat As DefectStat In loResult.DefectStats
					DirectCast(loDefectStat.Height, LORDATIX.Properties.IPropertyNumeric).NumberDecimalDigits = 2
				Next
				loResult.SetUnitSystem(Me.UsingMetric)
				' Dictionary.Add throws on a key already present, so this relies on selection keys
				' being distinct within one run; Analyze clears Results beforehand.
				Results.Add(aSelection.Key, loResult)
			Else
				Workspace.EventLog.AddError(loResult.FortranEvent.Source, "", "", loResult.FortranEvent.Type, loResult.FortranEvent.Description, "")
				lbFailure = True
			End If
		End If

		Return Not lbFailure
	End Function
	''' <summary>
	''' Fills the structure in the units the template takes: band, minimum height and rounding in
	''' mils, minimum width in inches. Chord length and cutoff height are fixed values, not
	''' settings.
	''' </summary>
	Private Function CreateDefectTemplate() As NativeMethods.FortranDefectTemplate
		CreateDefectTemplate.BlankingBand = BlankingBand.GetValue(Units.eUnit.Mil)
		CreateDefectTemplate.BumpChordLength = 7.62F
		CreateDefectTemplate.BumpCutoffHeight = 10.16F
		CreateDefectTemplate.MinScallopHeight = MinScallopHeight.GetValue(Units.eUnit.Mil)
		CreateDefectTemplate.MinScallopWidth = MinScallopWidth.GetValue(Units.eUnit.In)
		CreateDefectTemplate.ScallopRounding = ScallopRoundingIncrement.GetValue(Units.eUnit.Mil)

	End Function
	''' <summary>
	''' Splits the basis section into whole segments of SegmentLength, dropping any remainder, and
	''' returns each segment end location in inches.
	''' </summary>
	Private Function CreateSegmentLocations(ByVal aExpansion As ExpandedSelection, ByVal aUsingMileposts As Boolean) As Double()

		Dim ldSectionLength As Double
		Dim ladSegmentLocations() As Double
		Dim ldStartLocation As Double
		Dim lfSampleInterval As Single
		Dim liSegmentIndex As Integer

		Try
			ldSectionLength = aExpansion.File.Distance.GetValue(aExpansion.Section.StopIndex, Units.eUnit.In) - aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, Units.eUnit.In)

			' Example: a section spanning 15000 in with SegmentLength 528 ft = 6336 in gives
			' Floor(15000 / 6336) = 2 segments; the leftover 2328 in is ignored, and a section
			' shorter than one segment yields an empty array.
			ldSectionLength = Math.Floor(ldSectionLength / SegmentLength.GetValue(Units.eUnit.In))

			ReDim ladSegmentLocations(0 To CInt(ldSectionLength) - 1)

			' The variable is reused from here on to hold the segment length in inches.
			ldSectionLength = SegmentLength.GetValue(Units.eUnit.In)

			' With mileposts each end is the start milepost plus or minus k segment lengths,
			' subtracting when the profiler travelled in reverse; by distance it is always added.
			' From a start of 1000 in, two segments end at 7336 and 13672 forward, or at -5336 and
			' -11672 in reverse.
			If aUsingMileposts Then
				For liIndex As Integer = 1 To ladSegmentLocations.Length
					ladSegmentLocations(liIndex - 1) = aExpansion.File.Mileposts.GetValue(aExpansion.Section.StartIndex, Units.eUnit.In)
					If aExpansion.File.ProfilerDirection = Profiles.eDirectionOfTravel.Forward Then
						ladSegmentLocations(liIndex - 1) += (liIndex * ldSectionLength)
					Else
						ladSegmentLocations(liIndex - 1) -= (liIndex * ldSectionLength)
					End If
				Next
			Else
				For liIndex As Integer = 1 To ladSegmentLocations.Length
					ladSegmentLocations(liIndex - 1) = aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, Units.eUnit.In)
					ladSegmentLocations(liIndex - 1) += liIndex * ldSectionLength
				Next
			End If

			If aUsingMileposts Then
				ldStartLocation = aExpansion.File.Mileposts.GetValue(aExpansion.Section.StartIndex, Units.eUnit.In)
			Else
				ldStartLocation = aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, Units.eUnit.In)
			End If

			ReDim miCroppedSegmentIndexes(0 To ladSegmentLocations.Length - 1)

			lfSampleInterval = aExpansion.File.SampleInterval.GetValue(Units.eUnit.In)

			' Abs turns reverse travel into positive offsets: with a 3 in sample interval, ends
			' 6336 and 12672 in from the start become sample indexes 2112 and 4224; CInt rounds to
			' the nearest integer.
			For liSegmentIndex = 0 To ladSegmentLocations.Length - 1
				miCroppedSegmentIndexes(liSegmentIndex) = CInt(Math.Abs(ladSegmentLocations(liSegmentIndex) - ldStartLocation) / lfSampleInterval)
			Next

		Catch ex As Exception
			' Any exception, such as the overflow from a zero SegmentLength in CInt, yields an
			' empty array, which Analyze treats as nothing to analyze.
			ReDim ladSegmentLocations(-1)
		End Try


		Return ladSegmentLocations
	End Function
	''' <summary>
	''' Resets everything Analyze produces, then notifies both StateChanged listeners and the base
	''' class change notification.
	''' </summary>
	Public Overloads Sub ClearResults()

		mbAnalyzed = False
		Results.Clear()
		ScallopsSelectionKey.SetValue("")
		miCroppedSegmentIndexes = Nothing

		RaiseEvent StateChanged()
		MyBase.OnChanged()

	End Sub
	''' <summary>
	''' UpdateTemplate runs first so an older node is upgraded in place before properties are read
	''' from it; selections come last because they resolve against Files.
	''' </summary>
	Public Overrides Sub LoadFromFile(ByVal aoNode As Xml.XmlNode)

		UpdateTemplate(aoNode)
		LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)
		SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)

	End Sub
	''' <summary>
	''' Reads settings from the older node layout, where each property is found by its numeric ID
	''' there; events stay off meanwhile so the many SetValue calls do not each clear results.
	''' </summary>
	Public Overrides Function LoadFromPV2(ByVal aoNode As Xml.XmlNode) As Boolean

		Properties.AllowEvents = False

		ImportPV2Property(aoNode, 1, BlankingBand)
		ImportPV2Property(aoNode, 2, MinScallopWidth)
		ImportPV2Property(aoNode, 3, MinScallopHeight)
		ImportPV2Property(aoNode, 4, ScallopRoundingIncrement)
		ImportPV2Property(aoNode, 6, WheelOffsets)
		' The wheel count is derived as twice the number of offsets, so 6 offsets give 12.
		WheelCount.SetValue(DirectCast(WheelOffsets, Properties.IPropertyNumericArray).Length * 2)
		UseRoundedPI.SetValue(Not CBool(aoNode.SelectSingleNode("Property[@iID=15]/vValue").InnerText)) 'WasUsingRawPI is used in this version so return the opposite value
		Dim lsValue As String
		Dim loNode As Xml.XmlNode

		' Segment length comes from the first ArrayElement of property 7 when present, and its
		' unit is applied only if the property carries units.
		loNode = aoNode.SelectSingleNode("Property[@iID=7]")
		If loNode.SelectSingleNode("ArrayElement") IsNot Nothing Then
			SegmentLength.SetValue(CSng(loNode.SelectSingleNode("ArrayElement").InnerText))
		End If
		If CType(SegmentLength, Properties.IProperty).HasUnits Then
			SegmentLength.SetUnit(CInt(loNode.SelectSingleNode("iUnit").InnerText), False)
		End If
		loNode = Nothing
		ImportPV2Property(aoNode, 10, ScallopsView)
		lsValue = aoNode.SelectSingleNode("Property[@iID=14]/vValue").InnerText

		If SelectedProfiles IsNot Nothing Then
			If Not Workspace.AnalysisTemplates.ContainsKey(lsValue) Then
				lsValue = ""
			End If
		Else
			lsValue = ""
		End If

		If Me.TemplateKey.Length = 0 Then
		End If

		Properties.AllowEvents = True
		Return True

	End Function
	''' <summary>
	''' A Nothing template is ignored. Otherwise settings and filter inputs come from the template
	''' and are reapplied to every existing selection, after which results are cleared and the given
	''' unit system is set.
	''' </summary>
	Public Overrides Sub LoadFromTemplate(ByVal aTemplate As AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)

		If aTemplate IsNot Nothing Then
			LORDATIX.Properties.XMLReader.LoadData(Properties, aTemplate.AnalysisNode)
			FilterTemplate.Read(aTemplate.FilterInputs)

			For Each loSelection As SelectedProfile In SelectedProfiles
				ApplyFilterTemplate(loSelection)
			Next

			ClearResults()
			SetUnitSystem(aoUnitInfo)

		End If

	End Sub
	''' <summary>
	''' Filter inputs go to a WavelengthFilterInputs node under aoNode's parent, which must already
	''' exist; saving as a template leaves the selections out.
	''' </summary>
	Public Overrides Sub Save(ByVal aoNode As Xml.XmlNode, ByVal abAsTemplate As boolean)

		LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)
		FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"))
		If Not abAsTemplate Then
			SelectedProfiles.Save(aoNode)
		End If

	End Sub
	''' <summary>
	''' Results hold their own units, so each is switched along with the base properties.
	''' </summary>
	Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As UnitInformation)

		MyBase.SetUnitSystem(aoUnitInfo)

		For Each loResult As Result In Results.Values
			loResult.SetUnitSystem(aoUnitInfo.UsingMetric)
		Next

	End Sub
	''' <summary>
	''' Upgrades a saved properties node in place to version 3 and returns True when it changed it.
	''' Version 1 gets both data-type changes, version 2 only the second; version 3 falls through
	''' and returns False, and anything newer returns False unchanged.
	''' </summary>
	Friend Shared Function UpdateTemplate(ByVal aoPropertiesNode As Xml.XmlNode) As Boolean

		' The Version attribute must be present and numeric, or CInt throws.
		Dim liVersion As Integer = CInt(aoPropertiesNode.SelectSingleNode("@Version").InnerText)

		If liVersion > 3 Then
			Return False
		End If

		If liVersion < 2 Then
			aoPropertiesNode.SelectSingleNode("Property[@ID=13]/@DataType").InnerText = "1"
		End If

		If liVersion < 3 Then
			aoPropertiesNode.SelectSingleNode("Property[@ID=10]/@DataType").InnerText = "8"
			aoPropertiesNode.SelectSingleNode("@Version").InnerText = 3.ToString(Globalization.CultureInfo.InvariantCulture)

			Return True
		End If
	End Function
	''' <summary>
	''' Checks in order and stops at the first kind of failure: a selection exists, a basis
	''' selection exists, each selection's filters are valid, then every selection's section must be
	''' longer than one segment.
	''' </summary>
	Public Overrides Function Validate() As Boolean

		Dim lbValid As Boolean

		ValidationMessages.Clear()

		If SelectedProfiles.Count = 0 Then
			AddValidationMessage(Languages.Strings.ValidationSelectProfile)
		Else
			lbValid = True
		End If

		If lbValid Then
			lbValid = (SelectedProfiles.BasisSelection IsNot Nothing)
			If Not lbValid Then
				AddValidationMessage(Languages.Strings.CCVSelectBasis)
			End If
		End If

		If lbValid Then lbValid = ValidateSelectionsFilters()

		If lbValid Then
			Dim lfSegmentLength = SegmentLength.GetValue(Units.eUnit.In)

			For Each loSelection As SelectedProfile In SelectedProfiles
				Dim loExpandedSelection As ExpandedSelection = loSelection.Expand(Files.AsReadOnlyDictionary)

				' Section length is sample count times interval: 2000 samples at 3 in give 6000
				' in, not more than a 6336 in segment, so validation fails.
				If (loExpandedSelection.Section.StopIndex - loExpandedSelection.Section.StartIndex + 1) * loExpandedSelection.File.SampleInterval.GetValue(Units.eUnit.In) <= lfSegmentLength Then
					lbValid = False
					AddValidationMessage(Languages.Strings.BaselengthTooLong)
					Exit For
				End If
			Next
		End If

		Return lbValid
	End Function

End Class
End Namespace

' Runs a profile analysis on the section of one selected profile and simulates grinding on that
' section. A wavelength comparison filter and a threshold Filter run over the section's elevations
' to fill BeforeGrindingResults. Grinding strategies can come from the template, a blanket grind
' or a MustGrindFilter recommendation. Each strategy carries a file key, and one strategy is
' selected at a time. Grind runs a simulation whose changed elevations pass through the same
' pipeline into AfterGrindingResults. Handlers on the files, selections, properties and strategy
' collection clear stale results when their inputs change. Analyzed, Ground, CanAnalyze and
' CanGrind hold the state that gates each step.
Imports ZaldaTix.Common.Analyses.Grinding
Imports LORDATIX
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Collections.Specialized
Imports System.Reflection
Imports ZaldaTix.Common.Filters
Imports ZaldaTix.Common.Analyses.OWL

Namespace Analyses.OWL
''' <summary>
''' A class implementing IAnalysis used for doing Optical Wavelength profile analysis
''' </summary>
Public NotInheritable Class Analysis
    Inherits IAnalysis
#Region "Enums"
    ''' <summary>
    ''' IDs given to each property object; Properties_ValueChanged receives the raw ID and casts it
    ''' back to this enum to decide whether results have gone stale.
    ''' </summary>
    Private Enum eProperty As Integer
        TemplateKey = 1
        UseBridgingFilter = 3
        ShowComparison = 4
        SiteType = 5
        SelectedView = 6
        GrindingStrategyKey = 7
    End Enum
#End Region

#Region "Declarations"
    Private _TemplateKey As LORDATIX.Properties.TGString
    Private _Filename As String
    ''' <summary>
    ''' Settings copied into every strategy that AddNewStrategy creates; Save always writes it out
    ''' and, when saving a template, first refreshes it from the selected strategy.
    ''' </summary>
    Private _TemplateStrategy As GrindingStrategy


    Private _GrindingStrategyKey As LORDATIX.Properties.TGString
    Private _UseBridgingFilter As LORDATIX.Properties.TGBoolean
    Private _ShowComparison As LORDATIX.Properties.TGBoolean
    ''' <summary>
    ''' Inputs for the wavelength filter that produces each ComparisonProfile; when ShowComparison
    ''' is off, a copy set to pass-through is used, so this object keeps the user's filter type.
    ''' </summary>
    Private _ComparisonFilter As WavelengthFilterInputs

    Private _SelectedView As ViewType
    Private _SiteType As SiteType
    Private _SiteThresholds As SiteThresholds

    Private _GrindingStrategies As GrindingStrategyCollection
    ''' <summary>
    ''' EnforceSelectedStrategy keeps this pointing at a strategy in the collection whose FileKey
    ''' matches the first selection.
    ''' </summary>
    Private _SelectedGrindingStrategy As GrindingStrategy
    ''' <summary>
    ''' True only after AnalyzeBeforeGrinding succeeds; ClearBGAnalysis and the start of each new
    ''' analysis reset it.
    ''' </summary>
    Private _Analyzed As Boolean
    Private _BeforeGrindingResults As Results
    Private _AfterGrindingResults As Results
    ''' <summary>
    ''' True only after a grind and its follow-up analysis both succeed.
    ''' </summary>
    Private _Ground As Boolean
    Private _canAnalyze As Boolean
    Private _canGrind As Boolean
    ''' <summary>
    ''' Elevations produced by the grinding simulation; after a clear or a failed grind it is an
    ''' empty array, not Nothing.
    ''' </summary>
    Private _AfterGrindingProfile As Single()

    ''' <summary>
    ''' Raised only by ClearBGAnalysis.
    ''' </summary>
    Public Event StateChanged()
#End Region

#Region "Methods"
#Region "Event Handling Methods"
    ''' <summary>
    ''' Any change clears existing results. An invalid selection also blocks analysis.
    ''' </summary>
    Private Sub SelectedProfiles_PropertyChanged(ByVal sender As SelectedProfile, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Validation runs before the clears so its messages describe the new selection, and
        ' CanAnalyze is set last, after both result sets are gone.
        Dim lbValid As Boolean = Validate()
        ClearBGAnalysis()
        ClearAGAnalysis()
        CanAnalyze = lbValid
    End Sub 'SelectedProfiles_PropertyChanged

    Private Sub SelectedProfiles_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        ' Unlike a property change, a valid collection change keeps existing results; only an
        ' invalid one clears them.
        If Validate() Then
            CanAnalyze = True
        Else
            ClearBGAnalysis()
            ClearAGAnalysis()
            CanAnalyze = False
        End If
    End Sub 'SelectedProfiles_CollectionChanged

    Private Sub Properties_ValueChanged(ByVal aiID As Integer)
        ' Only the three listed IDs invalidate results. TemplateKey, SelectedView and
        ' GrindingStrategyKey changes leave them in place; the SelectedGrindingStrategy setter
        ' clears after-grinding state by itself.
        Select Case CType(aiID, eProperty)
            Case eProperty.TemplateKey
            Case eProperty.UseBridgingFilter, eProperty.ShowComparison, eProperty.SiteType
                ClearBGAnalysis()
                ClearAGAnalysis()
        End Select
    End Sub 'Properties_ValueChanged

    Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
        ' Only selections of the removed file are dropped; removals of other files are ignored.
        If Me.SelectedProfiles.ContainsFile(asFileKey) Then
            Me.SelectedProfiles.RemoveByFile(asFileKey)
        End If
    End Sub 'Files_FileRemoved

    Private Sub Files_FileDataChanged(ByVal asFileKey As String)
        If Me.SelectedProfiles.ContainsFile(asFileKey) Then
            ClearBGAnalysis()
            ClearAGAnalysis()
        End If
    End Sub 'Files_FileDataChanged

    Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
        ' Matches on file key and section key together, so data changes in other sections of the
        ' same file leave results in place.
        If Me.SelectedProfiles.Any(Function(item As ZaldaTix.Common.SelectedProfile) (item.FileKey.GetValue = asFileKey) AndAlso (item.SectionKey.GetValue = asSectionKey)) Then
            ClearBGAnalysis()
            ClearAGAnalysis()
        End If
    End Sub 'Files_SectionDataChanged

    Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As LORDATIX.Profiles.eSectionType)
        Dim lbDataRemoved As Boolean = False
        ' A selection on the removed section is not dropped. It is moved to the file's
        ' TotalSectionKey, so the profile stays selected and only its section changes.
        For Each loSelection As ZaldaTix.Common.SelectedProfile In Me.SelectedProfiles
            If (loSelection.FileKey.GetValue = asFileKey) AndAlso _
            (loSelection.SectionKey.GetValue = asSectionKey) Then
                loSelection.SectionKey.SetValue(Me.Files(loSelection.FileKey.GetValue).Sections.TotalSectionKey)
                lbDataRemoved = True
            End If
        Next loSelection
        If lbDataRemoved Then
            ClearBGAnalysis()
            ClearAGAnalysis()
        End If
    End Sub 'Files_SectionRemoved

    Private Sub GrindingStrategies_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Only removals matter here, since the removed strategy may have been the selected one. A
        ' valid selection is re-established before the change is signalled, and additions and
        ' other actions are ignored.
        If e.Action = NotifyCollectionChangedAction.Remove Then
            EnforceSelectedStrategy()
            OnChanged()
        End If
    End Sub 'GrindingStrategies_CollectionChanged: Resets the selected strategy when a removal occurs

    Private Sub GrindingStrategies_PropertyChanged(ByVal sender As GrindingStrategy, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        OnChanged()
    End Sub 'GrindingStrategies_PropertyChanged: Signals changes for the entire local object model (in this class and its root objects) when any sub object changes
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Each property is created with its eProperty ID and added to Properties, which LoadFromFile
    ''' and Save pass to the XML reader and writer. Handlers are attached only after every member
    ''' has been created.
    ''' </summary>
    Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
        MyBase.New(abUsingMetric, aoFiles)
        AnalysisType.SetValue(eAnalysisType.OWL)
        ' GetXmlDocument builds the embedded resource name from this value.
        _Filename = "AnalysisOWL.xml"

        _TemplateKey = New LORDATIX.Properties.TGString(eProperty.TemplateKey, "TemplateKey")
        Properties.Add(_TemplateKey)

        _ShowComparison = New LORDATIX.Properties.TGBoolean(eProperty.ShowComparison, "ShowComparison")
        Properties.Add(_ShowComparison)

        _UseBridgingFilter = New LORDATIX.Properties.TGBoolean(eProperty.UseBridgingFilter, "UseBridgingFilter")
        Properties.Add(_UseBridgingFilter)

        _SiteType = New SiteType(eProperty.SiteType)
        Me.Properties.Add(Me.SiteType)

        _SelectedView = New ViewType(eProperty.SelectedView)
        Properties.Add(SelectedView)

        _GrindingStrategyKey = New LORDATIX.Properties.TGString(eProperty.GrindingStrategyKey, "GrindingStrategyKey")
        Properties.Add(GrindingStrategyKey)

        _ComparisonFilter = New WavelengthFilterInputs

        ' Built with the unit system current at construction; SetUnitSystem updates it later.
        _SiteThresholds = New SiteThresholds(UsingMetric)
        _GrindingStrategies = New GrindingStrategyCollection
        _TemplateStrategy = New GrindingStrategy()

        ' aoFiles may be Nothing; file events are then not watched, and only the property,
        ' selection and strategy handlers are attached.
        If aoFiles IsNot Nothing Then
            AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
            AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
            AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
            AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
        End If
        AddHandler GrindingStrategies.CollectionChanged, AddressOf GrindingStrategies_CollectionChanged
        AddHandler GrindingStrategies.PropertyChanged, AddressOf GrindingStrategies_PropertyChanged
        AddHandler Properties.ValueChanged, AddressOf Properties_ValueChanged
        AddHandler SelectedProfiles.CollectionChanged, AddressOf SelectedProfiles_CollectionChanged
        AddHandler SelectedProfiles.PropertyChanged, AddressOf SelectedProfiles_PropertyChanged
    End Sub
#End Region

#Region "Public Methods"
    Public Overrides Function GetXmlDocument() As System.Xml.XmlDocument
        Dim loAsm As Assembly = GetType(Analysis).Assembly
        Dim loXMLDoc As New Xml.XmlDocument
        ' The resource name is "ZaldaTix.Common." followed by Filename, for example
        ' "ZaldaTix.Common.AnalysisOWL.xml". If no such resource exists, the stream is Nothing and
        ' XmlReader.Create throws.
        Using loStream As Stream = loAsm.GetManifestResourceStream(String.Format("ZaldaTix.Common.{0}", Filename))
            Using loReader As Xml.XmlReader = Xml.XmlReader.Create(loStream, New Xml.XmlReaderSettings)
                loXMLDoc.Load(loReader)
            End Using
        End Using
        Return loXMLDoc
    End Function

    Public Sub AddSelection(aFileKey As String, aProfileKey As String)
        ' The new selection starts on the file's default section; aFileKey must exist in Files.
        Dim lsSection As String = Me.Files(aFileKey).DefaultSectionKey.GetValue
        Me.SelectedProfiles.Add(aFileKey, aProfileKey, lsSection)
    End Sub


    ''' <summary>
    ''' Uses only the first selection, so it needs at least one, and Validate demands exactly one.
    ''' Results are replaced before the comparison runs, so a failure leaves a partly filled
    ''' BeforeGrindingResults while Analyzed stays False.
    ''' </summary>
    Public Function AnalyzeBeforeGrinding() As Boolean
        Dim lbOK As Boolean
        Dim loSel As ZaldaTix.Common.SelectedProfile = Me.SelectedProfiles(0)
        Dim loData As ExpandedSelection = loSel.Expand(Files.AsReadOnlyDictionary)

        Analyzed = False
        BeforeGrindingResults = New Results
        lbOK = AnalyzeComparisonBG()

        If lbOK Then
            Dim loFilter As New Filter
            ' The interval in meters and the thresholds in MetersPerKM are passed as plain
            ' numbers, so the filter sees the same values whatever unit system is on display.
            loFilter.SampleInterval = loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            loFilter.LocationOffset = loData.Section.StartIndex
            ' Thresholds are looked up for the current SiteType; CreateRecommendedStrategy uses
            ' the same upper value as its threshold.
            loFilter.LowerThreshold = SiteThresholds.Lower(SiteType.GetValue).GetValue(LORDATIX.Units.eUnit.MetersPerKM)
            loFilter.UpperThreshold = SiteThresholds.Upper(SiteType.GetValue).GetValue(LORDATIX.Units.eUnit.MetersPerKM)
            loFilter.UseBridgingFilter = UseBridgingFilter.GetValue
            loFilter.ShroudingDistance = 60.0F
            ' The selected profile's stored elevations are filtered here; AnalyzeAfterGrinding
            ' runs identical settings on AfterGrindingProfile instead, which keeps the two result
            ' sets comparable.
            lbOK = loFilter.RunFilter(loData.File.GetElevationArray(loSel.ProfileKey.GetValue, loData.Section.Key, LORDATIX.Units.eUnit.Meters), BeforeGrindingResults)
        End If

        If lbOK Then
            ' A strategy is chosen only after success, which ties SelectedGrindingStrategy to the
            ' file just analyzed; its setter also clears any after-grinding state.
            EnforceSelectedStrategy()
            BeforeGrindingResults.SetUnitSystem(UnitInfo)
            Analyzed = True
        End If
        Return lbOK
    End Function

    ''' <summary>
    ''' Expects AfterGrindingProfile to have been filled by Grind. Ground is reset first and set
    ''' again only when both filters succeed.
    ''' </summary>
    Public Function AnalyzeAfterGrinding() As Boolean
        Dim lbOK As Boolean
        Dim loSel As ZaldaTix.Common.SelectedProfile = Me.SelectedProfiles(0)
        Dim loData As ExpandedSelection = loSel.Expand(Files.AsReadOnlyDictionary)

        Ground = False
        AfterGrindingResults = New Results
        lbOK = AnalyzeComparisonAG()

        If lbOK Then
            Dim loFilter As New Filter
            loFilter.SampleInterval = loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            loFilter.LocationOffset = loData.Section.StartIndex
            loFilter.LowerThreshold = SiteThresholds.Lower(SiteType.GetValue).GetValue(LORDATIX.Units.eUnit.MetersPerKM)
            loFilter.UpperThreshold = SiteThresholds.Upper(SiteType.GetValue).GetValue(LORDATIX.Units.eUnit.MetersPerKM)
            loFilter.UseBridgingFilter = UseBridgingFilter.GetValue
            loFilter.ShroudingDistance = 60.0F
            lbOK = loFilter.RunFilter(AfterGrindingProfile, AfterGrindingResults)
        End If

        If lbOK Then
            AfterGrindingResults.SetUnitSystem(UnitInfo)
            Ground = True
        End If
        Return lbOK

    End Function

    ''' <summary>
    ''' Writes into BeforeGrindingResults, so the caller must create that object first.
    ''' </summary>
    Private Function AnalyzeComparisonBG() As Boolean
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(Me.Files.AsReadOnlyDictionary)
        Dim liSectionStartIndex As Int32 = loData.Section.StartIndex
        Dim lfElevations As Single() = loData.File.GetElevationArray(Me.SelectedProfiles(0).ProfileKey.GetValue, loData.Section.Key, LORDATIX.Units.eUnit.Meters)

        ' First, ensure we create a filter that is able to reach the output type that we need. In this case, we want the filtered
        ' profile, and we don't care about the other posible outputs. So, we will copy the filter inputs here so that the filter type
        ' can be forced to pass the filtered profile through (if needed).
        Dim loFilter As WavelengthFilter
        If ShowComparison.GetValue() Then
            loFilter = New WavelengthFilter(ComparisonFilter)
        Else
            Dim loTmp As New WavelengthFilterInputs()
            loTmp.CopyFrom(ComparisonFilter)
            ' OK, now set the filter type to be pass-through
            loTmp.FilterType.SetValue(eWavelengthFilterType.None)
            loFilter = New WavelengthFilter(loTmp)
        End If
        ' Whatever filter type was chosen, only the elevation output is requested.
        loFilter.OutputType = eFilterOutputType.Elevation
        BeforeGrindingResults.ComparisonProfile = loFilter.RunFilter(loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters), lfElevations)
        If BeforeGrindingResults.ComparisonProfile.Success Then
            ' The section start index is recorded only on success, so a failed run leaves both
            ' index lists unchanged.
            BeforeGrindingResults.ComparisonProfile.UncroppedStartIndex.Add(liSectionStartIndex)
            BeforeGrindingResults.ComparisonProfile.UncroppedStopIndex.Add(liSectionStartIndex)
        End If
        Return BeforeGrindingResults.ComparisonProfile.Success
    End Function

    ''' <summary>
    ''' Same steps as AnalyzeComparisonBG, but it filters AfterGrindingProfile rather than reading
    ''' elevations from the file, and it writes into AfterGrindingResults, which must already exist.
    ''' </summary>
    Friend Function AnalyzeComparisonAG() As Boolean
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(Me.Files.AsReadOnlyDictionary)
        Dim liSectionStartIndex As Int32 = loData.Section.StartIndex
        Dim loFilter As WavelengthFilter

        If ShowComparison.GetValue() Then
            loFilter = New WavelengthFilter(ComparisonFilter)
        Else
            Dim loTmp As New WavelengthFilterInputs()
            loTmp.CopyFrom(ComparisonFilter)
            loTmp.FilterType.SetValue(eWavelengthFilterType.None)
            loFilter = New WavelengthFilter(loTmp)
        End If

        loFilter.OutputType = eFilterOutputType.Elevation
        AfterGrindingResults.ComparisonProfile = loFilter.RunFilter(loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters), AfterGrindingProfile)
        If AfterGrindingResults.ComparisonProfile.Success Then
            AfterGrindingResults.ComparisonProfile.UncroppedStartIndex.Add(liSectionStartIndex)
            AfterGrindingResults.ComparisonProfile.UncroppedStopIndex.Add(liSectionStartIndex)
        End If
        Return AfterGrindingResults.ComparisonProfile.Success
    End Function

    ''' <summary>
    ''' Only this clear raises StateChanged and OnChanged. ClearAGAnalysis raises neither, so the
    ''' handlers call this one alongside it to notify listeners.
    ''' </summary>
    Public Sub ClearBGAnalysis()
        BeforeGrindingResults = Nothing
        Analyzed = False
        RaiseEvent StateChanged()
        OnChanged()
    End Sub

    Public Sub ClearAGAnalysis()
        ' Uses an empty array rather than Nothing, so code that reads the profile's Length does
        ' not meet a null.
        AfterGrindingProfile = Array.Empty(Of Single)()
        AfterGrindingResults = Nothing
        Ground = False
    End Sub

    ''' <summary>
    ''' Replaces all locations of the selected strategy with one enabled forward location with a
    ''' single pass over the whole section. For example, a section with StartIndex 200 and StopIndex
    ''' 1199 gives one location from 200 to 1199. It does nothing without a selection, and it
    ''' expects a strategy to be selected.
    ''' </summary>
    Public Sub ApplyBlanketGrind(aFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.DataFile), aUnits As UnitInformation)
        ' The count is used as a Boolean, so any nonzero count passes.
        If Me.SelectedProfiles.Count Then
            Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(aFiles)
            Dim loGLoc As New GrindingLocation
            loGLoc.Direction.SetValue(eGrindingDirection.Forward)
            loGLoc.Enabled.SetValue(True)
            loGLoc.Passes.SetValue(1)
            loGLoc.StartIndex.SetValue(loData.Section.StartIndex)
            loGLoc.StopIndex.SetValue(loData.Section.StopIndex)
            Me.SelectedGrindingStrategy.GrindingLocations.Clear()
            Me.SelectedGrindingStrategy.GrindingLocations.Add(loGLoc)
            ' Units are applied after the location joins the collection; then total ground and
            ' segment routes are rebuilt from the file.
            loGLoc.SetUnits(aUnits)
            SelectedGrindingStrategy.UpdateTotalGround(loData.File)
            Common.Globals.CreateSegmentRoutes(loData.File, SelectedGrindingStrategy.GrindingLocations.AsEnumerable())
        End If

    End Sub

    ''' <summary>
    ''' Reads the left and right channels of the first selection's section in meters, whichever
    ''' profile is selected, and passes them to the private overload.
    ''' </summary>
    Public Function CreateRecommendedStrategy(aFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.DataFile), _
                                              aUnits As UnitInformation) As Boolean
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(aFiles)
        Dim lfLeft() As Single = loData.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, loData.Section.Key, LORDATIX.Units.eUnit.Meters)
        Dim lfRight() As Single = loData.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, loData.Section.Key, LORDATIX.Units.eUnit.Meters)
        Return CreateRecommendedStrategy(loData, lfLeft, lfRight, aUnits)
    End Function

    ''' <summary>
    ''' Fills a MustGrindFilter from the selected strategy's grinder and options and gets one grind
    ''' status per sample. On success it turns those statuses into the strategy's grinding
    ''' locations. The locations are cleared even when the filter fails, which leaves the strategy
    ''' empty.
    ''' </summary>
    Private Function CreateRecommendedStrategy(aExpansion As Common.ExpandedSelection, aLeftElevation() As Single, _
                                              aRightElevation() As Single, aUnits As UnitInformation) As Boolean
        Dim lbOK As Boolean
        Dim lfEdgeProtection As Single
        Dim leGrindStatus() As eGrindStatus
        Dim loMustGrindFilter As New MustGrindFilter
        ' Grinder dimensions are passed in millimeters, while the minimum length and gap below are
        ' in meters.
        loMustGrindFilter.Grinder.HeadPosition = SelectedGrindingStrategy.Grinder.HeadPosition.GetValue
        loMustGrindFilter.Grinder.ShortWavelength = SelectedGrindingStrategy.Grinder.ShortWavelengthCutoff.GetValue(LORDATIX.Units.eUnit.Millimeters)
        loMustGrindFilter.Grinder.TandemSpread = SelectedGrindingStrategy.Grinder.TandemSpread.GetValue(LORDATIX.Units.eUnit.Millimeters)
        loMustGrindFilter.Grinder.WheelBase = SelectedGrindingStrategy.Grinder.Wheelbase.GetValue(LORDATIX.Units.eUnit.Millimeters)

        ' GrindingOptions slots 0, 1 and 2 carry the deep-grinding, minimum-length and minimum-gap
        ' switches. A length or gap is sent only when its switch is on; the maximum depth is
        ' always sent.
        If SelectedGrindingStrategy.AvoidDeepGrinding.GetValue Then
            loMustGrindFilter.Options.GrindingOptions(0) = eLORDATIXYesNo.eLORDATIXYes
        Else
            loMustGrindFilter.Options.GrindingOptions(0) = eLORDATIXYesNo.eLORDATIXNo
        End If
        loMustGrindFilter.Options.MaximumGrindingDepth = SelectedGrindingStrategy.MaxGrindingDepth.GetValue(LORDATIX.Units.eUnit.Millimeters)

        If SelectedGrindingStrategy.UseMinGroundLength.GetValue Then
            loMustGrindFilter.Options.GrindingOptions(1) = eLORDATIXYesNo.eLORDATIXYes
            loMustGrindFilter.Options.MinimumGrindingLength = SelectedGrindingStrategy.MinGroundLength.GetValue(LORDATIX.Units.eUnit.Meters)
        Else
            loMustGrindFilter.Options.GrindingOptions(1) = eLORDATIXYesNo.eLORDATIXNo
        End If

        If SelectedGrindingStrategy.UseMinGroundGap.GetValue Then
            loMustGrindFilter.Options.GrindingOptions(2) = eLORDATIXYesNo.eLORDATIXYes
            loMustGrindFilter.Options.MinimumGrindingGap = SelectedGrindingStrategy.MinGroundGap.GetValue(LORDATIX.Units.eUnit.Meters)
        Else
            loMustGrindFilter.Options.GrindingOptions(2) = eLORDATIXYesNo.eLORDATIXNo
        End If

        loMustGrindFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
        loMustGrindFilter.Use250mmFilter = False
        loMustGrindFilter.ShortContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXYes
        loMustGrindFilter.ShortContinuous.IndexType = RideQualityIndex.WIM
        loMustGrindFilter.ShortContinuous.SegmentLength = 1.524F
        ' The short continuous check uses the site's upper threshold, the same value the threshold
        ' Filter receives.
        loMustGrindFilter.ShortContinuous.Threshold = SiteThresholds.Upper(SiteType.GetValue).GetValue(LORDATIX.Units.eUnit.MetersPerKM)
        ' The status array is sized from the left channel; 1000 left samples give indices 0 to
        ' 999.
        ReDim leGrindStatus(0 To aLeftElevation.Length - 1)
        lbOK = loMustGrindFilter.Run(aLeftElevation, aRightElevation, leGrindStatus)

        SelectedGrindingStrategy.GrindingLocations.Clear()
        If lbOK Then
            Common.Globals.ApplyLeaveOutsToGrinding(leGrindStatus, aExpansion, lfEdgeProtection)
            ' Locations are built with the section start index as offset. Units and the file key
            ' are then stamped on the strategy, so EnforceSelectedStrategy keeps it for this file.
            Common.Globals.CreateGrindingLocations(leGrindStatus, aExpansion.Section.StartIndex, SelectedGrindingStrategy.GrindingLocations)
            Common.Globals.CreateSegmentRoutes(aExpansion.File, SelectedGrindingStrategy.GrindingLocations.AsEnumerable())
            SelectedGrindingStrategy.SetUnits(aUnits)
            SelectedGrindingStrategy.FileKey.SetValue(aExpansion.File.Key.GetValue)
        End If
        Return lbOK
    End Function

    ''' <summary>
    ''' The simulation works on the elevations array passed to it, and that same array then becomes
    ''' AfterGrindingProfile and is analyzed. On any failure the profile and results are reset, so
    ''' no half-finished after-grinding state remains.
    ''' </summary>
    Public Function Grind(aFiles As LORDATIX.Profiles.DataFileCollection) As Boolean
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(aFiles.AsReadOnlyDictionary)
        Dim lfSampleInterval As Single = loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)

        Dim lfElevations As Single() = loData.File.GetElevationArray(loData.Profile.Key, loData.Section.Key, LORDATIX.Units.eUnit.Meters)
        Dim lbOK As Boolean = New GrindingSimulationFilter().Run(loData.Section, lfElevations, lfSampleInterval, Me.SelectedGrindingStrategy)
        If lbOK Then
            AfterGrindingProfile = lfElevations
            lbOK = AnalyzeAfterGrinding()
        End If
        If lbOK = False Then
            AfterGrindingProfile = Array.Empty(Of Single)()
            AfterGrindingResults = Nothing
        End If
        ' Set here as well so the final value matches lbOK, whichever step failed.
        Ground = lbOK
        Return lbOK
    End Function

    ''' <summary>
    ''' Runs the same grinding simulation as Grind against the selected strategy but leaves
    ''' AfterGrindingProfile and all results alone; its only effect is whatever the filter records
    ''' on the strategy.
    ''' </summary>
    Public Sub RefreshLocationWarnings(aFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.DataFile))
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(aFiles)
        Dim lfElevations As Single() = loData.File.GetElevationArray(loData.Profile.Key, loData.Section.Key, LORDATIX.Units.eUnit.Meters)
        Dim lfSampleInterval As Single = loData.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
        Dim lbOK As Boolean = New GrindingSimulationFilter().Run(loData.Section, lfElevations, lfSampleInterval, Me.SelectedGrindingStrategy)
    End Sub


#Region "Save/Load/Unit Methods"
    ''' <summary>
    ''' Properties load first, so GrindingStrategyKey holds the saved key before strategies are read
    ''' and matched against it.
    ''' </summary>
    Public Overrides Sub LoadFromFile(aoNode As XmlNode)
        Dim loNav As XPathNavigator = aoNode.CreateNavigator

        LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)

        ' Results are not part of the saved data, so the view is always reset to Inputs.
        If SelectedView.GetValue <> OwlViewType.Inputs Then
            SelectedView.SetValue(OwlViewType.Inputs)
        End If

        ' Selections are resolved against the Files currently loaded.
        Me.SelectedProfiles.Read(aoNode, Me.Files.AsReadOnlyDictionary)
        ComparisonFilter.Read(aoNode.SelectSingleNode("WavelengthFilterInputs"))

        ' Get the template strategy regardless of the version:
        Dim loTemplateNode As XmlNode = aoNode.SelectSingleNode("TemplateStrategy")
        If loTemplateNode IsNot Nothing Then
            TemplateStrategy.Read(loTemplateNode)
        End If

        ' The @Version attribute must exist, because ValueAsInt on a missing node throws. Versions
        ' other than 1 and 2 load no strategies.
        Dim liVersion As Integer = loNav.SelectSingleNode("@Version").ValueAsInt
        If liVersion = 1 Then
            ' Version 1 stores strategies under GrindingSetup together with one shared grinder,
            ' which is copied into every strategy below.
            Me.GrindingStrategies.Read(aoNode.SelectSingleNode("GrindingSetup"))
            ' When the saved key is found, that strategy is selected. When it is not
            ' found, the first strategy is chosen, or Nothing if there are none. The setter then
            ' rewrites GrindingStrategyKey.
            If Not Me.GrindingStrategies.Contains(GrindingStrategyKey.GetValue) Then
                Me.SelectedGrindingStrategy = Me.GrindingStrategies.FirstOrDefault()
            Else
                Me.SelectedGrindingStrategy = Me.GrindingStrategies(GrindingStrategyKey.GetValue)
            End If

            ' When the setup property is absent, liGrinderType stays 0 and the 25-foot grinder is used.
            Dim liGrinderType As Integer
            Dim loGrinderTypeNav As XPathNavigator = loNav.SelectSingleNode("GrindingSetup/Property[@ID=1]")
            If loGrinderTypeNav IsNot Nothing Then
                liGrinderType = loGrinderTypeNav.ValueAsInt
            End If
            Dim loGrinder As Grinder
            Select Case liGrinderType
                Case GrinderType.eGrinderType.Custom
                    ' A custom grinder takes its dimensions from the saved Grinder node whose Type
                    ' is 1.
                    Dim loNode As XPathNavigator = loNav.SelectSingleNode("GrindingSetup/Grinders/Grinder[@Type=1]")
                    loGrinder = GrinderFactory.CreateCustom
                    loGrinder.Read(loNode)
                Case GrinderType.eGrinderType.Wheelbase18Foot
                    loGrinder = GrinderFactory.Create18Foot
                Case GrinderType.eGrinderType.Wheelbase25Foot
                    loGrinder = GrinderFactory.Create25Foot
                Case Else
                    loGrinder = GrinderFactory.Create25Foot
            End Select

            For Each loStrat As GrindingStrategy In Me.GrindingStrategies
                loGrinder.CopyTo(loStrat.Grinder, True)
            Next

        ElseIf liVersion = 2 Then ' With version two of the file format, the grinders are saved with each grinding strategy
            ' Version 2 reads strategies straight from the analysis node, each with its own
            ' grinder, so nothing is copied afterwards.
            Me.GrindingStrategies.Read(aoNode)
            If Not Me.GrindingStrategies.Contains(GrindingStrategyKey.GetValue) Then
                Me.SelectedGrindingStrategy = Me.GrindingStrategies.FirstOrDefault()
            Else
                Me.SelectedGrindingStrategy = Me.GrindingStrategies(GrindingStrategyKey.GetValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' PV2 input is accepted without reading anything.
    ''' </summary>
    Public Overrides Function LoadFromPV2(aoNode As XmlNode) As Boolean
        Return True
    End Function

    Public Overrides Sub LoadFromTemplate(aTemplate As AnalysisTemplate, aoUnitInfo As Common.UnitInformation)
        'We have to ignore the selected profiles because they're not applicable at this point
        If aTemplate IsNot Nothing Then
            LORDATIX.Properties.XMLReader.LoadData(Properties, aTemplate.AnalysisNode)
            TemplateStrategy.Read(aTemplate.AnalysisNode.SelectSingleNode("TemplateStrategy"))
            ComparisonFilter.Read(aTemplate.AnalysisNode.SelectSingleNode("WavelengthFilterInputs"))

            ' Results are cleared because the newly loaded settings no longer match them; the unit
            ' system is applied last so it also covers the freshly loaded filter inputs.
            ClearBGAnalysis()
            ClearAGAnalysis()
            SetUnitSystem(aoUnitInfo)
        End If
    End Sub

    ''' <summary>
    ''' Properties, filter inputs and the template strategy are written on every save; selected
    ''' profiles and grinding strategies are written only when not saving a template.
    ''' </summary>
    Public Overrides Sub Save(aoNode As Xml.XmlNode, ByVal abAsTemplate As Boolean)
        Dim loNav As XPathNavigator = aoNode.CreateNavigator
        LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)
        ComparisonFilter.Save(aoNode.SelectSingleNode("WavelengthFilterInputs"))

        ' When saving a template, the selected strategy's settings become the template, so
        ' strategies later built from it match.
        If abAsTemplate Then
            If Me.SelectedGrindingStrategy IsNot Nothing Then
                Me.SelectedGrindingStrategy.CopyTo(Me.TemplateStrategy, False)
            End If
        End If

        ' Remove any existing template strategy nodes:
        Dim loNode As XmlNode = aoNode.SelectSingleNode("TemplateStrategy")
        ' Loops so that every earlier TemplateStrategy node is removed, leaving exactly one after
        ' the append below.
        Do While loNode IsNot Nothing
            aoNode.RemoveChild(loNode)
            loNode = aoNode.SelectSingleNode("TemplateStrategy")
        Loop

        ' Add the template strategy regardless of template or not:
        Using loWriter As XmlWriter = loNav.AppendChild()
            loWriter.WriteStartElement("TemplateStrategy")
            Me.TemplateStrategy.Write(loWriter, True)
            loWriter.WriteEndElement()
        End Using

        ' If we are saving as a template, we don't want the selected profiles or the grinding strategies:
        If abAsTemplate = False Then
            SelectedProfiles.Save(aoNode)

            ' A fresh writer appends a second child after the selections that were just saved.
            Using loWriter As XmlWriter = loNav.AppendChild
                loWriter.WriteStartElement("GrindingStrategies")
                GrindingStrategies.Write(loWriter)
                loWriter.WriteEndElement() 'GrindingStrategies
            End Using
        End If
    End Sub

    Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As Common.UnitInformation)
        MyBase.SetUnitSystem(aoUnitInfo)
        ' Results exist only after analysis, so each is checked for Nothing; the other members
        ' always exist from construction.
        If BeforeGrindingResults IsNot Nothing Then BeforeGrindingResults.SetUnitSystem(aoUnitInfo)
        If AfterGrindingResults IsNot Nothing Then AfterGrindingResults.SetUnitSystem(aoUnitInfo)
        Me.GrindingStrategies.SetUnits(aoUnitInfo)
        ComparisonFilter.SetUnits(aoUnitInfo.UsingMetric)
        Me.SelectedProfiles.SetUnitSystem(aoUnitInfo.UsingMetric)
        Me.SiteThresholds.SetUnits(aoUnitInfo.UsingMetric)
    End Sub

    ''' <summary>
    ''' Clears old messages, then checks in order: exactly one selection, the selection filters, the
    ''' profile length and the point count. Each later check runs only while every earlier one has
    ''' passed.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        Dim lbValid As Boolean
        Dim loExp As ExpandedSelection = Nothing
        Dim loXSet As Single
        Dim lfProfileLength As Single

        Me.ValidationMessages.Clear()

        If Me.SelectedProfiles.Count = 1 Then
            lbValid = True
            loExp = Me.SelectedProfiles(0).Expand(Me.Files.AsReadOnlyDictionary)
        Else
            AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectOneProfile)
        End If
        If lbValid Then lbValid = ValidateSelectionsFilters()

        If lbValid Then
            ' The length counts samples inclusively. StartIndex 0 and StopIndex 9999 at a 0.1 m
            ' interval give 10000 × 0.1 = 1000 m, which passes the 1524 limit. At a 0.2 m interval
            ' the same section gives 2000 m and is rejected.
            lfProfileLength = ((loExp.Section.StopIndex - loExp.Section.StartIndex) + 1) * loExp.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            If loXSet >= lfProfileLength Then
                lbValid = False
                AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
            ElseIf lfProfileLength >= 1524 Then
                lbValid = False
                AddValidationMessage(ZaldaTix.Languages.Strings.OWLValidationProfileTooLong)
            End If
        End If

        If lbValid Then
            ' The point count of the whole file is checked, not that of the section, so a short
            ' section of a large file can still fail.
            If loExp.File.NumPoints.GetValue > 50000 Then
                lbValid = False
                AddValidationMessage(ZaldaTix.Languages.Strings.OwlValidationTooManyPoints)
            End If
        End If

        Return lbValid
    End Function 'Validate

    ''' <summary>
    ''' Grinding is allowed only after a before-grinding analysis, before any grind has been done,
    ''' and when the selected strategy has at least one enabled location.
    ''' </summary>
    Public Sub ValidateGrinding()
        Dim lbCanGrind As Boolean = Me.Analyzed AndAlso (Me.Ground = False)
        If lbCanGrind Then
            lbCanGrind = Me.SelectedGrindingStrategy.GrindingLocations.Any(Function(item As GrindingLocation) item.Enabled.GetValue)
        End If
        Me.CanGrind = lbCanGrind
    End Sub

#End Region


    ''' <summary>
    ''' Replaces the selected strategy when it is Nothing, no longer in the collection, or tied to
    ''' another file. It takes the first strategy whose FileKey matches the first selection, or
    ''' creates one from the template if none matches. Nothing happens without a selection.
    ''' </summary>
    Private Sub EnforceSelectedStrategy()
        If Me.SelectedProfiles.Count Then
            Dim lsFileKey As String = Me.SelectedProfiles(0).FileKey.GetValue
            If Me.SelectedGrindingStrategy Is Nothing OrElse Me.GrindingStrategies.Contains(Me.SelectedGrindingStrategy) = False OrElse _
                    Me.SelectedGrindingStrategy.FileKey.GetValue <> lsFileKey Then
                Dim loStrat As GrindingStrategy = Me.GrindingStrategies.FirstOrDefault(Function(item As GrindingStrategy) item.FileKey.GetValue = lsFileKey)
                If loStrat Is Nothing Then
                    loStrat = AddNewStrategy()
                End If
                Me.SelectedGrindingStrategy = loStrat
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a strategy from the template with one enabled forward location over the whole
    ''' selected section at zero head height. It then stamps the file key, a default name and units,
    ''' and adds the strategy to the collection. It requires a selection.
    ''' </summary>
    Public Function AddNewStrategy() As GrindingStrategy
        Dim loStrat As New GrindingStrategy
        Dim loData As ExpandedSelection = Me.SelectedProfiles(0).Expand(Me.Files.AsReadOnlyDictionary)
        Me.TemplateStrategy.CopyTo(loStrat, False)
        Dim loLoc As GrindingLocation = loStrat.GrindingLocations.Add
        loLoc.Direction.SetValue(eGrindingDirection.Forward)
        ' The head height's unit system is set before the zero is stored.
        loLoc.HeadHeight.SetUnitSystem(Me.UsingMetric)
        loLoc.HeadHeight.SetValue(0.0F)
        loLoc.StartIndex.SetValue(loData.Section.StartIndex)
        loLoc.StopIndex.SetValue(loData.Section.StopIndex)
        loLoc.Enabled.SetValue(True)
        Common.Globals.CreateSegmentRoutes(loData.File, loStrat.GrindingLocations.AsEnumerable())

        Dim lsFileKey As String = Me.SelectedProfiles(0).FileKey.GetValue
        loStrat.FileKey.SetValue(lsFileKey)
        loStrat.Name.SetValue(ZaldaTix.Languages.Strings.NewStrategy)
        loStrat.SetUnits(Me.UnitInfo)
        Me.GrindingStrategies.Add(loStrat)
        Return loStrat
    End Function

#End Region
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property TemplateKey As LORDATIX.Properties.TGString
        Get
            Return _TemplateKey
        End Get
    End Property 'TemplateKey
    Public Overrides ReadOnly Property Filename As String
        Get
            Return _Filename
        End Get
    End Property 'Filename
    Private ReadOnly Property TemplateStrategy As GrindingStrategy
        Get
            Return _TemplateStrategy
        End Get
    End Property
    Private ReadOnly Property GrindingStrategyKey As LORDATIX.Properties.TGString
        Get
            Return _GrindingStrategyKey
        End Get
    End Property
    Public ReadOnly Property UseBridgingFilter As LORDATIX.Properties.TGBoolean
        Get
            Return _UseBridgingFilter
        End Get
    End Property
    Public ReadOnly Property ShowComparison As LORDATIX.Properties.TGBoolean
        Get
            Return _ShowComparison
        End Get
    End Property

    Public ReadOnly Property ComparisonFilter As WavelengthFilterInputs
        Get
            Return _ComparisonFilter
        End Get
    End Property
    Public ReadOnly Property SelectedView As ViewType
        Get
            Return _SelectedView
        End Get
    End Property
    Public ReadOnly Property SiteType As SiteType
        Get
            Return _SiteType
        End Get
    End Property
    Public ReadOnly Property SiteThresholds As SiteThresholds
        Get
            Return _SiteThresholds
        End Get
    End Property

    Public ReadOnly Property GrindingStrategies() As GrindingStrategyCollection
        Get
            Return _GrindingStrategies
        End Get
    End Property

    ''' <summary>
    ''' The setter keeps GrindingStrategyKey in step so a save records the choice, writing an empty
    ''' key for Nothing. It always clears after-grinding state, even when the same strategy is set
    ''' again.
    ''' </summary>
    Public Property SelectedGrindingStrategy As GrindingStrategy
        Get
            Return _SelectedGrindingStrategy
        End Get
        Set(value As GrindingStrategy)
            _SelectedGrindingStrategy = value
            If value Is Nothing Then
                Me.GrindingStrategyKey.SetValue("")
            Else
                Me.GrindingStrategyKey.SetValue(value.Key)
            End If
            ClearAGAnalysis()
        End Set
    End Property
    Public Property Analyzed As Boolean
        Get
            Return _Analyzed
        End Get
        Private Set(Value As Boolean)
            ' The field is passed to SetProperty, which stores the value; only the analysis and
            ' clear methods in this class can set it.
            SetProperty(_Analyzed, Value)
        End Set
    End Property
    Public Property BeforeGrindingResults As Results
        Get
            Return _BeforeGrindingResults
        End Get
        Private Set(value As Results)
            _BeforeGrindingResults = value
        End Set
    End Property
    Public Property AfterGrindingResults As Results
        Get
            Return _AfterGrindingResults
        End Get
        Private Set(value As Results)
            _AfterGrindingResults = value
        End Set
    End Property

    Public Property Ground As Boolean
        Get
            Return _Ground
        End Get
        Private Set(value As Boolean)
            SetProperty(_Ground, value)
        End Set
    End Property
    ''' <summary>
    ''' Deals with if the analysis can run
    ''' </summary>
    Public Property CanAnalyze As Boolean
        Get
            Return _canAnalyze
        End Get
        Private Set(Value As Boolean)
            SetProperty(_canAnalyze, Value)
        End Set
    End Property
    ''' <summary>
    ''' Set only by ValidateGrinding.
    ''' </summary>
    Public Property CanGrind As Boolean
        Get
            Return _canGrind
        End Get
        Private Set(Value As Boolean)
            SetProperty(_canGrind, Value)
        End Set
    End Property
    Private Property AfterGrindingProfile As Single()
        Get
            Return _AfterGrindingProfile
        End Get
        Set(value As Single())
            _AfterGrindingProfile = value
        End Set
    End Property
#End Region
End Class 'class analysisOWL
End Namespace

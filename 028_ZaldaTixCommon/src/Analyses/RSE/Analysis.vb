' Runs a straightedge deviation analysis over the selected profiles and keeps one Result per
' selection, keyed by the selection's key. The constructor registers the settings and subscribes
' to file-collection and property events. Those handlers call ClearResults whenever the data or
' settings behind the selections change, which resets Analyzed and notifies listeners. Analyze
' sorts the selections, optionally wavelength-filters each profile's elevation data, runs one
' shared Filter, and builds Results with defect segments found against the deviation threshold.
' Validate checks the conditions Analyze depends on: at least one selection, valid filters, and a
' straightedge shorter than every selected section.
Imports System.Collections.ObjectModel
Imports System.Xml
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports LORDATIX.Profiles

Namespace Analyses.RSE
  Public NotInheritable Class Analysis
    Inherits IAnalysis

    Public Event StateChanged()

    ''' <summary>
    ''' These IDs are handed to the property objects and come back in Properties_ValueChanged, so
    ''' each value must stay distinct.
    ''' </summary>
    Private Enum eProperty
      TemplateKey = 1
      StraightedgeLength = 2
      DeviationThreshold = 3
      SelectedResultsKey = 4
    End Enum


    ''' <summary>
    ''' GetXmlDocument prefixes this name with "ZaldaTix.Common." to find the embedded resource.
    ''' </summary>
    Public Overrides ReadOnly Property Filename As String = "AnalysisRSE.xml"


    Public Overrides ReadOnly Property TemplateKey As TGString

    Public ReadOnly Property StraightedgeLength As TGSingle

    Public ReadOnly Property DeviationThreshold As TGSingle

    Public ReadOnly Property SelectedResultsKey As TGString

    ''' <summary>
    ''' Keys are SelectedProfile keys; Analyze clears and refills this dictionary on every run.
    ''' </summary>
    Private ReadOnly Property InternalResults As Dictionary(Of String, Result)
    ''' <summary>
    ''' Read-only view over InternalResults, so entries added or cleared in Analyze show through
    ''' without being rebuilt.
    ''' </summary>
    Public ReadOnly Property Results As ReadOnlyDictionary(Of String, Result)

    ''' <summary>
    ''' ClearResults sets this to False but leaves InternalResults untouched, so old results remain
    ''' readable until the next Analyze.
    ''' </summary>
    Public Property Analyzed As Boolean


    Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As DataFileCollection)
      MyBase.New(abUsingMetric, aoFiles)

      AnalysisType.SetValue(eAnalysisType.RSE)

      _TemplateKey = New TGString(Analysis.eProperty.TemplateKey, "TemplateKey")
      Properties.Add(TemplateKey)

      _StraightedgeLength = New TGSingle(Analysis.eProperty.StraightedgeLength, "StraightedgeLength")
      StraightedgeLength.InitializeUnits(eUnit.Feet, eUnit.Feet, eUnit.Meters)
      StraightedgeLength.SetValue(10.0!)
      Properties.Add(StraightedgeLength)

      _DeviationThreshold = New TGSingle(Analysis.eProperty.DeviationThreshold, "DeviationThreshold")
      DeviationThreshold.InitializeUnits(eUnit.Inches, eUnit.Inches, eUnit.Millimeters)
      DeviationThreshold.SetValue(0.1!)
      DeviationThreshold.NumberDecimalDigits = 3
      Properties.Add(DeviationThreshold)

      _SelectedResultsKey = New TGString(Analysis.eProperty.SelectedResultsKey, "SelectedResultsKey")
      Properties.Add(SelectedResultsKey)


      _InternalResults = New Dictionary(Of String, Result)

      _Results = New ReadOnlyDictionary(Of String, Result)(InternalResults)

      ' With no file collection, no file events are wired and results are not invalidated by file
      ' changes.
      If Not aoFiles Is Nothing Then
        AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
        AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
        AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
      End If

      AddHandler Properties.ValueChanged, AddressOf Properties_ValueChanged
    End Sub

    ''' <summary>
    ''' Only straightedge length and threshold changes invalidate anything; TemplateKey and
    ''' SelectedResultsKey changes pass through.
    ''' </summary>
    Private Sub Properties_ValueChanged(ByVal aiID As Integer)
      Select Case aiID
        Case eProperty.StraightedgeLength, eProperty.DeviationThreshold
          'analysis needs to be rerun and template no longer matches
          ClearResults()
          ClearTemplate()
      End Select

    End Sub

    ''' <summary>
    ''' Acts only when a selection refers to the removed file, because the collection is shared with
    ''' other analyses.
    ''' </summary>
    Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
      If SelectedProfiles.ContainsFile(asFileKey) Then
        'file may not be in this collection.  (could be other analysis' data)
        SelectedProfiles.RemoveByFile(asFileKey)
        'analysis needs to be rerun
        ClearResults()
      End If
    End Sub

    Private Sub Files_FileDataChanged(ByVal asFileKey As String)
      If SelectedProfiles.ContainsFile(asFileKey) Then
        ClearResults()
      End If
    End Sub

    ''' <summary>
    ''' Every matching selection triggers its own ClearResults, so StateChanged can fire more than
    ''' once for one change.
    ''' </summary>
    Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
      For Each oProfile As SelectedProfile In SelectedProfiles
        If oProfile.FileKey.GetValue = asFileKey AndAlso oProfile.SectionKey.GetValue = asSectionKey Then
          ClearResults()
        End If
      Next
    End Sub

    Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As eSectionType)
      For Each oProfile As SelectedProfile In SelectedProfiles
        If oProfile.FileKey.GetValue = asFileKey AndAlso oProfile.SectionKey.GetValue = asSectionKey Then
          ' Moves the selection to the file's total section so it still points at a section that
          ' exists.
          oProfile.SectionKey.SetValue(Files(oProfile.FileKey.GetValue).Sections.TotalSectionKey)
          ClearResults()
        End If
      Next
    End Sub

    Public Overrides Function GetXmlDocument() As XmlDocument
      Dim oAssembly = GetType(Analysis).Assembly
      Dim oDoc As New XmlDocument

      Using stream = oAssembly.GetManifestResourceStream($"ZaldaTix.Common.{Filename}")
        Using xmlReader = System.Xml.XmlReader.Create(stream, New System.Xml.XmlReaderSettings())
          oDoc.Load(xmlReader)
        End Using
      End Using

      Return oDoc
    End Function

    ''' <summary>
    ''' A new selection starts on its file's default section and takes the current filter template.
    ''' </summary>
    Public Sub AddSelection(ByVal asFileKey As String, ByVal asProfileKey As String)
      Dim oSelectedProfile As SelectedProfile = SelectedProfiles.Add(asFileKey, asProfileKey)

      oSelectedProfile.SectionKey.SetValue(Files(oSelectedProfile.FileKey.GetValue).DefaultSectionKey.GetValue)
      ApplyFilterTemplate(oSelectedProfile)
    End Sub

    Public Sub AddSelection(ByVal aiProfileLocation As eChannelType, ByVal aoFiles As IEnumerable(Of DataFile))
      For Each oFile In aoFiles
        For Each oProfile In oFile.Profiles
          ' Only profiles whose Type equals the requested channel location are added.
          If oProfile.Type.GetValue = aiProfileLocation Then
            AddSelection(oFile.Key.GetValue, oProfile.Key)
          End If
        Next
      Next
    End Sub

    Public Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of DataFile))
      For Each oFile In aoFiles
        For Each oProfile In oFile.Profiles
          AddSelection(oFile.Key.GetValue, oProfile.Key)
        Next
      Next
    End Sub


    Public Function Analyze() As Boolean
      Dim oResult As Result
      Dim bFail As Boolean
      ' One Filter is built from the straightedge length in meters and reused for every profile.
      Dim oFilter As New Filter(StraightedgeLength.GetValue(eUnit.Meters))

      Analyzed = False
      ' Cleared up front, so after a failure only the profiles processed before it have results.
      InternalResults.Clear()

      'sort these so that previous results are still valid
      SelectedProfiles.Sort(Files.AsReadOnlyDictionary())

      For Each oSelectedProfile As SelectedProfile In SelectedProfiles
        Dim oFile As DataFile = Files(oSelectedProfile.FileKey.GetValue)
        Dim afData() As Single = oFile.GetElevationArray(oSelectedProfile.ProfileKey.GetValue,
                                                         oSelectedProfile.SectionKey.GetValue,
                                                         eUnit.Meters)
        Dim fSampleIntervalM As Single = oFile.SampleInterval.GetValue(eUnit.Meters)

        ' With filter type None, the raw elevation array goes straight to the deviation filter.
        If oSelectedProfile.WavelengthFilterInputs.FilterType.GetValue = eWavelengthFilterType.None Then
          'dont filter.  use original data
        Else
          Dim oFilterResusts = (New Filters.WavelengthFilter(oSelectedProfile.WavelengthFilterInputs) With {.OutputType = Filters.eFilterOutputType.Filtered}).RunFilter(fSampleIntervalM, afData)
          If oFilterResusts.Success Then
            afData = oFilterResusts.UncroppedValues.GetValues
          Else
            ' A single filter failure stops the whole run, and Analyzed ends False.
            bFail = True
            Exit For
          End If
        End If

        Dim oResults As DeviationResult = oFilter.Analyze(fSampleIntervalM, afData)
        If oResults.Success Then
          oResult = New Result
          ' The segment covers StartIndex through StopIndex inclusive, for example StartIndex 5
          ' and StopIndex 104 give 100 values.
          Dim segment As New ArraySegment(Of Single)(oResults.Deviation, oResults.StartIndex, 1 + oResults.StopIndex - oResults.StartIndex)
          oResult.DeviationCropped.SetValues(segment, eUnit.Meters)
          oResult.FortranEvent = oResults.FortranEvent
          ' Filter indices are relative to the section's elevation array. Adding the section start
          ' turns them into file-wide indices: a section starting at 200 with StartIndex 5 gives
          ' 205.
          Dim iStartIndexOffset = oFile.Sections(oSelectedProfile.SectionKey.GetValue).StartIndex
          oResult.UncroppedStartIndex.SetValue(iStartIndexOffset + oResults.StartIndex)
          oResult.UncroppedStopIndex.SetValue(iStartIndexOffset + oResults.StopIndex)

          ' The threshold is converted to meters to match the deviation data, and the segments
          ' found are appended to DeviationSegments.
          Utils.FindDefectsPeak(oResults.Deviation, DeviationThreshold.GetValue(eUnit.Meters), oResult.DeviationSegments)
          For Each oPeak As SegmentStats In oResult.DeviationSegments
            ' Peak values are stored in meters and displayed in inches or millimeters according to
            ' the workspace option.
            DirectCast(oPeak.Value, IPropertyNumeric).InitializeUnits(eUnit.Meters, eUnit.Inches, eUnit.Millimeters)
            DirectCast(oPeak.Value, IPropertyNumeric).SetUnitSystem(ZaldaTix.Common.Workspace.Options.UseMetric)
          Next

          ' Sums Stop minus Start over the segments. Segments 10 to 20 and 50 to 60 over an
          ' analyzed span of 0 to 200 give 20, then 100 * 20 / 200 = 10 percent.
          Dim iTotalCount% = oResult.DeviationSegments.Sum(Function(item) item.StopIndex.GetValue - item.StartIndex.GetValue)
          oResult.DeviationPercent.SetValue(100 * iTotalCount / (oResults.StopIndex - oResults.StartIndex))

          InternalResults.Add(oSelectedProfile.Key, oResult)
        Else
          ' The filter's own event is logged, and the run stops like a filter failure.
          ZaldaTix.Common.Workspace.EventLog.AddError(oResults.FortranEvent.Source, "", "", oResults.FortranEvent.Type, oResults.FortranEvent.Description, "")
          bFail = True
          Exit For
        End If
      Next

      Analyzed = Not bFail

      ' If the previously shown result key is absent after a successful run, selection falls back
      ' to the first selection's key.
      If Analyzed AndAlso Not InternalResults.ContainsKey(SelectedResultsKey.GetValue) Then
        SelectedResultsKey.SetValue(SelectedProfiles(0).Key)
      End If

      Return Analyzed

    End Function

    ''' <summary>
    ''' Only marks results stale and notifies; the dictionary is emptied on the next Analyze.
    ''' </summary>
    Public Sub ClearResults()
      Analyzed = False
      RaiseEvent StateChanged()
      OnChanged()
    End Sub

    Public Overrides Sub LoadFromFile(ByVal aoNode As XmlNode)
      LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)
      ' Properties are read first, then selections are resolved against the files currently
      ' loaded.
      SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)
    End Sub

    Public Overrides Function LoadFromPV2(ByVal aoNode As System.Xml.XmlNode) As Boolean
      ' Events are off so the import does not reach Properties_ValueChanged and clear results and
      ' template. Only value 1 of the PV2 node is imported.
      Properties.AllowEvents = False
      ImportPV2Property(aoNode, 1, StraightedgeLength)      ' Baseline Length
      Properties.AllowEvents = True
      Return True
    End Function

    Public Overrides Sub LoadFromTemplate(aTemplate As AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)
      If aTemplate IsNot Nothing Then
        XMLReader.LoadData(Properties, aTemplate.AnalysisNode)

        ' The filter template is reloaded and pushed onto every existing selection before results
        ' are cleared.
        FilterTemplate.Read(aTemplate.FilterInputs)
        For Each oProfile As SelectedProfile In SelectedProfiles
          ApplyFilterTemplate(oProfile)
        Next

        'when changing filter templates, the results are always invalid
        ClearResults()
        SetUnitSystem(aoUnitInfo)
      End If
    End Sub

    Public Overrides Sub Save(ByVal aoNode As System.Xml.XmlNode, ByVal abAsTemplate As Boolean)
      LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)
      ' Filter settings go to the sibling WavelengthFilterInputs node under aoNode's parent, not
      ' into aoNode itself.
      FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"))
      ' Selections are left out when saving as a template, so a template holds only settings and
      ' filters.
      If Not abAsTemplate Then
        SelectedProfiles.Save(aoNode)
      End If
    End Sub

    Public Overrides Sub SetUnitSystem(aoUnitInfo As UnitInformation)
      MyBase.SetUnitSystem(aoUnitInfo)

      ' Only the results from the last Analyze are switched; later results take the option current
      ' when they are created.
      For Each oResult As Result In InternalResults.Values
        oResult.SetUnitSystem(aoUnitInfo.UsingMetric)
      Next
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure. For the length check, a section spanning
    ''' indices 0 to 999 at 0.25 m sampling is 1000 * 0.25 = 250 m, so the straightedge must be
    ''' shorter than 250 m.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
      Dim bValid As Boolean

      ValidationMessages.Clear()
      If SelectedProfiles.Count = 0 Then
        AddValidationMessage(Languages.Strings.ValidationSelectProfile)
      Else
        bValid = True
      End If

      If bValid Then bValid = ValidateSelectionsFilters()

      If bValid Then
        Dim fBaseLengthM! = StraightedgeLength.GetValue(eUnit.Meters)

        For Each oProfile As SelectedProfile In SelectedProfiles
          Dim oSelection As ExpandedSelection = oProfile.Expand(Files.AsReadOnlyDictionary())
          Dim fSectionLengthM! = (oSelection.Section.StopIndex - oSelection.Section.StartIndex + 1) * oSelection.File.SampleInterval.GetValue(eUnit.Meters)
          If fBaseLengthM >= fSectionLengthM Then
            bValid = False
            AddValidationMessage(Languages.Strings.RSEValidationBaselength)
            Exit For
          End If
        Next
      End If

      Return bValid
    End Function

  End Class
End Namespace

' Builds the DataTables that report a ride-quality analysis: a list of the selected profiles,
' chart data for one file's fixed-interval results, full-length statistics per selection, and the
' continuous deviation segments of one selection. Each function walks the analysis's selected
' profiles, expands each one against the analysis's read-only file set, and looks up result
' dictionaries in CurrentRQIndex by selection key. The RQIndex setting decides the value columns:
' single indexes get one, while the combined HRI-and-IRI and MRI-and-IRI indexes get three. Number
' formats are attached to columns as extended properties under Utils.EPND_TYPEFORMAT so later
' rendering can use them.
Imports LORDATIX.Common
Imports LORDATIX.Profiles

Namespace Analyses.RQ

  Public NotInheritable Class Tables

#Region "Private Sub New()"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so only its shared
    ''' functions are used.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Public Shared Function CreateSelectionTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis) As DataTable"

    ''' <summary>
    ''' Returns one text row per selected profile holding its file name, profile name, section name
    ''' and Apply250Filter setting. The profile column is filled only for IRI and is dropped
    ''' afterwards for every other index. Non-IRI tables therefore have three columns: file, section
    ''' and Apply250Filter.
    ''' </summary>
    Public Shared Function CreateSelectionTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis) As DataTable

      Dim loTable As New DataTable
      Dim loRow As DataRow
      Dim loExpandedSelection As ZaldaTix.Common.ExpandedSelection

      loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
      ' Preallocates room for one row per selection.
      loTable.MinimumCapacity = aoAnalysis.SelectedProfiles.Count
      loTable.Columns.Add(ZaldaTix.Languages.Strings.File, GetType(String))
      loTable.Columns.Add(ZaldaTix.Languages.Strings.Profile, GetType(String))
      loTable.Columns.Add(ZaldaTix.Languages.Strings.Section, GetType(String))
      loTable.Columns.Add(ZaldaTix.Languages.Strings.Apply250Filter, GetType(String))

      For Each loSelection As ZaldaTix.Common.SelectedProfile In aoAnalysis.SelectedProfiles
        ' Expanding resolves the selection's file, profile and section from the analysis's files.
        loExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
        loRow = loTable.Rows.Add()
        loRow(0) = loExpandedSelection.File.Name
        If aoAnalysis.RQIndex.GetValue = ZaldaTix.Common.RideQualityIndex.IRI Then
          loRow(1) = loExpandedSelection.Profile.Name.ToString
        End If
        loRow(2) = loExpandedSelection.Section.Name
        loRow(3) = loSelection.WavelengthFilterInputs.Apply250Filter.ToString
      Next

      ' The rows were written by column index in the loop, so this removal has to come after it.
      ' Removing column 1 shifts Section and Apply250Filter down to indexes 1 and 2.
      If aoAnalysis.RQIndex.GetValue <> ZaldaTix.Common.RideQualityIndex.IRI Then loTable.Columns.RemoveAt(1)

      Return loTable

    End Function

#End Region

#Region "Public Shared Function FixedResultsForChart(aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis, asFileKey As string) As DataTable"

    ''' <summary>
    ''' Builds chart data for one file's fixed-interval results. Columns 0 to 2 hold the start
    ''' location, stop location and length of each interval, value columns begin at index 3, and a
    ''' note column comes last. Rows come from the interval list of the first selection of this file
    ''' that has a ResultsFixed1 entry. Value cells are then written into those rows by interval
    ''' position.
    ''' </summary>
    Public Shared Function FixedResultsForChart(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis, ByVal asFileKey As String) As DataTable

      Dim lnIndex As Integer
      Dim loTable As DataTable
      Dim loSelection As ZaldaTix.Common.SelectedProfile = Nothing

      loTable = New DataTable
      loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
      loTable.Columns.Add("LocationStart", GetType(Single))
      loTable.Columns.Add("LocationStop", GetType(Single))
      loTable.Columns.Add("Length", GetType(Single))

      ' This is a deferred query over SelectedProfiles. It is enumerated again below by For Each,
      ' Count and ElementAtOrDefault, always in the order of SelectedProfiles.
      Dim loFileSelections As IEnumerable(Of ZaldaTix.Common.SelectedProfile) = aoAnalysis.SelectedProfiles.Where(Function(aoSelection) aoSelection.FileKey.GetValue = asFileKey)
      Dim loExpandedSelection As ZaldaTix.Common.ExpandedSelection
      Dim loFixedResults As ZaldaTix.Common.Analyses.RQ.ResultsFixed

      'find the first selection with fixed results
      For Each loFileSelection As ZaldaTix.Common.SelectedProfile In loFileSelections
        If aoAnalysis.CurrentRQIndex.ResultsFixed1.ContainsKey(loFileSelection.Key) Then
          loSelection = loFileSelection
          Exit For
        End If
      Next loFileSelection

      ' When no selection of this file has fixed results, the caller gets only the three location
      ' columns and no rows.
      If loSelection Is Nothing Then
        Return loTable
      End If

      loExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)

      ' HRI, MRI and RN get one value column each. The combined indexes get three: the combined index,
      ' then left and right IRI. IRI gets one column per selection of the file.
      Dim loRQIndex As ZaldaTix.Common.RideQualityIndex = aoAnalysis.RQIndex.GetValue
      Select Case loRQIndex
        Case ZaldaTix.Common.RideQualityIndex.HRI
          loTable.Columns.Add("HRI", GetType(Object)).Caption = ZaldaTix.Common.Workspace.Project.Files(asFileKey).Name

        Case ZaldaTix.Common.RideQualityIndex.HRIandIRI
          loTable.Columns.Add("HRI", GetType(Object)).Caption = aoAnalysis.FilesReadOnly(asFileKey).Name & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.HRI)
          loTable.Columns.Add("IRILeft", GetType(Object)).Caption = loExpandedSelection.File.Name & "_" & loExpandedSelection.File.Profiles.ItemByType(eChannelType.Left).Name.GetValue & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.IRI)
          loTable.Columns.Add("IRIRight", GetType(Object)).Caption = loExpandedSelection.File.Name & "_" & loExpandedSelection.File.Profiles.ItemByType(eChannelType.Right).Name.GetValue & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.IRI)

        Case ZaldaTix.Common.RideQualityIndex.IRI
          ' Column names are numbered from the current column count. With two selections they
          ' become IRI3 and IRI4, which matches the 3 + lnIndex cell indexes written below.
          For Each loSelection2 As ZaldaTix.Common.SelectedProfile In loFileSelections
            loTable.Columns.Add("IRI" & loTable.Columns.Count.ToString(System.Globalization.CultureInfo.InvariantCulture), GetType(Object)).Caption = loSelection2.Expand(aoAnalysis.FilesReadOnly).Title
          Next loSelection2

        Case ZaldaTix.Common.RideQualityIndex.MRI
          loTable.Columns.Add("MRI", GetType(Object)).Caption = ZaldaTix.Common.Workspace.Project.Files(asFileKey).Name

        Case ZaldaTix.Common.RideQualityIndex.MRIandIRI
          loTable.Columns.Add("MRI", GetType(Object)).Caption = ZaldaTix.Common.Workspace.Project.Files(asFileKey).Name & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.MRI)
          loTable.Columns.Add("IRILeft", GetType(Object)).Caption = loExpandedSelection.File.Name & "_" & loExpandedSelection.File.Profiles.ItemByType(eChannelType.Left).Name.GetValue & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.IRI)
          loTable.Columns.Add("IRIRight", GetType(Object)).Caption = loExpandedSelection.File.Name & "_" & loExpandedSelection.File.Profiles.ItemByType(eChannelType.Right).Name.GetValue & " - " & ZaldaTix.Common.RQIndexType.ToString(ZaldaTix.Common.RideQualityIndex.IRI)

        Case ZaldaTix.Common.RideQualityIndex.RN
          loTable.Columns.Add("RN", GetType(Object)).Caption = ZaldaTix.Common.Workspace.Project.Files(asFileKey).Name
      End Select

      ' Added after the value columns, so its index depends on the index type. For example, it is
      ' 6 for a combined index and 5 for IRI with two selections.
      loTable.Columns.Add(ZaldaTix.Languages.Strings.FixedIntervalNote, GetType(String))

      ' Adds one row per interval of the chosen selection. Start and stop sample indexes are
      ' turned into location values through the selection's file.
      For Each loSegStat As ZaldaTix.Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(loSelection.Key).SegmentStats
        Dim loRow As DataRow = loTable.Rows.Add()
        loRow(0) = Utils.GetLocationValue(loExpandedSelection.File, loSegStat.StartIndex.GetValue)
        loRow(1) = Utils.GetLocationValue(loExpandedSelection.File, loSegStat.StopIndex.GetValue)
        loRow(2) = loSegStat.Length.GetValue
      Next

      loFixedResults = Nothing
      ' An empty ResultsFixed2 marks a single-index analysis. Otherwise the combined index and the
      ' left and right IRI results sit in ResultsFixed1, ResultsFixed2 and ResultsFixed3.
      If aoAnalysis.CurrentRQIndex.ResultsFixed2.Count = 0 Then
        ' Each selection of the file fills its own column 3 + lnIndex, so this order must match
        ' the column order built above. Intervals that are invalid or left out keep the DBNull
        ' that Rows.Add gave them, which the Object-typed columns accept.
        For lnIndex = 0 To loFileSelections.Count - 1
          ' loFixedResults is reused as the output of each TryGetValue.
          If aoAnalysis.CurrentRQIndex.ResultsFixed1.TryGetValue(loFileSelections.ElementAtOrDefault(lnIndex).Key, loFixedResults) Then
            Dim lnSegmentIndex As Integer = 0
            For Each loSegStat As ZaldaTix.Common.SegmentStats In loFixedResults.SegmentStats
              If loSegStat.Valid AndAlso Not loSegStat.LeaveOut Then
                loTable.Rows(lnSegmentIndex)(3 + lnIndex) = loSegStat.Value.GetValue
              End If
              lnSegmentIndex += 1
            Next
          End If
        Next
      Else

        ' For combined indexes, the three result sets of the one chosen selection go into columns
        ' 3, 4 and 5, matched to rows by interval position.
        If aoAnalysis.CurrentRQIndex.ResultsFixed1.TryGetValue(loSelection.Key, loFixedResults) Then
          Dim lnSegmentIndex As Integer = 0
          For Each loSegStat As ZaldaTix.Common.SegmentStats In loFixedResults.SegmentStats
            If loSegStat.Valid AndAlso Not loSegStat.LeaveOut Then
              loTable.Rows(lnSegmentIndex)(3) = loSegStat.Value.GetValue
            End If
            lnSegmentIndex += 1
          Next
        End If

        If aoAnalysis.CurrentRQIndex.ResultsFixed2.TryGetValue(loSelection.Key, loFixedResults) Then
          Dim lnSegmentIndex As Integer = 0
          For Each loSegStat As ZaldaTix.Common.SegmentStats In loFixedResults.SegmentStats
            If loSegStat.Valid AndAlso Not loSegStat.LeaveOut Then
              loTable.Rows(lnSegmentIndex)(4) = loSegStat.Value.GetValue
            End If
            lnSegmentIndex += 1
          Next
        End If

        If aoAnalysis.CurrentRQIndex.ResultsFixed3.TryGetValue(loSelection.Key, loFixedResults) Then
          Dim lnSegmentIndex As Integer = 0
          For Each loSegStat As ZaldaTix.Common.SegmentStats In loFixedResults.SegmentStats
            If loSegStat.Valid AndAlso Not loSegStat.LeaveOut Then
              loTable.Rows(lnSegmentIndex)(5) = loSegStat.Value.GetValue
            End If
            lnSegmentIndex += 1
          Next
        End If

      End If

      Return loTable

    End Function

#End Region

#Region "Public Shared Function CreateResultsFullTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis) As DataTable"

    ''' <summary>
    ''' Returns one row per selected profile with its full-length statistic for the current index.
    ''' The columns are File, Profile, then one value column, or three for the combined indexes.
    ''' Value headers carry the continuous threshold's unit, except RN, which gets none. As in
    ''' CreateSelectionTable, Profile is filled only for IRI and is removed otherwise.
    ''' </summary>
    Public Shared Function CreateResultsFullTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis) As DataTable

      Dim loTable As New DataTable
      Dim loRow As DataRow
      Dim lsUnits As String = ""
      Dim loUnit As LORDATIX.Units.Unit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit

      ' The unit text stays empty when the threshold has no unit.
      If loUnit IsNot Nothing Then lsUnits = loUnit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
      loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
      loTable.Columns.Add(ZaldaTix.Languages.Strings.File, GetType(String))
      loTable.Columns.Add(ZaldaTix.Languages.Strings.Profile, GetType(String))

      Dim loRQIndex As ZaldaTix.Common.RideQualityIndex = aoAnalysis.RQIndex.GetValue
      Select Case loRQIndex
        Case ZaldaTix.Common.RideQualityIndex.HRI
          loTable.Columns.Add("HRI" & lsUnits, GetType(Single))
        Case ZaldaTix.Common.RideQualityIndex.HRIandIRI
          loTable.Columns.Add("HRI" & lsUnits, GetType(Single))
          loTable.Columns.Add("IRI - " & ZaldaTix.Languages.Strings.Left & lsUnits, GetType(Single))
          loTable.Columns.Add("IRI - " & ZaldaTix.Languages.Strings.Right & lsUnits, GetType(Single))
        Case ZaldaTix.Common.RideQualityIndex.IRI
          loTable.Columns.Add("IRI" & lsUnits, GetType(Single))
        Case ZaldaTix.Common.RideQualityIndex.MRI
          loTable.Columns.Add("MRI" & lsUnits, GetType(Single))
        Case ZaldaTix.Common.RideQualityIndex.MRIandIRI
          loTable.Columns.Add("MRI" & lsUnits, GetType(Single))
          loTable.Columns.Add("IRI - " & ZaldaTix.Languages.Strings.Left & lsUnits, GetType(Single))
          loTable.Columns.Add("IRI - " & ZaldaTix.Languages.Strings.Right & lsUnits, GetType(Single))
        Case ZaldaTix.Common.RideQualityIndex.RN
          loTable.Columns.Add("RN", GetType(Single))

      End Select

      'Formatting
      If aoAnalysis.SelectedProfiles.Count <> 0 Then
        ' This runs only when something is selected, since it reads the first selection's key. The
        ' display format of the first selection's results is applied to the whole column, so every
        ' row displays with that format.
        loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, aoAnalysis.CurrentRQIndex.ResultsFull1(aoAnalysis.SelectedProfiles.Item(0).Key).Statistic.DisplayFormat)
        ' More than three columns exist only for the combined indexes, which also have ResultsFull2 and
        ' ResultsFull3.
        If loTable.Columns.Count <> 3 Then
          loTable.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, aoAnalysis.CurrentRQIndex.ResultsFull2(aoAnalysis.SelectedProfiles.Item(0).Key).Statistic.DisplayFormat)
          loTable.Columns(4).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, aoAnalysis.CurrentRQIndex.ResultsFull3(aoAnalysis.SelectedProfiles.Item(0).Key).Statistic.DisplayFormat)
        End If
      End If

      For Each loSelection As ZaldaTix.Common.SelectedProfile In aoAnalysis.SelectedProfiles
        Dim loExpandedSelection As ZaldaTix.Common.ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)

        loRow = loTable.Rows.Add()
        loRow(0) = loExpandedSelection.File.Name
        If aoAnalysis.RQIndex.GetValue = ZaldaTix.Common.RideQualityIndex.IRI Then loRow(1) = loExpandedSelection.Profile.Name.GetValue
        loRow(2) = aoAnalysis.CurrentRQIndex.ResultsFull1(loSelection.Key).Statistic.GetValue

        ' A non-empty ResultsFull2 marks a combined index, which matches the five-column layout
        ' built above.
        If aoAnalysis.CurrentRQIndex.ResultsFull2.Count <> 0 Then
          loRow(3) = aoAnalysis.CurrentRQIndex.ResultsFull2(loSelection.Key).Statistic.GetValue
          loRow(4) = aoAnalysis.CurrentRQIndex.ResultsFull3(loSelection.Key).Statistic.GetValue
        End If

      Next loSelection

      ' Extended properties belong to their DataColumn objects. The formats therefore stay on the
      ' value columns when Profile is removed and those columns shift down to indexes 1 to 3.
      If aoAnalysis.RQIndex.GetValue <> ZaldaTix.Common.RideQualityIndex.IRI Then loTable.Columns.RemoveAt(1)

      Return loTable

    End Function

#End Region

#Region "Public Shared Function CreateResultsContinuousTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis, ByVal asSelectionKey As String, ByVal asHeaderSeparator As String) As DataTable"

    ''' <summary>
    ''' Lists the continuous deviation segments of one selection as start location, stop location
    ''' and index value. Each header joins its label to the location text or unit with
    ''' asHeaderSeparator.
    ''' </summary>
    Public Shared Function CreateResultsContinuousTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis, ByVal asSelectionKey As String, ByVal asHeaderSeparator As String) As DataTable

      Dim loFormatInfo As System.Globalization.NumberFormatInfo
      Dim lsUnits As String = ""
      Dim loUnit As LORDATIX.Units.Unit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit

      If loUnit IsNot Nothing Then lsUnits = loUnit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

      Dim loTable As New DataTable
      loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
      Dim loStartLocationColumn As DataColumn = loTable.Columns.Add(ZaldaTix.Languages.Strings.LocationStart & asHeaderSeparator & ZaldaTix.Common.Workspace.Project.LocationText, GetType(Single))
      Dim loStopLocationColumn As DataColumn = loTable.Columns.Add(ZaldaTix.Languages.Strings.LocationStop & asHeaderSeparator & ZaldaTix.Common.Workspace.Project.LocationText, GetType(Single))
      Dim loValueColumn As DataColumn = loTable.Columns.Add(ZaldaTix.Common.RQIndexType.ToString(aoAnalysis.RQIndex.GetValue) & asHeaderSeparator & lsUnits, GetType(Single))

      Dim loRQContinuousResult As ZaldaTix.Common.Analyses.RQ.ResultsContinuous = Nothing

      ' Without a continuous result for the key, or with no segments, the table is returned with
      ' its three columns but no rows or formats. This check also guards the DeviationSegments(0)
      ' read below.
      If aoAnalysis.CurrentRQIndex.ResultsContinuous.TryGetValue(asSelectionKey, loRQContinuousResult) = False OrElse loRQContinuousResult.DeviationSegments.Count <= 0 Then Return loTable

      ' Milepost projects pass 4 to Utils.CreateNumberFormatInfo, and other projects derive the
      ' format from the project's distance unit. Both location columns share one format object.
      If ZaldaTix.Common.Workspace.Project.UsingMileposts.GetValue() Then
        loFormatInfo = Utils.CreateNumberFormatInfo(4)
        loStartLocationColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)
        loStopLocationColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)
      Else
        loFormatInfo = Utils.CreateNumberFormatInfo(ZaldaTix.Common.Workspace.Project.DistanceUnit)
        loStartLocationColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)
        loStopLocationColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)
      End If

      ' The value format is taken from the first segment and applies to every row.
      loFormatInfo = loRQContinuousResult.DeviationSegments(0).Value.DisplayFormat
      loValueColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)

      Dim loElemFile As LORDATIX.Profiles.DataFile = aoAnalysis.SelectedProfiles(asSelectionKey).Expand(aoAnalysis.FilesReadOnly).File

      For Each loSegStat As ZaldaTix.Common.SegmentStats In loRQContinuousResult.DeviationSegments
        Dim loRow As DataRow = loTable.Rows.Add()
        loRow(0) = Utils.GetLocationValue(loElemFile, loSegStat.StartIndex.GetValue)
        loRow(1) = Utils.GetLocationValue(loElemFile, loSegStat.StopIndex.GetValue)
        ' When the threshold has a unit, values are converted to it so they agree with the unit in
        ' the header. Otherwise the stored value is written unchanged.
        If loUnit Is Nothing Then
          loRow(2) = loSegStat.Value.GetValue()
        Else
          loRow(2) = loSegStat.Value.GetValue(loUnit.ID)
        End If
      Next

      Return loTable

    End Function

#End Region

  End Class

End Namespace

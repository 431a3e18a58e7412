Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.RQ
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles
Imports LORDATIX.Units

Namespace Analyses.SAM
  Public NotInheritable Class Tables

    Private Sub New()
    End Sub

#Region "  Enums  "

    Public Enum eSAMContinuousTableColumn
      DistanceStart
      DistanceStop
      Value
      StartLatitude
      StartLongitude
      StopLatitude
      StopLongitude
    End Enum

#End Region

#Region "  Factory Methods  "

    Public Shared Function CreateHistogramTable(
                             aInputs As RideQualityInputs,
                             aBeforeGrinding As HistogramResults,
                             aAfterGrinding As HistogramResults,
                             asHeaderSeparator As String) As DataTable
      Dim row As DataRow = Nothing
      Dim table As New DataTable
      table.Locale = System.Globalization.CultureInfo.CurrentCulture

      Dim format As System.Globalization.NumberFormatInfo
      Dim tmp As String
      With aInputs.Threshold
        Dim rqi = RQIndexType.ToString(aInputs.RideQualityIndex)
        format = .DisplayFormat
        tmp = asHeaderSeparator
        If .HasUnits Then
          tmp &= .Unit.ToString(UnitFormat.LongNameParantheses)
        End If
        table.Columns.Add(Strings.Max & " " & rqi & tmp, GetType(System.Object)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
        table.Columns.Add(Strings.Min & " " & rqi & tmp, GetType(Single)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      End With
      format = Utils.CreateNumberFormatInfo(2)
      table.Columns.Add(
                  Strings.NoGrinding & asHeaderSeparator & "(%)", GetType(Single)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      format = Utils.CreateNumberFormatInfo(0)
      tmp = Strings.NoGrinding & asHeaderSeparator & aBeforeGrinding.TotalDistanceBad.Unit.ToString(UnitFormat.LongNameParantheses)
      table.Columns.Add(tmp, GetType(Single)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)

      If aAfterGrinding IsNot Nothing Then
        format = Utils.CreateNumberFormatInfo(2)
        table.Columns.Add(
                    Strings.AfterGrinding & asHeaderSeparator & "(%)", GetType(Single)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
        format = Utils.CreateNumberFormatInfo(0)
        tmp = Strings.AfterGrinding & asHeaderSeparator & aAfterGrinding.TotalDistanceBad.Unit.ToString(UnitFormat.LongNameParantheses)
        table.Columns.Add(tmp, GetType(Single)).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      End If
      For iIndex As Integer = aBeforeGrinding.Statistic.Length - 1 To 0 Step -1
        If iIndex = aBeforeGrinding.Statistic.Length - 1 Then
          If Not aBeforeGrinding.UpperBoundCapped.GetValue Then
            row = table.Rows.Add()
            row(0) = "∞"
            row(1) = aBeforeGrinding.LowerBounds.GetValue(iIndex)
          End If
        ElseIf iIndex = 0 Then
          If Not aBeforeGrinding.LowerBoundCapped.GetValue Then
            row = table.Rows.Add()
            row(0) = aBeforeGrinding.UpperBounds.GetValue(iIndex)
            row(1) = "0"
          End If
        Else
          row = table.Rows.Add()
          row(1) = aBeforeGrinding.LowerBounds.GetValue(iIndex)
          row(0) = aBeforeGrinding.UpperBounds.GetValue(iIndex)
        End If
        If row IsNot Nothing Then
          row(2) = aBeforeGrinding.Statistic.GetValue(iIndex)
          row(3) = aBeforeGrinding.Distance.GetValue(iIndex)
          If aAfterGrinding IsNot Nothing Then
            row(4) = aAfterGrinding.Statistic.GetValue(iIndex)
            row(5) = aAfterGrinding.Distance.GetValue(iIndex)
          End If
          row = Nothing
        End If
      Next
      Return table
    End Function

    Public Shared Function CreateResultsContinuousTable(
                             aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                             aoResult As Global.ZaldaTix.Common.Analyses.RQ.ResultsContinuous,
                             aoInputs As RideQualityInputs,
                             asHeaderSeparator As String) As DataTable
      Dim table As New DataTable
      Dim format As System.Globalization.NumberFormatInfo
      Dim oFile As DataFile
      Dim riType As String = RQIndexType.ToString(aoInputs.RideQualityIndex)
      table.Locale = System.Globalization.CultureInfo.CurrentCulture
      table.Columns.Add(Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText, GetType(Single))
      table.Columns.Add(Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText, GetType(Single))
      If aoInputs.Threshold.HasUnits Then
        table.Columns.Add(
          riType & asHeaderSeparator & aoInputs.Threshold.Unit.ToString(UnitFormat.LongNameParantheses), GetType(Single))
      Else
        table.Columns.Add(riType, GetType(Single))
      End If
      If Workspace.Project.UsingMileposts.GetValue Then
        format = Utils.CreateNumberFormatInfo(4)
      Else
        format = Utils.CreateNumberFormatInfo(Workspace.Project.DistanceUnit)
      End If
      table.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      table.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      format = aoInputs.Threshold.DisplayFormat
      table.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      oFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File
      For Each segment In aoResult.DeviationSegments
        Dim Row = table.Rows.Add()
        Row(0) = Utils.GetLocationValue(oFile, segment.StartIndex.GetValue)
        Row(1) = Utils.GetLocationValue(oFile, segment.StopIndex.GetValue)
        Row(2) = segment.Value.GetValue
      Next
      Return table
    End Function

    Public Shared Function CreateContinuousTableWithCoordinates(
                             aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                             aoResult As Global.ZaldaTix.Common.Analyses.RQ.ResultsContinuous,
                             aoInputs As RideQualityInputs,
                             asHeaderSeparator As String) _
                                                         As DataTable

      Dim oTable = CreateResultsContinuousTable(aoAnalysis, aoResult, aoInputs, asHeaderSeparator)

      oTable.Columns.Add("StartLatitude", GetType(Single))
      oTable.Columns.Add("StartLongitude", GetType(Single))
      oTable.Columns.Add("StopLatitude", GetType(Single))
      oTable.Columns.Add("StopLongitude", GetType(Single))

      Dim coll = aoResult.DeviationSegments
      For i = 0 To coll.Count - 1
        oTable.Rows(i)(3) = coll(i).Route.First.Y
        oTable.Rows(i)(4) = coll(i).Route.First.X
        oTable.Rows(i)(5) = coll(i).Route.Last.Y
        oTable.Rows(i)(6) = coll(i).Route.Last.X
      Next

      Return oTable
    End Function

    Public Shared Function CreateResultsFixedTable(
                             aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                             asHeaderSeparator As String,
                             aiItemNumber As eSAMResultItemNumber) As DataTable
      Dim table As DataTable
      Dim format As System.Globalization.NumberFormatInfo
      Dim oFile As DataFile
      Dim riType As String

      If Workspace.Project.UsingMileposts.GetValue Then
        format = Utils.CreateNumberFormatInfo(4)
      Else
        format = Utils.CreateNumberFormatInfo(Workspace.Project.DistanceUnit)
      End If
      riType = RQIndexType.ToString(aoAnalysis.SelectedFixedInterval.RideQualityIndex)
      table = New DataTable
      table.Locale = System.Globalization.CultureInfo.CurrentCulture
      table.Columns.Add("LocationStart", GetType(Single))
      table.Columns(0).Caption = Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText
      table.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      table.Columns.Add("LocationStop", GetType(Single))
      table.Columns(1).Caption = Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText
      table.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      table.Columns.Add("Length", GetType(Single))
      table.Columns(2).Caption = Strings.Length & asHeaderSeparator & aoAnalysis.SelectedFixedInterval.SegmentLength.Unit.ToString(UnitFormat.LongNameParantheses)
      table.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      format = aoAnalysis.SelectedFixedInterval.Threshold.DisplayFormat
      table.Columns.Add(Strings.NoGrinding, GetType(Single))
      If aoAnalysis.SelectedFixedInterval.Threshold.HasUnits Then
        table.Columns(3).Caption = Strings.NoGrinding & _
          asHeaderSeparator & riType & _
          " " & aoAnalysis.SelectedFixedInterval.Threshold.Unit.ToString(UnitFormat.LongNameParantheses)
      Else
        table.Columns(3).Caption = Strings.NoGrinding & asHeaderSeparator & riType
      End If
      table.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
      table.Columns.Add("NoGrindingDefects", GetType(Integer))
      table.Columns(4).Caption = Strings.NoGrinding & asHeaderSeparator & Strings.Defects
      If aoAnalysis.Grinded Then
        table.Columns.Add(Strings.AfterGrinding, GetType(Single))
        If aoAnalysis.SelectedFixedInterval.Threshold.HasUnits Then
          table.Columns(5).Caption = Strings.AfterGrinding & _
            asHeaderSeparator & _
            riType & " " & aoAnalysis.SelectedFixedInterval.Threshold.Unit.ToString(UnitFormat.LongNameParantheses)
        Else
          table.Columns(5).Caption = Strings.AfterGrinding & _
            asHeaderSeparator & _
            riType
        End If
        table.Columns(5).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, format)
        table.Columns.Add("AfterGrindingDefects", GetType(Integer))
        table.Columns(6).Caption = Strings.AfterGrinding & asHeaderSeparator & Strings.Defects
      End If
      oFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File
      For Each segment In aoAnalysis.Results.RQFixed(aiItemNumber, False).SegmentStats
        If segment.Valid AndAlso Not segment.LeaveOut Then
          Dim row = table.Rows.Add()
          row(0) = Utils.GetLocationValue(oFile, segment.StartIndex.GetValue)
          row(1) = Utils.GetLocationValue(oFile, segment.StopIndex.GetValue)
          row(2) = segment.Length.GetValue
          row(3) = segment.Value.GetValue
          row(4) = segment.Value2
        End If
      Next
      If aoAnalysis.Grinded Then
        Dim i As Integer
        For Each segment In aoAnalysis.Results.RQFixed(aiItemNumber, True).SegmentStats
          If segment.Valid AndAlso Not segment.LeaveOut Then
            table.Rows(i)(5) = segment.Value.GetValue
            table.Rows(i)(6) = segment.Value2
            i += 1
          End If
        Next
      End If
      Return table
    End Function

    Public Shared Function CreateSelectionTable(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis) As DataTable
      Dim result As New DataTable
      Dim oExpanded As ExpandedSelection

      result.Locale = System.Globalization.CultureInfo.CurrentCulture

      result.Columns.Add(Strings.File, GetType(System.String))
      result.Columns.Add(Strings.Section, GetType(System.String))
      result.Columns.Add(Strings.Apply250Filter, GetType(System.String))

      For Each sel In aoAnalysis.SelectedProfiles
        oExpanded = sel.Expand(aoAnalysis.FilesReadOnly)
        Dim row = result.Rows.Add()
        row(0) = oExpanded.File.Name
        row(1) = oExpanded.Section.Name
        row(2) = sel.WavelengthFilterInputs.Apply250Filter.ToString
      Next

      Return result

    End Function

#End Region

  End Class
End Namespace

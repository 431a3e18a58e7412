' Shared helpers for report charts and tables: culture-based number formats, tab-separated text
' export of ChartTable and DataTable data, chart template choice, and event-marker labels. The
' location helpers choose between milepost and distance values from Common.Workspace settings read
' at call time, so the same index can give different numbers after the option changes.
' ShowEventMarkers works with two chart groups: Group0 holds the profile series and supplies the
' minimum X, while Group1 receives the event labels and a hidden anchor series.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports LORDATIX.Units
Imports C1.Win.C1Chart

''' <summary>
''' Utility functions for setting up and populating charts.
''' </summary>
Public NotInheritable Class Utils

	''' <summary>
	''' Checked only after each file's markers have been added, so the final label count can go past
	''' this limit by up to one file's events.
	''' </summary>
	Private Const EventLimit As Integer = 5000

    ''' <summary>
    ''' DataColumn.ExtendedProperties keys: the column's number format (key 0, read by GridEx) and
    ''' the title of the file the column comes from.
    ''' </summary>
    Friend Const EPND_TYPEFORMAT As Integer = 0
    Friend Const EPND_FILETITLE As Integer = 1

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new CultureInfo built from the current name gives a writable NumberFormatInfo, so changing
    ''' the decimal digits leaves the shared current culture untouched.
    ''' </summary>
    Friend Shared Function CreateNumberFormatInfo(aiPrecision As Integer) As NumberFormatInfo
        Dim loNumberFormat As NumberFormatInfo = New CultureInfo(CultureInfo.CurrentCulture.Name).NumberFormat
        loNumberFormat.NumberDecimalDigits = aiPrecision
        Return loNumberFormat
    End Function

    ''' <summary>
    ''' Same as the precision overload, but the digit count comes from the unit's DecimalDigits.
    ''' </summary>
    Friend Shared Function CreateNumberFormatInfo(aiUnit As eUnit) As NumberFormatInfo
        Dim loNumberFormat As NumberFormatInfo = New CultureInfo(CultureInfo.CurrentCulture.Name).NumberFormat
        loNumberFormat.NumberDecimalDigits = UnitConversion.Units(aiUnit).DecimalDigits
        Return loNumberFormat
    End Function

    ''' <summary>
    ''' Convert a ChartTable to Excel Text format.
    ''' </summary>
    Friend Shared Sub ChartTableToText(aoTable As ChartTable, aoTextWriter As TextWriter)
        ' The row count is taken from the first column's length, so Values needs at least one
        ' column and all columns should be as long as the first. Each output line is tab-separated
        ' with a header of titles.
        Dim lStringList As New List(Of String)(aoTable.Values.Count)

        With aoTextWriter
            .WriteLine(String.Join(vbTab, aoTable.Titles))
            For index As Integer = 0 To aoTable.Values(0).Length - 1
                lStringList.Clear()
                If aoTable.LeaveOutStatus Is Nothing Then
                    For onCol As Integer = 0 To aoTable.Values.Count - 1
                        lStringList.Add(CStr(aoTable.Values(onCol).GetValue(index)))
                    Next
                Else
                    For onCol As Integer = 0 To aoTable.Values.Count - 1
                        ' The status is checked per row, not per column, so a whole row is either
                        ' written or skipped. For example, LeaveOutStatus {0,1,0} writes rows 0
                        ' and 2. Any nonzero status counts as left out.
                        If aoTable.LeaveOutStatus(index) = 0 Then
                            lStringList.Add(CStr(aoTable.Values(onCol).GetValue(index)))
                        End If
                    Next
                End If
                ' Rows that produced no cells are skipped rather than written as empty lines.
                If lStringList.Count <> 0 Then .WriteLine(String.Join(vbTab, lStringList))
            Next
        End With
    End Sub


    ''' <summary>
    ''' Generate Output from a Data Table.
    ''' </summary>
    Friend Shared Sub SaveDataTableToStream(aoTable As DataTable, aoTextWriter As TextWriter)
        'Build columns
        With aoTable
            'Header
            For index As Integer = 0 To .Columns.Count - 1
                ' The header uses each column's Caption, not its ColumnName, so captions set by
                ' table builders such as CreateSectionsTable appear in the output.
                If index > 0 Then aoTextWriter.Write(ControlChars.Tab)
                aoTextWriter.Write(.Columns(index).Caption)
            Next
            aoTextWriter.Write(ControlChars.NewLine)
            'Rows
            For Each row As DataRow In .Rows
                For onCol As Integer = 0 To .Columns.Count - 1
                    If onCol > 0 Then aoTextWriter.Write(ControlChars.Tab)
                    ' Null cells become empty fields between the tabs, so column positions stay
                    ' aligned.
                    If row.IsNull(onCol) Then
                        aoTextWriter.Write("")
                    Else
                        aoTextWriter.Write(CStr(row(onCol)))
                    End If
                Next
                aoTextWriter.Write(ControlChars.NewLine)
            Next
        End With
    End Sub

    Friend Shared Sub AddLocationsToChart(aoFile As DataFile, aiStartIndex As Integer, aiStopIndex As Integer, aoChartDataSeries As ChartDataSeries)
        ' Fills only X. The series' Y data must be supplied separately with a matching length.
        aoChartDataSeries.X.CopyDataIn(GetLocations(aoFile, aiStartIndex, aiStopIndex))
    End Sub

    ''' <summary>
    ''' Returns the current chart color template based on the user settings.
    ''' </summary>
    Public Shared Function GetChartTemplate(ByVal abPrinting As Boolean) As ChartTemplate

        ' The alternate template at index 1 is used only when printing with that option on. Every
        ' other case uses index 0.
        If abPrinting Then
            If Common.Workspace.Options.UseAltChartTemplateForPrinting Then
                Return Common.Workspace.Options.ChartColorTemplates(1)
            Else
                Return Common.Workspace.Options.ChartColorTemplates(0)
            End If
        Else
            Return Common.Workspace.Options.ChartColorTemplates(0)
        End If

    End Function

    ''' <summary>
    ''' Only status 1 is turned into NaN, which breaks the plotted line at that point. The status
    ''' list must be at least as long as afValues.
    ''' </summary>
    Friend Shared Sub RemoveLeaveOuts(afValues As Single(), aiLeaveOutStatus As IReadOnlyCollection(Of Integer))
        For index As Integer = 0 To afValues.Length - 1
            If aiLeaveOutStatus(index) = 1 Then afValues(index) = Single.NaN
        Next index
    End Sub

    Public Shared Sub ShowEventMarkers(aoSelections As Common.SelectedProfileCollection, aoChart As ChartEx)
        ' When events are off, nothing is touched, including any existing labels.
        If Common.Workspace.Project.ShowEvents.GetValue Then
            Dim loFilesAdded As New HashSet(Of String)
            Dim loExpandedSelection As Common.ExpandedSelection

            Dim lsAxisDescription As String = aoChart.ChartArea.AxisX.Text
            Dim loLabels As LabelsCollection = aoChart.ChartLabels.LabelsCollection

            aoChart.SuspendPainting()
            loLabels.Clear()

            ' If Group1 has no series, it gets a single hidden point at Group0's minimum X,
            ' outside the legend. ViewerCharts clears Group1 before calling, so this runs on each
            ' refresh there.
            If aoChart.ChartGroups.Group1.ChartData.SeriesList.Count = 0 Then
                aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
                Dim loSeries As ChartDataSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries
                loSeries.LegendEntry = False
                loSeries.Display = SeriesDisplayEnum.Hide
                loSeries.PointData.Length = 1
                loSeries.X(0) = FindChartMinX(aoChart.ChartGroups.Group0.ChartData)
            End If

            For Each loSelection As Common.SelectedProfile In aoSelections

                'Prevent an event from being added twice
                If loFilesAdded.Add(loSelection.FileKey.GetValue) Then
                    ' The HashSet keeps each file to one pass. Only the first selection seen for a
                    ' file decides the section range whose events are shown.
                    loExpandedSelection = loSelection.Expand(Common.Workspace.Project.Files.AsReadOnlyDictionary)
                    Call ReportUtils.ShowEventMarkers(loLabels, lsAxisDescription, loExpandedSelection.File, loExpandedSelection.Section.StartIndex, loExpandedSelection.Section.StopIndex, Common.Workspace.Project.CreateUnitInfo)

                    'Prevent an excessive number of events being populated
                    If loLabels.Count > EventLimit Then Exit For

                End If
            Next
            aoChart.ResumePainting()
        End If
    End Sub

    ''' <summary>
    ''' Returns text in the file's own formatting for the milepost or distance channel, with no unit
    ''' conversion.
    ''' </summary>
    Public Shared Function LocationValueToText(aoFile As DataFile, aiIndex As Integer) As String
        If Common.Workspace.Project.UsingMileposts.GetValue Then
            Return aoFile.Mileposts.ToString(aiIndex)
        Else
            Return aoFile.Distance.ToString(aiIndex)
        End If
    End Function

    Public Shared Function GetLocations(aoFile As DataFile, aiStartIndex As Integer, aiStopIndex As Integer) As Double()
        If Common.Workspace.Project.UsingMileposts.GetValue Then
            ' This overload reads the workspace Options metric flag in milepost mode and the
            ' project distance unit otherwise.
            Return aoFile.GetMilepostArray(aiStartIndex, aiStopIndex, Common.Workspace.Options.UseMetric)
        Else
            Return aoFile.GetDistanceArray(aiStartIndex, aiStopIndex, Common.Workspace.Project.DistanceUnit)
        End If
    End Function

    ''' <summary>
    ''' Same choice as the overload above, but driven entirely by aUnits instead of workspace state.
    ''' </summary>
    Public Shared Function GetLocations(aoFile As DataFile, aiStartIndex As Integer, aiStopIndex As Integer, aUnits As Common.UnitInformation) As Double()
        If aUnits.UsingMileposts Then
            Return aoFile.GetMilepostArray(aiStartIndex, aiStopIndex, aUnits.UsingMetric)
        Else
            Return aoFile.GetDistanceArray(aiStartIndex, aiStopIndex, aUnits.DistanceUnit)
        End If
    End Function

    ''' <summary>
    ''' Returns the stored value at the index without unit conversion, unlike the array helpers that
    ''' take a unit.
    ''' </summary>
    Public Shared Function GetLocationValue(aoFile As DataFile, aiIndex As Integer) As Double
        If Common.Workspace.Project.UsingMileposts.GetValue Then
            Return aoFile.Mileposts.GetValue(aiIndex)
        Else
            Return aoFile.Distance.GetValue(aiIndex)
        End If
    End Function

    Public Shared Function SegmentToString(aoSegment As Common.Segment, aoFile As DataFile) As String
        Dim loNumberFormatInfo As NumberFormatInfo

        ' Precision comes from the file's distance unit even when mileposts are shown. With 2
        ' digits in an en-US culture, 12.5 and 40 become "12.50 to 40.00".
        loNumberFormatInfo = Utils.CreateNumberFormatInfo(aoFile.Distance.Unit.ID)

        Return GetLocationValue(aoFile, aoSegment.StartIndex.GetValue).ToString("n", loNumberFormatInfo) & " to " & _
                     GetLocationValue(aoFile, aoSegment.StopIndex.GetValue).ToString("n", loNumberFormatInfo)
    End Function

    ''' <summary>
    ''' This and FindChartMaxX read the extent of the whole ChartData across its series.
    ''' </summary>
    Public Shared Function FindChartMinX(aChartData As ChartData) As Double
        Return aChartData.MinX
    End Function

    Public Shared Function FindChartMaxX(aChartData As ChartData) As Double
        Return aChartData.MaxX
    End Function

End Class 'Utils

' Builds the chart and table data that OWL analysis reports draw on, reading files through each
' selected profile's expanded selection. CollectContinuousProfiles pairs location series with WIM
' index series for the before-grinding results and, when the analysis' Ground flag is set, for the
' after-grinding results as well. CreateResultsTable turns a results object's acceptable segments
' into start and stop locations, formatted for mileposts or for the project's distance unit.
' CreateSelectionTable lists the file and section of every selected profile. The methods share no
' state and read project settings from Workspace each time they are called.
Imports LORDATIX.Profiles
Imports LORDATIX.Common
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Common.Analyses.AutoCorrelation
Imports LORDATIX.Reports.PDF
Imports ZaldaTix.Languages
Imports LORDATIX.Units

Namespace Analyses.OWL

    ''' <summary>
    ''' Holds only shared methods; the private constructor keeps callers from creating instances.
    ''' </summary>
    Public NotInheritable Class Tables

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Titles and Values are filled in step, one title for each value list, so Titles index i
        ''' names Values index i. The result holds two pairs, or four when Ground is set, and each
        ''' pair is a location series followed by its WIM index series.
        ''' </summary>
        Public Shared Function CollectContinuousProfiles(ByVal aoAnalysis As Common.Analyses.OWL.Analysis) As ChartTable

            Dim lsYLabel As String = ""
            Dim loUnit As Unit
            Dim loChartTable As New ChartTable
            Dim loSelection As ExpandedSelection
            Dim lafValues() As Single

            ' Only the first selected profile is expanded, and its file supplies the locations for
            ' both result sets.
            loSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)

            ' The before-grinding unit drives both the axis label and the value conversion for
            ' both series; with no unit the label stays empty and GetValues is passed Nothing.
            loUnit = aoAnalysis.BeforeGrindingResults.WIMIndexCropped.Unit
            If Not loUnit Is Nothing Then
                lsYLabel = loUnit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            End If

            loChartTable.Titles.Add(Workspace.Project.LocationText)
            ' Locations span the result set's uncropped start and stop indices, while the values
            ' come from its cropped WIM index.
            loChartTable.Values.Add(Utils.GetLocations(loSelection.File, aoAnalysis.BeforeGrindingResults.UncroppedStartIndex.GetValue(), aoAnalysis.BeforeGrindingResults.UncroppedStopIndex.GetValue))
            lafValues = aoAnalysis.BeforeGrindingResults.WIMIndexCropped.GetValues(loUnit)

            loChartTable.Titles.Add(Strings.NoGrinding & " - " & Strings.WIMIndex & lsYLabel)
            loChartTable.Values.Add(lafValues)
            If aoAnalysis.Ground Then
                loChartTable.Titles.Add(Workspace.Project.LocationText)
                loChartTable.Values.Add(Utils.GetLocations(loSelection.File, aoAnalysis.AfterGrindingResults.UncroppedStartIndex.GetValue(), aoAnalysis.AfterGrindingResults.UncroppedStopIndex.GetValue))
                lafValues = aoAnalysis.AfterGrindingResults.WIMIndexCropped.GetValues(loUnit)

                loChartTable.Titles.Add(Strings.AfterGrinding & " - " & Strings.WIMIndex & lsYLabel)
                loChartTable.Values.Add(lafValues)
            End If
            Return loChartTable
        End Function
        ''' <summary>
        ''' Adds one row per acceptable segment in aoResults, with start and stop locations in
        ''' Single columns; an empty segment list yields a table with headers only. Each header
        ''' joins the label, asHeaderSeparator and the project's location text.
        ''' </summary>
        Public Shared Function CreateResultsTable(ByVal aoAnalysis As Common.Analyses.OWL.Analysis, ByVal aoResults As Results, ByVal asHeaderSeparator As String) As Data.DataTable

            Dim loSourceFile As LORDATIX.Profiles.DataFile
            Dim loDataTable As New Data.DataTable
            loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

            loDataTable.Columns.Add(Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText, GetType(Single))
            loDataTable.Columns.Add(Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText, GetType(Single))

            ' Milepost projects format both columns with a fixed argument, and other projects
            ' build the format from the distance unit; in both cases one format object is shared
            ' by the two columns.
            If Workspace.Project.UsingMileposts.GetValue() = True Then
                Dim loNumberFormatInfo As Globalization.NumberFormatInfo
                loNumberFormatInfo = Utils.CreateNumberFormatInfo(4)
                loDataTable.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
                loDataTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
            Else
                Dim loNumberFormatInfo As Globalization.NumberFormatInfo
                loNumberFormatInfo = Utils.CreateNumberFormatInfo(Workspace.Project.DistanceUnit)
                loDataTable.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
                loDataTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
            End If
            ' Segment indices are turned into locations against the first selected profile's file,
            ' not each segment's own source.
            loSourceFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File

            Dim loSegment As SegmentStats
            Dim llRow As Data.DataRow
            For Each loSegment In aoResults.AcceptableSegments
                llRow = loDataTable.Rows.Add()
                llRow(0) = Utils.GetLocationValue(loSourceFile, loSegment.StartIndex.GetValue)
                llRow(1) = Utils.GetLocationValue(loSourceFile, loSegment.StopIndex.GetValue)
            Next
            Return loDataTable

        End Function
        ''' <summary>
        ''' Accepts any IAnalysis and writes one row per selected profile, in selection order,
        ''' holding the expanded file and section names as strings; with no selection the table has
        ''' no rows.
        ''' </summary>
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As Common.IAnalysis) As Data.DataTable

            Dim loSelectionTable As New Data.DataTable

            loSelectionTable.Locale = Globalization.CultureInfo.CurrentCulture
            loSelectionTable.Columns.Add(Strings.File, GetType(String))
            loSelectionTable.Columns.Add(Strings.Section, GetType(String))

            Dim loSelection As ExpandedSelection

            Dim llRow As Data.DataRow
            For Each loProfile In aoAnalysis.SelectedProfiles
                loSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
                llRow = loSelectionTable.Rows.Add()
                llRow.Item(0) = loSelection.File.Name
                llRow.Item(1) = loSelection.Section.Name
            Next

            Return loSelectionTable

        End Function

    End Class


End Namespace

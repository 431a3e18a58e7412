Option Explicit On
Option Strict On
Option Infer Off

Imports System.Linq
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports C1.Win.C1Chart

''' <summary>
''' Utility functions for setting up and populating viewer charts.
''' </summary>
Public NotInheritable Class ViewerCharts

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds a new series based on the given parameters.
    ''' </summary>
    ''' <param name="aoSelection">The selected profile to add.</param>
    ''' <param name="aoChart">The chart to add the series to.</param>
    Public Shared Sub AddSelection(aoSelection As Common.SelectedProfile, aoChart As ChartEx)
        'Add the series to the chart
        Dim loExpanded As Common.ExpandedSelection = aoSelection.Expand(Common.Workspace.Project.Files.AsReadOnlyDictionary)
        ' An empty ProfileKey stands for the whole file, so every profile in it is added as its
        ' own selection under the same file key.
        If aoSelection.ProfileKey.GetValue.Length = 0 Then
            'Add everything in the section
            For Each loProfile As Profile In loExpanded.File.Profiles
                AddSelection(New Common.SelectedProfile(aoSelection.FileKey.GetValue, loProfile.Key), aoChart)
            Next
            Exit Sub
        End If

        ' Later lookups find this series by comparing its Tag with the selection key.
        Dim loSeries As ChartDataSeries = aoChart.AddSeriesWithStyle(aoSelection.Key)

        ' The label is the title and the section name joined by "_".
        loSeries.Label = loExpanded.Title & "_" & loExpanded.Section.Name

        ' X and Y are taken from the same section key, so both arrays cover the same points.
        If Common.Workspace.Project.UsingMileposts.GetValue() Then
            Dim lafX As Double() = loExpanded.File.GetMilepostArray(aoSelection.SectionKey.GetValue(), _
                                  Common.Workspace.Project.UsingMetric.GetValue())
            loSeries.X.CopyDataIn(lafX)

            Dim lafY As Single() = loExpanded.File.GetElevationArray(aoSelection.ProfileKey.GetValue(), aoSelection.SectionKey.GetValue(), _
                             Common.Workspace.Project.ElevationUnit)
            loSeries.Y.CopyDataIn(lafY)
        Else
            Dim lafX As Double() = loExpanded.File.GetDistanceArray(aoSelection.SectionKey.GetValue(), Common.Workspace.Project.DistanceUnit)
            loSeries.X.CopyDataIn(lafX)

            Dim lafY As Single() = loExpanded.File.GetElevationArray(aoSelection.ProfileKey.GetValue(), aoSelection.SectionKey.GetValue(), _
                             Common.Workspace.Project.ElevationUnit)
            loSeries.Y.CopyDataIn(lafY)
        End If
        ' The image is updated before the axes are formatted, so the annotation is formatted after
        ' the new data is in place.
        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        ' Refreshes the legend and the event markers for the new series count.
        SeriesCountChanged(aoChart)

    End Sub

    ''' <summary>
    ''' Refreshes the data of series that already exist for this file's selections. A selection
    ''' without a matching series is skipped, not added.
    ''' </summary>
    Public Shared Sub UpdateSelection(aoFile As DataFile, aoChart As ChartEx)

        aoChart.SuspendPainting()

        For Each loSelection As Common.SelectedProfile In Common.Workspace.Project.Viewer.SelectedProfiles.Where(Function(item As Common.SelectedProfile) (item.FileKey.GetValue() = aoFile.Key.GetValue()))
            Dim loExpanded As Common.ExpandedSelection = loSelection.Expand(Common.Workspace.Project.Files.AsReadOnlyDictionary)

            Dim loSeries As ChartDataSeries = Nothing
            Dim lsKey As String
            'For updates the number of profiles in the file have not changed.  However, the section
            'within the profiles may have.  Have to find the data series that corresponiding to the file
            'an profile so that the data can be updated.
            lsKey = loSelection.Key
            For index As Integer = 0 To aoChart.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList(index)
                If CStr(loSeries.Tag) = lsKey Then
                    Exit For
                End If
                ' Reset after each miss, so loSeries is Nothing after the loop when no Tag
                ' matches.
                loSeries = Nothing
            Next

            If Not loSeries Is Nothing Then
                loSeries.Label = loExpanded.Title & "_" & loExpanded.Section.Name

                If Common.Workspace.Project.UsingMileposts.GetValue() Then
                    Dim lafX As Double() = aoFile.GetMilepostArray(loSelection.SectionKey.GetValue(), Common.Workspace.Project.UsingMetric.GetValue())
                    loSeries.X.CopyDataIn(lafX)

                    Dim lafY As Single() = aoFile.GetElevationArray(loSelection.ProfileKey.GetValue(), loSelection.SectionKey.GetValue(), Common.Workspace.Project.ElevationUnit)
                    loSeries.Y.CopyDataIn(lafY)
                Else
                    Dim lafX As Double() = loExpanded.File.GetDistanceArray(loSelection.SectionKey.GetValue(), Common.Workspace.Project.DistanceUnit)
                    loSeries.X.CopyDataIn(lafX)

                    Dim lafY As Single() = aoFile.GetElevationArray(loSelection.ProfileKey.GetValue(), loSelection.SectionKey.GetValue(), Common.Workspace.Project.ElevationUnit)
                    loSeries.Y.CopyDataIn(lafY)
                End If
            End If
        Next

        'Only the profiles from a single file can be selected at one time.  Only the events from one file can be considered.
        If Common.Workspace.Project.ShowEvents.GetValue Then
            'Selection may not have changed.
            aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()
            Call Utils.ShowEventMarkers(Common.Workspace.Project.Viewer.SelectedProfiles, aoChart)
        End If

        aoChart.UpdateImage()
        aoChart.ResumePainting()

    End Sub

    ''' <summary>
    ''' Draws or updates the given chart based on the current selections.
    ''' </summary>
    ''' <param name="aoChart">
    ''' The chart to draw or update.
    ''' </param>
    ''' <param name="abUpdateOnly">
    ''' If True, only series that are not already present are added. If False, the
    ''' chart is cleared before the series are drawn.
    ''' </param>
    Public Shared Sub DrawChart(aoChart As ChartEx, abUpdateOnly As Boolean, abPrinting As Boolean)
        DrawChart(aoChart, abUpdateOnly, Common.Workspace.Project.Viewer.SelectedProfiles, abPrinting)
        ' Refreshes the legend and event markers once, after all series are drawn.
        SeriesCountChanged(aoChart)
    End Sub

    Private Shared Sub DrawChart(aoChart As ChartEx, abUpdateOnly As Boolean, aoSelections As Common.SelectedProfileCollection, abPrinting As Boolean)

        Dim loColorTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
        Dim lbFound As Boolean

        aoChart.SuspendPainting()
        ' Applies the color template before any series are added.
        aoChart.Initialize(False, loColorTemplate)

        ' A full redraw clears both the profile series and the event group.
        If Not abUpdateOnly Then
            aoChart.ChartGroups.Group0.ChartData.SeriesList.Clear()
            aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()
        End If

        aoChart.ChartArea.AxisX.Text = Common.Workspace.Project.LocationText
        aoChart.ChartArea.AxisY.Text = Languages.Strings.Elevation & LORDATIX.Units.UnitConversion.Units(Common.Workspace.Project.ElevationUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        aoChart.Legend.Visible = True

        ' In update-only mode, only selections with no series yet are added. Series for selections
        ' no longer chosen stay on the chart.
        If abUpdateOnly Then
            For Each loSelection As Common.SelectedProfile In aoSelections
                For Each loSeries As ChartDataSeries In aoChart.ChartGroups.Group0.ChartData.SeriesList
                    If CStr(loSeries.Tag) = loSelection.Key Then
                        lbFound = True
                        Exit For
                    End If
                Next

                If lbFound Then
                    ' Reset here so the next selection starts out not found.
                    lbFound = False
                Else
                    AddSelection(loSelection, aoChart)
                End If
            Next
        Else
            For Each loSelection As Common.SelectedProfile In aoSelections
                AddSelection(loSelection, aoChart)
            Next
        End If
        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    Public Shared Sub RemoveProfile(ByVal asFileKey As String, ByVal asProfileKey As String, aoChart As ChartEx)
        ' The key must be in the same form as the series Tag: the file key, "|", then the profile
        ' key.
        RemoveProfileFromChart(asFileKey & "|" & asProfileKey, aoChart)
        SeriesCountChanged(aoChart)
    End Sub

    Public Shared Sub RemoveFileFromChart(asKey As String, aoChart As ChartEx)
        aoChart.SuspendPainting()
        Dim loSeriesList As ChartDataSeriesCollection = aoChart.ChartGroups.Group0.ChartData.SeriesList

        ' Walks backwards so removing a series does not shift the indices still to be visited.
        For index As Integer = loSeriesList.Count - 1 To 0 Step -1
            ' This is an ordinal prefix match, so a key without the trailing separator also
            ' removes series whose file key starts with it.
            If CStr(loSeriesList(index).Tag).StartsWith(asKey, StringComparison.Ordinal) Then
                aoChart.RemoveSeriesWithStyle(CStr(loSeriesList(index).Tag))
            End If
        Next index

        ' Here the count is checked before the image update, unlike the other paths.
        SeriesCountChanged(aoChart)
        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    Public Shared Sub RemoveProfileFromChart(asKey As String, aoChart As ChartEx)
        aoChart.SuspendPainting()
        For Each loSeries As ChartDataSeries In aoChart.ChartGroups.Group0.ChartData.SeriesList
            If CStr(loSeries.Tag) = asKey Then
                ' The loop exits right after removal, because For Each cannot continue over a
                ' collection that has changed. Only the first matching series is removed.
                aoChart.RemoveSeriesWithStyle(asKey)
                Exit For
            End If
        Next
        aoChart.UpdateImage()
        aoChart.FormatAxisAnnotation(AxisIdEnum.X)
        aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
        aoChart.ResumePainting()
    End Sub

    Private Shared Sub SeriesCountChanged(ByVal aoChart As ChartEx)
        ' With no profile series left, the data is cleared and the legend hidden. Event markers
        ' are refreshed only while series remain.
        If aoChart.ChartGroups.Group0.ChartData.SeriesList.Count = 0 Then
            aoChart.ClearData()
            aoChart.Legend.Visible = False
            aoChart.ArrangeElements()
        Else
            aoChart.Legend.Visible = True

            'events should only be shown for the primary file.
            'Only the profiles from a single file can be selected at one time.  Only the events from one file can be considered.
            If Common.Workspace.Project.ShowEvents.GetValue Then
                'Selection may not have changed.
                aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()
                Call Utils.ShowEventMarkers(Common.Workspace.Project.Viewer.SelectedProfiles, aoChart)
            End If

            aoChart.ArrangeElements()
        End If
    End Sub

End Class

' Draws road profile data and overlays on a ChartEx: shaded bands for lead-in/lead-out and for
' sections, event marker labels, before/after filter plots, and plain elevation plots. Group0
' holds the data series, and its first series supplies the X value for each point index. Group1
' holds the overlay bands, each a two-point area series at a constant Y of 0.999. Every draw
' method wraps its work in SuspendPainting/ResumePainting and, after its series are in place,
' calls SeriesCountChanged to set the legend, redraw event labels and arrange the chart.
' EditorProfileChart also keeps the X extent seen across all its draws.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports LORDATIX.Units

Public NotInheritable Class EditorCharts

#Region " Constructor "

    ''' <summary>
    ''' The private constructor prevents instances, since the class only offers Shared members.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads the file's total section and, when it does not span every point, adds a band from the
    ''' first X to the X at StartIndex and another from the X at StopIndex to the last X. For
    ''' example, with 1000 points and a total section of 50..949, the bands cover X(0)..X(50) and
    ''' X(949)..X(999). Group1 is cleared first, so any other overlay series are removed.
    ''' </summary>
    Public Shared Sub DrawLeadInOut(ByVal aoFile As DataFile, ByVal aoChart As ChartEx)
        ' On this early exit Group1 is left as it was and painting is never suspended.
        If aoFile Is Nothing OrElse aoChart.ChartGroups.Group0.ChartData.SeriesList.Count = 0 Then Exit Sub

        Dim loSection As LORDATIX.Profiles.Section = aoFile.Sections(aoFile.Sections.TotalSectionKey)
        Dim loFirstSeries As ChartDataSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList(0)

        aoChart.SuspendPainting()
        aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()

        'Draw lead in and lead out if they aren't the whole file.
        If loSection.StartIndex <> 0 OrElse _
            loSection.StopIndex <> aoFile.NumPoints.GetValue() - 1 Then
            Dim loLeadSeries As ChartDataSeries
            loLeadSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
            ' Only the lead-in band gets a label and legend entry, so the legend shows one
            ' combined entry for both bands.
            loLeadSeries.Label = Strings.LeadIn & " & " & Strings.LeadOut
            loLeadSeries.LegendEntry = True
            loLeadSeries.PointData.Length = 2
            loLeadSeries.FillStyle.FillType = FillTypeEnum.Solid
            loLeadSeries.FillStyle.Color1 = Color.Gainsboro
            loLeadSeries.SymbolStyle.Shape = SymbolShapeEnum.None

            loLeadSeries.X(0) = CDbl(loFirstSeries.X(0))
            loLeadSeries.Y(0) = 0.999
            loLeadSeries.X(1) = CDbl(loFirstSeries.X(loSection.StartIndex))
            loLeadSeries.Y(1) = 0.999

            'Lead out
            loLeadSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
            loLeadSeries.LegendEntry = False
            loLeadSeries.PointData.Length = 2
            loLeadSeries.FillStyle.FillType = FillTypeEnum.Solid
            loLeadSeries.FillStyle.Color1 = Color.Gainsboro
            loLeadSeries.SymbolStyle.Shape = SymbolShapeEnum.None

            loLeadSeries.X(0) = CDbl(loFirstSeries.X(loSection.StopIndex))
            loLeadSeries.Y(0) = 0.999
            ' The end point comes from the last X of the first data series, not from NumPoints.
            loLeadSeries.X(1) = CDbl(loFirstSeries.X(loFirstSeries.Length - 1))
            loLeadSeries.Y(1) = 0.999
        End If

        SeriesCountChanged(aoFile, aoChart)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Replaces Group1 with a single empty series that has no legend entry, then redraws event
    ''' labels over the file's full point range.
    ''' </summary>
    Public Shared Sub DrawEventsChart(ByVal aoFile As DataFile, ByVal aoChart As ChartEx)
        If aoChart.ChartGroups.Group0.ChartData.SeriesList.Count = 0 Then Exit Sub

        aoChart.SuspendPainting()

        Dim loSeries As New ChartDataSeries
        loSeries.LegendEntry = False

        aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()
        aoChart.ChartGroups.Group1.ChartData.SeriesList.Add(loSeries)

        aoChart.ChartLabels.LabelsCollection.Clear()
        ' This call reads aoFile without a Nothing check, unlike the other draw methods.
        ReportUtils.ShowEventMarkers(aoChart.ChartLabels.LabelsCollection, _
                        aoChart.ChartArea.AxisX.Text, aoFile, _
                        0, aoFile.NumPoints.GetValue() - 1, Workspace.Project.CreateUnitInfo())

        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Sets Group1 as an outline-free area chart and lets DrawLeadInOut add the lead bands. It then
    ''' adds one band per generic section, followed by one band per full section. Last, it adds a
    ''' legend-only series for each section type that exists in the file.
    ''' </summary>
    Public Shared Sub DrawSectionsChart(ByVal aoFile As DataFile, ByVal aoChart As ChartEx)
        Dim leType As eSectionType
        Dim liStart As Integer 'Index of section start point
        Dim liStop As Integer 'Index of section stop point
        Dim lbHasFull As Boolean 'Flag saying if it has full sections
        Dim lbHasGeneric As Boolean 'Flag saying if it has generic sections
        Dim loColor As Color
        Dim loSeries As ChartDataSeries
        Dim liLoop As Integer

        If aoFile Is Nothing OrElse aoChart.ChartGroups.Group0.ChartData.SeriesList.Count = 0 Then Exit Sub

        loSeries = aoChart.ChartGroups.Group0.ChartData.SeriesList(0)

        aoChart.SuspendPainting()
        aoChart.ChartGroups.Group1.ChartData.SeriesList.Clear()
        aoChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.Area
        aoChart.ChartGroups.Group1.ShowOutline = False

        ' DrawLeadInOut clears Group1 again and runs SeriesCountChanged before the section bands
        ' are added.
        DrawLeadInOut(aoFile, aoChart)

        ' The loop values 2 and 3 only pick the pass: generic sections first in light sky blue, then
        ' full sections in sandy brown.
        For liLoop = 2 To 3
            Select Case liLoop
                Case 2
                    leType = eSectionType.Generic
                    loColor = Color.LightSkyBlue
                Case 3
                    leType = eSectionType.Full
                    loColor = Color.SandyBrown
            End Select
            ' The file's section list does not change between the two passes, so both passes
            ' compute the same flags.
            lbHasGeneric = aoFile.Sections.Any(Function(loSection As LORDATIX.Profiles.Section) loSection.Type.GetValue = eSectionType.Generic)
            lbHasFull = aoFile.Sections.Any(Function(loSection As LORDATIX.Profiles.Section) loSection.Type.GetValue = eSectionType.Full)

            For Each loSection As LORDATIX.Profiles.Section In _
                    aoFile.Sections.Where(Function(aoSection As LORDATIX.Profiles.Section) aoSection.Type.GetValue = leType)
                liStart = loSection.StartIndex
                ' Clamps the indices to the first series. For example, a section 900..1200 on a
                ' 1000-point series draws to index 999. A section starting at 1200 fails the check
                ' below and is skipped.
                liStart = Math.Max(liStart, 0)
                liStop = loSection.StopIndex
                liStop = Math.Min(liStop, loSeries.Length - 1)
                If liStart < loSeries.Length AndAlso _
                        liStop >= 0 Then
                    Dim loSectionSeries As ChartDataSeries
                    loSectionSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
                    loSectionSeries.LegendEntry = False
                    loSectionSeries.PointData.Length = 2
                    loSectionSeries.FillStyle.FillType = FillTypeEnum.Solid
                    loSectionSeries.FillStyle.Color1 = loColor
                    loSectionSeries.X(0) = CDbl(loSeries.X(liStart))
                    loSectionSeries.Y(0) = 0.999
                    loSectionSeries.X(1) = CDbl(loSeries.X(liStop))
                    loSectionSeries.Y(1) = 0.999
                End If
            Next
        Next
        ' These series have a fill and a label but no points, so each one only adds a legend entry
        ' for its section type.
        If lbHasGeneric Then
            Dim loSectionSeries As ChartDataSeries = _
                aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
            loSectionSeries.FillStyle.FillType = FillTypeEnum.Solid
            loSectionSeries.FillStyle.Color1 = Color.LightSkyBlue
            loSectionSeries.Label = SectionType.ToString(eSectionType.Generic)
        End If
        If lbHasFull Then
            Dim loSectionSeries As ChartDataSeries = _
                aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
            loSectionSeries.FillStyle.FillType = FillTypeEnum.Solid
            loSectionSeries.FillStyle.Color1 = Color.SandyBrown
            loSectionSeries.Label = SectionType.ToString(eSectionType.Full)
        End If

        SeriesCountChanged(aoFile, aoChart)
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Re-initializes the chart from the print or screen template. When the editor is filtered, it
    ''' plots each unfiltered profile (except for IRI) and each filtered profile, adds event labels
    ''' and formats both axes. When the editor is not filtered, the chart is left initialized and
    ''' empty.
    ''' </summary>
    Public Shared Sub DrawFilterChart(ByVal aoEditor As Common.Editor, ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
        Dim loUnit As eUnit
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

        aoChart.SuspendPainting()
        aoChart.Initialize(True, loTemplate)

        'Draw only if filtering is enabled.
        If aoEditor.Filtered Then
            Dim loSeries As ChartDataSeries
            aoChart.Legend.Visible = True
            aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText

            ' The IRI filter outputs slope, so it plots in a per-length unit, mm/mm with metric and in/in
            ' otherwise. Any other filter plots in the project elevation unit.
            Dim llIsSlope As Boolean = aoEditor.FilterInputs.FilterType.GetValue = eWavelengthFilterType.IRI
            If llIsSlope Then
                If Workspace.Options.UseMetric Then
                    loUnit = eUnit.MillimetersPerMillimeter
                Else
                    loUnit = eUnit.InchesPerInch
                End If
                aoChart.ChartArea.AxisY.Text = Strings.Slope & UnitConversion.Units(loUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            Else
                loUnit = Workspace.Project.ElevationUnit
                aoChart.ChartArea.AxisY.Text = Strings.Elevation & UnitConversion.Units(loUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            End If

            Dim loFile As DataFile = Workspace.Project.Files(aoEditor.FileKey.GetValue())

            ' IRI output is a slope, so the original elevations are not drawn in the same
            ' per-length unit.
            If Not llIsSlope Then
                For liLoop As Integer = 0 To loFile.Profiles.Count - 1
                    loSeries = aoChart.AddSeriesWithStyle()

                    Utils.AddLocationsToChart(loFile, 0, loFile.NumPoints.GetValue() - 1, loSeries)
                    loSeries.Y.CopyDataIn(loFile.Profiles(liLoop).Elevation.GetValues(loUnit))
                    loSeries.Label = loFile.Profiles(liLoop).Name.GetValue() & ": " & Strings.FilterBefore
                Next
            End If

            For liLoop As Integer = 0 To aoEditor.FilteredProfiles.Count - 1
                loSeries = aoChart.AddSeriesWithStyle()
                ' The X range for every filtered series comes from the first filtered profile's
                ' uncropped start and stop indices. For example, 10..989 gives 980 locations, so
                ' all filtered profiles are expected to cover that span.
                Utils.AddLocationsToChart(loFile, aoEditor.FilteredProfiles(0).UncroppedStartIndex.GetValue(), aoEditor.FilteredProfiles(0).UncroppedStopIndex.GetValue(), loSeries)
                loSeries.Y.CopyDataIn(aoEditor.FilteredProfiles(liLoop).CroppedValues.GetValues(loUnit))
                ' The label uses the file profile at the same index, which relies on the filtered
                ' profiles being in file profile order.
                loSeries.Label = loFile.Profiles(liLoop).Name.GetValue() & ": " & Strings.FilterAfter
            Next

            ' SeriesCountChanged below clears these labels and adds them again only when
            ' ShowEvents is on.
            ReportUtils.ShowEventMarkers(aoChart.ChartLabels.LabelsCollection, _
                                aoChart.ChartArea.AxisX.Text, loFile, _
                                0, loFile.NumPoints.GetValue() - 1, Workspace.Project.CreateUnitInfo)

            aoChart.UpdateImage()
            aoChart.FormatAxisAnnotation(AxisIdEnum.X)
            aoChart.FormatAxisAnnotation(AxisIdEnum.Y)

            SeriesCountChanged(loFile, aoChart)
        End If
        aoChart.ResumePainting()
    End Sub

    ''' <summary>
    ''' Shows or hides the events chart based on the existence of series on the current chart.
    ''' </summary>
    Friend Shared Sub SeriesCountChanged(ByVal aoFile As DataFile, ByVal aoChart As ChartEx)
        ' With no data series, the chart data is cleared and the legend is hidden.
        If aoChart.ChartGroups.Group0.ChartData.SeriesList.Count = 0 Then
            aoChart.ClearData()
            aoChart.Legend.Visible = False
        Else
            aoChart.Legend.Visible = True
            ' Labels are cleared first so markers from an earlier draw are not shown twice, and
            ' none stay while events are hidden.
            aoChart.ChartLabels.LabelsCollection.Clear()

            If Workspace.Project.ShowEvents.GetValue() Then
                ' When Group1 is empty, a hidden one-point series is added at the first data X.
                If aoChart.ChartGroups.Group1.ChartData.SeriesList.Count = 0 Then
                    Dim loSeries As ChartDataSeries = aoChart.ChartGroups.Group1.ChartData.SeriesList.AddNewSeries()
                    loSeries.Display = SeriesDisplayEnum.Hide
                    loSeries.LegendEntry = False
                    loSeries.PointData.Length = 1
                    loSeries.X(0) = aoChart.ChartGroups.Group0.ChartData.SeriesList(0).X(0)
                End If

                ReportUtils.ShowEventMarkers(aoChart.ChartLabels.LabelsCollection, _
                        aoChart.ChartArea.AxisX.Text, aoFile, _
                        0, aoFile.NumPoints.GetValue() - 1, Workspace.Project.CreateUnitInfo())
            End If
        End If
        ' Runs in both branches, so the layout is updated after the legend is shown or hidden.
        aoChart.ArrangeElements()
    End Sub
#End Region

End Class

''' <summary>
''' Plots each profile's elevation against location in the project elevation unit. DataMinX and
''' DataMaxX take the smallest first location and the largest last location over every Draw on this
''' instance, and they are never reset.
''' </summary>
Public Class EditorProfileChart
    ''' <summary>
    ''' The start values make the first Math.Min and Math.Max take the data value. They stay at
    ''' these extremes until a draw that has points.
    ''' </summary>
    Private _DataMinX As Double = Double.MaxValue
    Private _DataMaxX As Double = Double.MinValue

    Public Property DataMinX As Double
        Get
            Return _DataMinX
        End Get
        Private Set(value As Double)
            _DataMinX = value
        End Set
    End Property
    Public Property DataMaxX As Double
        Get
            Return _DataMaxX
        End Get
        Private Set(value As Double)
            _DataMaxX = value
        End Set
    End Property

    Public Sub Draw(ByVal aoFile As DataFile, ByVal aoChart As ChartEx, ByVal abPrinting As Boolean)
        ' When aoFile is Nothing, Nothing is passed as the profiles, and the private Draw skips
        ' plotting because its point-count test fails.
        Draw(aoChart, aoFile, aoFile?.Profiles, abPrinting)
    End Sub
    Public Sub Draw(ByVal aChart As ChartEx, ByVal aFile As DataFile, ByVal aProfile As LORDATIX.Profiles.Profile, ByVal aPrinting As Boolean)
        Draw(aChart, aFile, New LORDATIX.Profiles.Profile() {aProfile}, aPrinting)
    End Sub
    Private Sub Draw(ByVal aChart As ChartEx, ByVal aFile As DataFile, ByVal aProfiles As IEnumerable(Of LORDATIX.Profiles.Profile), ByVal aPrinting As Boolean)
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(aPrinting)

        aChart.SuspendPainting()
        aChart.Initialize(True, loTemplate)

        'Area type chart. Give it a thicker Y axis.
        aChart.ChartArea.AxisY.Thickness = 1
        aChart.ChartGroups.Group1.ChartType = Chart2DTypeEnum.Area
        aChart.ChartGroups.Group1.ShowOutline = False

        ' If aFile is Nothing, the null-propagated comparison yields Nothing, which If treats as
        ' False.
        If aFile?.NumPoints.GetValue() > 0 Then        'Points in file
            aChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
            aChart.ChartArea.AxisY.Text = Strings.Elevation & UnitConversion.Units(Workspace.Project.ElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)

            Dim loSeries As C1.Win.C1Chart.ChartDataSeries
            aChart.Legend.Visible = True

            Dim liLastIndex As Integer = aFile.NumPoints.GetValue() - 1

            For Each loProfile As LORDATIX.Profiles.Profile In aProfiles
                'x-coords
                Dim lafLocations() As Double = Utils.GetLocations(aFile, 0, liLastIndex)

                'y-coords
                loSeries = aChart.AddSeriesWithStyle()
                loSeries.Label = loProfile.Name.GetValue()
                loSeries.X.CopyDataIn(lafLocations)
                loSeries.Y.CopyDataIn(loProfile.Elevation.GetValues(Workspace.Project.ElevationUnit))

                ' For example, locations 0.0..499.5 set DataMinX to 0 and DataMaxX to 499.5. A
                ' later draw over 100..200 leaves both values unchanged.
                DataMinX = Math.Min(DataMinX, lafLocations.First())
                DataMaxX = Math.Max(DataMaxX, lafLocations.Last())
            Next
            ' The legend and event labels are settled before UpdateImage and the axis formatting.
            EditorCharts.SeriesCountChanged(aFile, aChart)
            aChart.UpdateImage()
            aChart.FormatAxisAnnotation(AxisIdEnum.X)
            aChart.FormatAxisAnnotation(AxisIdEnum.Y)
        End If
        aChart.ResumePainting()
    End Sub
End Class

' Draws the OWL before-grinding comparison profile of the first selected profile, with grinding
' locations and event markers. Draw suspends painting and reinitialises the chart from the print
' or screen template. For an analyzed analysis only, it plots the profile, records the plotted Y
' range, and passes that range to the grinding-location drawing. DataMinY and DataMaxY keep their
' sentinel values until such a draw has run.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Common.Workspace.Project
Imports LORDATIX
Imports LORDATIX.UI.Win

Namespace Analyses.OWL
    Public Class GrindingProfileChart

#Region "Private Members"

        ''' <summary>
        ''' The extreme starting values mark "no data yet". Any real plotted range replaces them.
        ''' </summary>
        Private _DataMinY As Double = Double.MaxValue
        Private _DataMaxY As Double = Double.MinValue

#End Region

#Region "Public Properties"

        Public Property DataMinY As Double
            Get
                Return _DataMinY
            End Get
            Private Set(value As Double)
                _DataMinY = value
            End Set
        End Property

        Public Property DataMaxY As Double
            Get
                Return _DataMaxY
            End Get
            Private Set(value As Double)
                _DataMaxY = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        Public Sub Draw(aAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, aoChart As ChartEx, abPrinting As Boolean)

            aoChart.SuspendPainting()
            aoChart.Initialize(True, Utils.GetChartTemplate(abPrinting))
            aoChart.Legend.Visible = True
            Charts.AddGrindingLocationsLegend(aoChart.ChartGroups.Group0.ChartData.SeriesList)

            If aAnalysis.Analyzed Then
                aoChart.ChartArea.AxisX.Text = Workspace.Project.LocationText
                aoChart.ChartArea.AxisY2.Min = 0
                aoChart.ChartArea.AxisY2.Max = 1
                aoChart.ChartArea.AxisY2.Visible = False

                Dim lsSuffix As String
                Dim loFilter As WavelengthFilterResults
                ' Only the first selected profile is plotted, so SelectedProfiles must not be
                ' empty when the analysis is analyzed.
                Dim loSelectedProfile As ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)

                loFilter = aAnalysis.BeforeGrindingResults.ComparisonProfile
                aoChart.ChartArea.AxisY.Text = Languages.Strings.Elevation & LORDATIX.Units.UnitConversion.Units(Workspace.Project.ElevationUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                lsSuffix = loSelectedProfile.Title

                Charts.DrawProfile(aoChart, loFilter, loSelectedProfile.File, lsSuffix)

                ' The range is captured right after the profile is drawn and before the grinding
                ' locations, so the markers are sized to the profile data alone.
                DataMinY = aoChart.ChartGroups.Group0.ChartData.MinY
                DataMaxY = aoChart.ChartGroups.Group0.ChartData.MaxY

                '----------------------------------------------------------------------
                'Add Grinding locations
                '----------------------------------------------------------------------
                Charts.DrawGrindingLocations(aoChart, loSelectedProfile.File, loSelectedProfile.Section, aAnalysis.SelectedGrindingStrategy.GrindingLocations, DataMinY, DataMaxY)
                Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aoChart)
                aoChart.ArrangeElements()
                aoChart.FormatAxisAnnotation(AxisIdEnum.X)
                aoChart.FormatAxisAnnotation(AxisIdEnum.Y)
            End If
            ' This runs on both branches, pairing with SuspendPainting, so an unanalyzed draw
            ' still leaves the chart painting.
            aoChart.ResumePainting()

        End Sub

#End Region

    End Class

End Namespace

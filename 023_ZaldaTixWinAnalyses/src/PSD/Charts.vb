' Draws the PSD charts of the analysis: DrawChart maps the chart type to elevation or slope and to
' wave length or wave number, and the two drawing methods share one pattern. Each one builds a
' chart table from the analysis, takes the axis unit symbols from the first result, and adds one
' styled series per selected profile whose X and Y values come from a pair of table columns. The X
' axis is always logarithmic, and the Y axis is logarithmic only when the analysis UseLogScale
' option is set. Painting is suspended for the whole build.
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common.Analyses.PSD
Imports ZaldaTix.Win.Utils

Namespace PSD
	Public NotInheritable Class Charts

		Private Sub New()
		End Sub

		''' <summary>
		''' Any chart type other than the four elevation and slope variants leaves the chart
		''' untouched, not even initialized.
		''' </summary>
		Public Shared Sub DrawChart(aoChart As ChartEx, aiChartType As Common.Analyses.PSD.ChartType.eChartType, ByVal abPrinting As Boolean)
			If aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDElevationWaveLength Or aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDElevationWaveNumber Then
				' The flag passed on is true only for the wave-number variant, which selects the
				' wave-number table and axis title.
				DrawElevationChart(aoChart, aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDElevationWaveNumber, abPrinting)
			ElseIf aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDSlopeWaveLength Or aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDSlopeWaveNumber Then
				DrawSlopeChart(aoChart, aiChartType = Common.Analyses.PSD.ChartType.eChartType.PSDSlopeWaveNumber, abPrinting)
			End If
		End Sub

		Private Shared Sub DrawElevationChart(aoChart As ChartEx, abWaveNumber As Boolean, ByVal abPrinting As Boolean)
			Dim loAnalysis As Common.Analyses.PSD.Analysis
			Dim loTable As Common.ChartTable
			Dim loResult As Common.Analyses.PSD.Result
			loAnalysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PSD), Common.Analyses.PSD.Analysis)
			Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
			With aoChart
				.SuspendPainting()
				.Initialize(True, loTemplate)
				.ChartArea.AxisX.IsLogarithmic = True
				.Legend.Visible = True
				' Axis unit symbols come from the first result, so all results are taken to share
				' units; First throws if there are no results.
				loResult = loAnalysis.Results.First.Value
				If abWaveNumber Then
					loTable = Common.Analyses.PSD.Tables.CreateElevationWaveNumberTable(loAnalysis)
					.ChartArea.AxisX.Text = Languages.My.Resources.Strings.WaveNumber & loResult.WaveNumber.Unit.ToString(LORDATIX.eUnitFormat.Symbol)
				Else
					loTable = Common.Analyses.PSD.Tables.CreateElevationWaveLengthTable(loAnalysis)
					.ChartArea.AxisX.Text = Languages.My.Resources.Strings.WaveLength & loResult.WaveLength.Unit.ToString(LORDATIX.eUnitFormat.Symbol)
				End If
				.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
				.ChartArea.AxisY.AnnoFormatString = "G"
				.ChartArea.AxisY.IsLogarithmic = loAnalysis.UseLogScale.GetValue
				.ChartArea.AxisY.Text = Languages.My.Resources.Strings.ElevationPSD & loResult.Elevation.Unit.ToString(LORDATIX.eUnitFormat.Symbol)

				' The table holds two columns per selected profile in selection order, X at 2*i
				' and Y at 2*i+1, so the third profile (i=2) reads columns 4 and 5.
				For lnIndex As Integer = 0 To loAnalysis.SelectedProfiles.Count - 1
					loResult = loAnalysis.Results(loAnalysis.SelectedProfiles(lnIndex).Key)
					Dim loSeries As C1.Win.C1Chart.ChartDataSeries
					loSeries = .AddSeriesWithStyle()
					loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
					loSeries.Label = loAnalysis.SelectedProfiles.Item(lnIndex).Expand(loAnalysis.FilesReadOnly).Title
					loSeries.X.CopyDataIn(loTable.Values(2 * lnIndex))
					loSeries.Y.CopyDataIn(loTable.Values(2 * lnIndex + 1))
				Next
				.ArrangeElements()
				.ResumePainting()

			End With
		End Sub

		''' <summary>
		''' Same layout as DrawElevationChart, but it uses the slope tables and puts the slope unit
		''' in the Y axis title.
		''' </summary>
		Private Shared Sub DrawSlopeChart(aoChart As ChartEx, abWaveNumber As Boolean, ByVal abPrinting As Boolean)
			Dim loAnalysis As Common.Analyses.PSD.Analysis
			Dim loTable As Common.ChartTable
			Dim loResult As Common.Analyses.PSD.Result
			loAnalysis = DirectCast(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PSD), Common.Analyses.PSD.Analysis)
			Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
			With aoChart
				.SuspendPainting()
				.Initialize(True, loTemplate)
				.ChartArea.AxisX.IsLogarithmic = True
				.Legend.Visible = True
				loResult = loAnalysis.Results.First.Value
				If abWaveNumber Then
					loTable = Common.Analyses.PSD.Tables.CreateSlopeWaveNumberTable(loAnalysis)
					.ChartArea.AxisX.Text = Languages.My.Resources.Strings.WaveNumber & loResult.WaveNumber.Unit.ToString(LORDATIX.eUnitFormat.Symbol)
				Else
					loTable = Common.Analyses.PSD.Tables.CreateSlopeWaveLengthTable(loAnalysis)
					.ChartArea.AxisX.Text = Languages.My.Resources.Strings.WaveLength & loResult.WaveLength.Unit.ToString(LORDATIX.eUnitFormat.Symbol)
				End If
				.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
				.ChartArea.AxisY.AnnoFormatString = "G"
				.ChartArea.AxisY.IsLogarithmic = loAnalysis.UseLogScale.GetValue
				.ChartArea.AxisY.Text = Languages.My.Resources.Strings.SlopePSD & loResult.Slope.Unit.ToString(LORDATIX.eUnitFormat.Symbol)

				' Column pairs follow the same 2*i and 2*i+1 layout as the elevation chart, so the
				' table order must match SelectedProfiles.
				For lnIndex As Integer = 0 To loAnalysis.SelectedProfiles.Count - 1
					loResult = loAnalysis.Results(loAnalysis.SelectedProfiles(lnIndex).Key)
					Dim loSeries As C1.Win.C1Chart.ChartDataSeries
					loSeries = .AddSeriesWithStyle()
					loSeries.Display = C1.Win.C1Chart.SeriesDisplayEnum.ExcludeHoles
					loSeries.Label = loAnalysis.SelectedProfiles.Item(lnIndex).Expand(loAnalysis.FilesReadOnly).Title
					loSeries.X.CopyDataIn(loTable.Values(2 * lnIndex))
					loSeries.Y.CopyDataIn(loTable.Values(2 * lnIndex + 1))
				Next
				.ArrangeElements()
				.ResumePainting()

			End With
		End Sub
	End Class
End Namespace

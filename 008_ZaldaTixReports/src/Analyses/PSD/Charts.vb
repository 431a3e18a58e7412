' Draws the power spectral density charts for the project's PSD analysis, elevation or slope,
' against wavelength or wave number. DrawChart only dispatches; each drawing routine suspends
' painting, initializes the chart from the screen or print template, takes axis captions from the
' first result's units and gets its data from a Tables builder. That builder's Values list holds
' an X series and a Y series for each selected profile in selection order, and one chart series is
' made per profile from that pair. Layout is arranged before painting resumes.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports LORDATIX.Common
Imports LORDATIX.Properties
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common.Analyses.PSD
Imports LORDATIX.Units
Imports LORDATIX.Profiles
Imports C1.Win.C1Chart
Imports ZaldaTix.Common.Analyses.PSD.ChartType
Imports Strings = ZaldaTix.Languages.Strings

Namespace Analyses

  Namespace PSD
    Public NotInheritable Class Charts

      Private Sub New ()
      End Sub

      ''' <summary>
      '''   Draws a PSD chart.
      ''' </summary>
      Public Shared Sub DrawChart (aoChart As ChartEx, aiChartType As eChartType, abPrinting As Boolean)
        ' Chart types other than these four leave the chart untouched.
        If aiChartType = eChartType.ElevationWaveLength Or aiChartType = eChartType.ElevationWaveNumber Then
          ' The Boolean picks the wave number table and axis caption over the wavelength ones.
          DrawElevationChart(aoChart, aiChartType = eChartType.ElevationWaveNumber, abPrinting)
        ElseIf aiChartType = eChartType.SlopeWaveLength Or aiChartType = eChartType.SlopeWaveNumber Then
          DrawSlopeChart(aoChart, aiChartType = eChartType.SlopeWaveNumber, abPrinting)
        End If
      End Sub


      Private Shared Sub DrawElevationChart (aoChart As ChartEx, abUseWaveNumber As Boolean, abPrinting As Boolean)
        Dim loAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis = CType(Workspace.Project.Analyses(eAnalysisType.PowerSpectralDensity), ZaldaTix.Common.Analyses.PSD.Analysis)
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)
        With aoChart
          .SuspendPainting()
          .Initialize(True, loTemplate)
          ' The X axis is always logarithmic, while the Y axis follows the analysis's log scale
          ' setting.
          .ChartArea.AxisX.IsLogarithmic = True
          .Legend.Visible = True

          ' Axis captions use the units of the first result in Results, so every series is
          ' labelled with those units.
          Dim loResult As Result = loAnalysis.Results.First.Value
          Dim loTable As ChartTable

          If abUseWaveNumber Then
            loTable = Tables.CreateElevationWaveNumberTable(loAnalysis)
            .ChartArea.AxisX.Text = Strings.WaveNumber & loResult.WaveNumber.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
          Else
            loTable = Tables.CreateElevationWaveLengthTable(loAnalysis)
            .ChartArea.AxisX.Text = Strings.WaveLength & loResult.WaveLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
          End If
          .ChartArea.AxisY.AnnoFormat = FormatEnum.NumericGeneral
          ' Elevation labels use scientific notation with two mantissa decimals, the slope chart
          ' only one.
          .ChartArea.AxisY.AnnoFormatString = "0.00e00"
          .ChartArea.AxisY.IsLogarithmic = loAnalysis.UseLogScale.GetValue()
          .ChartArea.AxisY.Text = Strings.ElevationPSD & loResult.Elevation.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)

          For lnIndex As Integer = 0 To loAnalysis.SelectedProfiles.Count - 1
            loResult = loAnalysis.Results(loAnalysis.SelectedProfiles(lnIndex).Key)
            Dim loSeries As ChartDataSeries = .AddSeriesWithStyle()
            loSeries.Label = loAnalysis.SelectedProfiles(lnIndex).Expand(loAnalysis.FilesReadOnly).Title
            ' Profile i's data sits at Values(2 * i) for X and Values(2 * i + 1) for Y, so the
            ' third profile reads Values(4) and Values(5).
            loSeries.X.CopyDataIn(loTable.Values(lnIndex * 2))
            loSeries.Y.CopyDataIn(loTable.Values(lnIndex * 2 + 1))
          Next

          ' Elements are arranged while painting is still suspended, so the chart redraws once
          ' with its final layout.
          .ArrangeElements()
          .ResumePainting()
        End With
      End Sub

      ''' <summary>
      ''' Follows the same steps as the elevation chart, but reads slope tables and labels the Y
      ''' axis with the slope unit.
      ''' </summary>
      Private Shared Sub DrawSlopeChart (aoChart As ChartEx, abUseWaveNumber As Boolean, abPrinting As Boolean)
        Dim loAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis = CType(Workspace.Project.Analyses(eAnalysisType.PowerSpectralDensity), ZaldaTix.Common.Analyses.PSD.Analysis)
        Dim loTemplate As ChartTemplate = Utils.GetChartTemplate(abPrinting)

        With aoChart
          .SuspendPainting()
          .Initialize(True, loTemplate)
          .ChartArea.AxisX.IsLogarithmic = True
          .Legend.Visible = True

          Dim loResult As Result = loAnalysis.Results.First.Value
          Dim loTable As ChartTable

          If abUseWaveNumber Then
            ' As with elevation, the wave number table and caption are used when requested,
            ' otherwise the wavelength ones.
            loTable = Tables.CreateSlopeWaveNumberTable(loAnalysis)
            .ChartArea.AxisX.Text = Strings.WaveNumber & loResult.WaveNumber.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
          Else
            loTable = Tables.CreateSlopeWaveLengthTable(loAnalysis)
            .ChartArea.AxisX.Text = Strings.WaveLength & loResult.WaveLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
          End If
          .ChartArea.AxisY.AnnoFormat = FormatEnum.NumericGeneral
          .ChartArea.AxisY.AnnoFormatString = "0.0e00"
          .ChartArea.AxisY.IsLogarithmic = loAnalysis.UseLogScale.GetValue()
          .ChartArea.AxisY.Text = Strings.SlopePSD & loResult.Slope.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)

          For lnIndex As Integer = 0 To loAnalysis.SelectedProfiles.Count - 1
            loResult = loAnalysis.Results(loAnalysis.SelectedProfiles(lnIndex).Key)
            Dim loSeries As ChartDataSeries = .AddSeriesWithStyle()
            loSeries.Label = loAnalysis.SelectedProfiles(lnIndex).Expand(loAnalysis.FilesReadOnly).Title
            ' Relies on the same X and Y pairing per selected profile as the elevation chart.
            loSeries.X.CopyDataIn(loTable.Values(lnIndex * 2))
            loSeries.Y.CopyDataIn(loTable.Values(lnIndex * 2 + 1))
          Next

          .ArrangeElements()
          .ResumePainting()
        End With
      End Sub

    End Class
  End Namespace
End Namespace

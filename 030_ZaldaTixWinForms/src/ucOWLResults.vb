' Shows the OWL analysis results as a continuous chart, an optional comparison chart, and result
' grids for before and after grinding. UpdateData reads the analysis from the project, draws the
' charts, resets both zoom histories to one shared X range and fills the grids. When the
' comparison chart or the after-grinding grid does not apply, it is hidden and the remaining one
' spans both rows. The chart handlers copy scroll, view and zoom-to-extent changes from one chart
' to the other while sync is on, and the shared mbZooming flag stops a copied change from being
' sent back.
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Common.Workspace

Friend NotInheritable Class ucOWLResults
  Inherits IContentControl

  ''' <summary>
  ''' True only while one chart is being moved from the other chart's event, so the receiving
  ''' chart's own handler sees it and does not echo the change back in an endless loop.
  ''' </summary>
  Private mbZooming As Boolean
  ''' <summary>
  ''' Set by UpdateData and read by the print redraws and the ShowComparison checks. ClearData sets
  ''' it to Nothing, which makes UpdateLanguage do nothing.
  ''' </summary>
  Private moAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis

#Region "Form Events"
  ''' <summary>
  ''' Ready stays False while SyncEnabled is set, so chartComparison_SyncChanged skips its
  ''' AddZoomLevel if that assignment raises it. The ZoomedToExtent handlers are attached with
  ''' AddHandler here, not with Handles.
  ''' </summary>
  Private Sub ucOWLResults_Load(sender As Object, e As EventArgs) Handles Me.Load
    Ready = False

    'ensures that they can come back and forth without weird autozoom appearance issue
    chartComparison.SyncEnabled = True

    Ready = True

    AddHandler chartComparison.ZoomedToExtent, AddressOf chartComparison_ZoomedToExtent
    AddHandler chartContinuous.ZoomedToExtent, AddressOf chartContinuous_ZoomedToExtent
  End Sub
#End Region

#Region "Chart Events"
  ''' <summary>
  ''' Printing redraws from moAnalysis instead of reusing the on-screen chart, with a different last
  ''' flag than the call in UpdateData.
  ''' </summary>
  Private Sub chartComparison_DrawChartForPrinting(ByVal aoChart As LORDATIX.UI.Win.ChartEx) Handles chartComparison.DrawChartForPrinting
    Reports.Analyses.OWL.Charts.DrawComparison(aoChart, moAnalysis, True, True)
  End Sub

  Private Sub chartComparison_ScrollXChanged(ByVal Value As Integer) Handles chartComparison.ScrollXChanged
    If chartComparison.SyncEnabled AndAlso Not mbZooming Then
      mbZooming = True
      chartContinuous.SetScrollX(Value)
      mbZooming = False
    End If
  End Sub

  ''' <summary>
  ''' Returns both axes to automatic limits, so the default zoom follows whatever data is drawn.
  ''' </summary>
  Private Sub chartComparison_SetDefaultZoom() Handles chartComparison.SetDefaultZoom
    chartComparison.Chart.ChartArea.AxisX.AutoMin = True
    chartComparison.Chart.ChartArea.AxisX.AutoMax = True
    chartComparison.Chart.ChartArea.AxisY.AutoMin = True
    chartComparison.Chart.ChartArea.AxisY.AutoMax = True
  End Sub

  ''' <summary>
  ''' Turning sync on moves the comparison chart to the continuous chart's current X range and keeps
  ''' its own Y range. mbZooming stops the resulting view change from being copied back.
  ''' </summary>
  Private Sub chartComparison_SyncChanged() Handles chartComparison.SyncChanged
    If Ready AndAlso chartComparison.SyncEnabled Then
      mbZooming = True
      chartComparison.AddZoomLevel(
          chartContinuous.Chart.ChartArea.AxisX.Min,
          chartContinuous.Chart.ChartArea.AxisX.Max,
          chartComparison.Chart.ChartArea.AxisY.Min,
          chartComparison.Chart.ChartArea.AxisY.Max)
      mbZooming = False
    End If
  End Sub

  ''' <summary>
  ''' Only the X range is copied; the continuous chart keeps its own Y limits.
  ''' </summary>
  Private Sub chartComparison_ViewChanged(ByVal afMinX As Double, afMaxX As Double) Handles chartComparison.ViewChanged
    If chartComparison.SyncEnabled AndAlso Not mbZooming Then
      mbZooming = True
      chartContinuous.AddZoomLevel(
          afMinX,
          afMaxX,
          chartContinuous.Chart.ChartArea.AxisY.Min,
          chartContinuous.Chart.ChartArea.AxisY.Max
      )
      mbZooming = False
    End If
  End Sub

  Private Sub chartComparison_ZoomedToExtent(sender As Object, e As EventArgs)
    If chartComparison.SyncEnabled AndAlso Not mbZooming Then
      mbZooming = True
      chartContinuous.ZoomToExtent()
      mbZooming = False
    End If
  End Sub

  Private Sub chartContinuous_DrawChartForPrinting(ByVal aoChart As LORDATIX.UI.Win.ChartEx) Handles chartContinuous.DrawChartForPrinting
    Reports.Analyses.OWL.Charts.DrawWIMChart(aoChart, moAnalysis, True)
  End Sub

  Private Sub chartContinuous_ScrollXChanged(ByVal Value As Integer) Handles chartContinuous.ScrollXChanged
    ' The continuous-side handlers also check ShowComparison, because the comparison chart is
    ' hidden and not redrawn when it is off.
    If chartComparison.SyncEnabled AndAlso moAnalysis.ShowComparison.GetValue() AndAlso Not mbZooming Then
      mbZooming = True
      chartComparison.SetScrollX(Value)
      mbZooming = False
    End If
  End Sub

  Private Sub chartContinuous_SetDefaultZoom() Handles chartContinuous.SetDefaultZoom
    chartContinuous.Chart.ChartArea.AxisX.AutoMin = True
    chartContinuous.Chart.ChartArea.AxisX.AutoMax = True
    chartContinuous.Chart.ChartArea.AxisY.AutoMin = True
    chartContinuous.Chart.ChartArea.AxisY.AutoMax = True
  End Sub

  Private Sub chartContinuous_ViewChanged(ByVal afMinX As Double, afMaxX As Double) Handles chartContinuous.ViewChanged
    If chartComparison.SyncEnabled And moAnalysis.ShowComparison.GetValue() AndAlso Not mbZooming Then

      mbZooming = True
      ' Painting is held while the zoom level is added, so the comparison chart is not drawn
      ' partway through the change.
      chartComparison.Chart.SuspendPainting()
      chartComparison.AddZoomLevel(
          afMinX,
          afMaxX,
          chartComparison.Chart.ChartArea.AxisY.Min,
          chartComparison.Chart.ChartArea.AxisY.Max
      )
      chartComparison.Chart.ResumePainting()
      mbZooming = False
    End If
  End Sub

  Private Sub chartContinuous_ZoomedToExtent(sender As Object, e As EventArgs)
    If chartComparison.SyncEnabled AndAlso Not mbZooming AndAlso moAnalysis.ShowComparison.GetValue() Then
      mbZooming = True
      chartComparison.ZoomToExtent()
      mbZooming = False
    End If
  End Sub

#End Region

#Region "UpdateData"

  Public Overrides Sub ClearData()
    moAnalysis = Nothing
    chartContinuous.Clear()
    chartComparison.Clear()
  End Sub

  Public Overrides Sub UpdateData()
    moAnalysis = CType(Project.Analyses(Common.eAnalysisType.OWL), ZaldaTix.Common.Analyses.OWL.Analysis)
    ' If the analysis is not analyzed, charts and grids keep whatever they showed before, and only
    ' UpdateLanguage runs.
    If moAnalysis.Analyzed Then
      Reports.Analyses.OWL.Charts.DrawWIMChart(chartContinuous.Chart, moAnalysis, False)
      chartContinuous.InteractionEnabled = True
      Dim lfMinX As Double = chartContinuous.Chart.ChartArea.AxisX.Min
      Dim lfMaxX As Double = chartContinuous.Chart.ChartArea.AxisX.Max
      If moAnalysis.ShowComparison.GetValue() Then
        tblCharts.SetRowSpan(chartContinuous, 1)
        chartComparison.Visible = True
        Reports.Analyses.OWL.Charts.DrawComparison(chartComparison.Chart, moAnalysis, True, False)
        chartComparison.InteractionEnabled = True
        ' Takes the union of the two X ranges. For example, continuous 0–120 and comparison 10–150
        ' give 0–150 for both histories, so zoom-to-extent lands on the same range on either
        ' chart.
        lfMinX = Math.Min(lfMinX, chartComparison.Chart.ChartArea.AxisX.Min)
        lfMaxX = Math.Max(lfMaxX, chartComparison.Chart.ChartArea.AxisX.Max)
        chartComparison.ResetZoomHistory(lfMinX, lfMaxX)
      Else
        chartComparison.Visible = False
        tblCharts.SetRowSpan(chartContinuous, 2)
      End If
      ' Without a comparison, the continuous chart's own axis range is used.
      chartContinuous.ResetZoomHistory(lfMinX, lfMaxX)


      ' The data source and columns are set between BeginUpdate and EndUpdate, so the view
      ' rebuilds once. BestFitColumns runs afterwards so widths are measured on the final content.
      Me.grdBeforeGrindingView.BeginUpdate()
      Me.grdBeforeGrinding.DataSource = Reports.Analyses.OWL.Tables.CreateResultsTable(moAnalysis, moAnalysis.BeforeGrindingResults, vbCrLf)
      Me.grdBeforeGrindingView.PopulateColumns()
      Me.grdBeforeGrinding.UpdateColumnFormats()
      Me.grdBeforeGrindingView.EndUpdate()
      grdBeforeGrindingView.BestFitColumns()


      ' The after-grinding grid is filled only when grinding was done; otherwise the before grid
      ' takes both rows.
      If moAnalysis.Ground Then
        tblGrids.SetRowSpan(grpBefore, 1)
        grpAfter.Visible = True

        Me.grdAfterGrindingView.BeginUpdate()
        Me.grdAfterGrinding.DataSource = Reports.Analyses.OWL.Tables.CreateResultsTable(moAnalysis, moAnalysis.AfterGrindingResults, vbCrLf)
        Me.grdAfterGrindingView.PopulateColumns()
        Me.grdAfterGrinding.UpdateColumnFormats()
        Me.grdAfterGrindingView.EndUpdate()
        grdAfterGrindingView.BestFitColumns()
      Else
        grpAfter.Visible = False
        tblGrids.SetRowSpan(grpBefore, 2)
      End If
    End If

    ' Runs even when the analysis is not analyzed; UpdateLanguage itself skips only when
    ' moAnalysis is Nothing.
    UpdateLanguage()
  End Sub

  Public Overrides Sub UpdateLanguage()
    If moAnalysis IsNot Nothing Then
      grpBefore.Text = Languages.Strings.NoGrinding
      grpAfter.Text = Languages.Strings.AfterGrinding
      Me.chartContinuous.UpdateStrings()
      Me.chartComparison.UpdateStrings()
    End If
  End Sub

#End Region

End Class

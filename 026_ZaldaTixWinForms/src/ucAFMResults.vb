' Results panel for the automated faulting analysis. UpdateData loads the project's analysis and
' fills a tree: one root node per selected profile, with one child node per segment. Picking a
' node stores the profile and segment keys on the analysis, then redraws both charts and the grid.
' The print handlers later redraw the charts from those same stored keys. UpdateData must run
' before the handlers, because they all read the analysis field.
Imports LORDATIX.ControlChars
Imports LORDATIX.UI.Win
Imports LORDATIX.UI.Win.SelectionList
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Win
Imports ZaldaTix.Win.Analyses.AFM
Imports ZaldaTix.Reports.Analyses

Namespace ZaldaTix.WinForms
Partial Friend NotInheritable Class ucAFMResults
    Inherits IContentControl

    ''' <summary>
    ''' Set by UpdateData and set to Nothing by ClearData; every handler below dereferences it
    ''' without a check.
    ''' </summary>
    Private analysis As Analysis

    ''' <summary>
    ''' An empty segment key means a whole profile is selected, so the profile's maximum faulting is
    ''' drawn; otherwise the selected segment's joint chart is drawn. True is passed only from the
    ''' print handlers, while screen drawing passes False.
    ''' </summary>
    Private Sub chartFirst_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx) Handles chartFirst.DrawChartForPrinting
        If analysis.FaultingSelectedSegmentKey.Length = 0 Then
            Charts.ChartProfileMaxFaulting(chart, analysis.FaultingSelectedProfileKey.GetValue, True)
        Else
            Charts.ChartJointFaulting2(chart, analysis.FaultingSelectedProfileKey.GetValue, analysis.FaultingSelectedSegmentKey.GetValue, True)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same profile-versus-segment split as the first chart: accumulated faulting for a
    ''' profile, joint faulting for a segment.
    ''' </summary>
    Private Sub chartSecond_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx) Handles chartSecond.DrawChartForPrinting
        If analysis.FaultingSelectedSegmentKey.Length = 0 Then
            Charts.ChartProfileAccumulatedFaulting(chart, analysis.FaultingSelectedProfileKey.GetValue, True)
        Else
            Charts.ChartJointFaulting(chart, analysis.FaultingSelectedProfileKey.GetValue, analysis.FaultingSelectedSegmentKey.GetValue, True)
        End If
    End Sub

    Private Sub tvSelections_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSelections.AfterSelect
        ' Skips selections made while SetEventsEnabled has turned events off.
        If GetEventsEnabled() = False Then Return
        Trace.WriteLine(Me.Name & ".tvProfiles_AfterSelect")
        ' Root nodes are named by profile key and children by segment key. Clearing the segment
        ' key here is what makes the other methods treat the selection as a whole profile.
        If e.Node.Parent Is Nothing Then
            analysis.FaultingSelectedProfileKey.SetValue(e.Node.Name)
            analysis.FaultingSelectedSegmentKey.SetValue(String.Empty)
            LoadSegmentResults()
        Else
            analysis.FaultingSelectedProfileKey.SetValue(e.Node.Parent.Name)
            analysis.FaultingSelectedSegmentKey.SetValue(e.Node.Name)
            LoadJointResults()
        End If
    End Sub

    Friend Overrides Sub Initialize(ByVal ribbonControl As DevExpress.XtraBars.Ribbon.RibbonControl)
    End Sub

    Private Sub LoadJointResults()
        gvResults.BeginDataUpdate()
        ' Columns are cleared first, so an empty key leaves the grid with no columns rather than
        ' stale ones.
        gvResults.Columns.Clear()
        If analysis.FaultingSelectedSegmentKey.Length <> 0 Then
            Charts.ChartJointFaulting2(chartFirst.Chart, analysis.FaultingSelectedProfileKey.GetValue, analysis.FaultingSelectedSegmentKey.GetValue, False)
            ' Processes pending window messages after the first chart is drawn and before the
            ' second chart's painting is suspended.
            System.Windows.Forms.Application.DoEvents()
            chartSecond.Chart.SuspendPainting()
            Charts.ChartJointFaulting(chartSecond.Chart, analysis.FaultingSelectedProfileKey.GetValue, analysis.FaultingSelectedSegmentKey.GetValue, False)
            ' Gives the second chart a zoom history based on the first chart's X range, so this
            ' must follow the first chart's redraw.
            chartSecond.ResetZoomHistory(chartFirst.Chart.ChartArea.AxisX.Min, chartFirst.Chart.ChartArea.AxisX.Max)
            chartSecond.Chart.ResumePainting()
            Dim tbl As DataTable
            tbl = AFMGenerator.CreateJointFaultingTable(analysis.FaultingSelectedSegment)
            grdResults.DataSource = tbl
            gvResults.PopulateColumns()
            ' Hides and aligns columns by index, so this depends on the column order
            ' CreateJointFaultingTable produces.
            gvResults.Columns(0).Visible = False
            gvResults.Columns(1).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            gvResults.Columns(2).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        End If
        ' Runs even when no key is set, so the EndDataUpdate call always closes the batch opened
        ' above.
        grdResults.UpdateColumnFormats()
        gvResults.EndDataUpdate()
        gvResults.BestFitColumns()
    End Sub

    Private Sub LoadSegmentResults()
        gvResults.BeginDataUpdate()
        gvResults.Columns.Clear()
        If analysis.FaultingSelectedProfileKey.Length <> 0 Then
            Charts.ChartProfileMaxFaulting(chartFirst.Chart, analysis.FaultingSelectedProfileKey.GetValue, False)
            System.Windows.Forms.Application.DoEvents()
            chartSecond.Chart.SuspendPainting()
            Charts.ChartProfileAccumulatedFaulting(chartSecond.Chart, analysis.FaultingSelectedProfileKey.GetValue, False)
            chartSecond.ResetZoomHistory(chartFirst.Chart.ChartArea.AxisX.Min, chartFirst.Chart.ChartArea.AxisX.Max)
            chartSecond.Chart.ResumePainting()
            Dim tbl As DataTable
            ' Builds the profile table from the whole analysis, passing CrLf from ControlChars as
            ' an argument.
            tbl = AFMGenerator.CreateProfileFaultingTable(analysis, analysis.FaultingSelectedProfileKey.GetValue, CrLf)
            grdResults.DataSource = tbl
            gvResults.PopulateColumns()
        End If
        grdResults.UpdateColumnFormats()
        gvResults.EndDataUpdate()
        gvResults.BestFitColumns()
    End Sub

#Region "Public Methods"


    Friend Overrides Sub ClearData()
        chartFirst.Clear()
        chartSecond.Clear()
        ' After this, the tree handlers and print handlers fail until UpdateData runs again.
        analysis = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        analysis = CType(Common.Application.Project.Analyses(AnalysisType.eAnalysisType.AutomatedFaulting), Analysis)
        If analysis.Analyzed Then
            tvSelections.Nodes.Clear()
            ' Each root takes its title from the profile expanded against the analysis files. Each
            ' segment node's text is built from that expanded file.
            For Each ps As SelectedProfile In analysis.ActualSelections
                Dim su As ExpandedSelection = ps.Expand(analysis.FilesReadOnly)
                Dim tnProfile As TreeNode = tvSelections.Nodes.Add(ps.Key, su.Title)
                For Each afmSegment As AFM.Segment In analysis.Segments(ps.Key)
                    Dim tnSerial As TreeNode = tnProfile.Nodes.Add(afmSegment.Key, afmSegment.ToString(su.File))
                    ' Only a segment node can match, so a stored segment selection is restored
                    ' after the rebuild but a profile-only selection is not.
                    If tnSerial.Name = analysis.FaultingSelectedSegmentKey.GetValue Then
                        tvSelections.SelectedNode = tnSerial
                        tnSerial.EnsureVisible()
                    End If
                Next
            Next
        Else
            ' When the analysis is not yet analyzed, the tree, grid and charts are emptied.
            tvSelections.Nodes.Clear()
            grdResults.DataSource = Nothing
            chartFirst.Clear()
            chartSecond.Clear()
        End If

        ' Events are switched off only around the language refresh and are re-enabled afterwards.
        SetEventsEnabled(False)
        Me.UpdateLanguage()
        SetEventsEnabled(True)
    End Sub

    Friend Overrides Sub UpdateLanguage()
        chartFirst.UpdateStrings()
        chartSecond.UpdateStrings()
    End Sub

#End Region

End Class
End Namespace

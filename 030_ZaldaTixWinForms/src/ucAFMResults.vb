' Shows the automated faulting analysis of the current project as a tree of profiles and their
' segments, with two charts and a results grid. UpdateData takes the analysis from the workspace
' and builds the tree. Picking a node stores a profile key and a segment key on the analysis, and
' LoadSegmentResults or LoadJointResults then redraws both charts and rebuilds the grid from those
' keys. The print handlers read the same stored keys, so printed charts follow the last selection.
' An empty segment key means the whole profile is shown; a non-empty one means one segment's
' joints.
Imports DevExpress.Utils
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Reports.Analyses.AFM
Imports LORDATIX.UI.Win

Friend NotInheritable Class ucAFMResults
    Inherits IContentControl

    'The actual analysis being viewed
    Private moAnalysis As AFM.Analysis

    ''' <summary>
    ''' Makes the same choice as the on-screen loaders: an empty segment key charts the profile's
    ''' maximum faulting, otherwise the segment's joints; the final True marks the print pass where
    ''' the screen passes False.
    ''' </summary>
    Private Sub chartFirst_DrawChartForPrinting(ByVal aoChart As ChartEx) Handles chartFirst.DrawChartForPrinting
        If moAnalysis.FaultingSelectedSegmentKey.Length = 0 Then
            Charts.ChartProfileMaxFaulting(aoChart, moAnalysis.FaultingSelectedProfileKey.GetValue, True)
        Else
            Charts.ChartJointFaulting2(aoChart, moAnalysis.FaultingSelectedProfileKey.GetValue, moAnalysis.FaultingSelectedSegmentKey.GetValue, True)
        End If
    End Sub

    ''' <summary>
    ''' Print counterpart of the second chart, chosen from the stored keys in the same way.
    ''' </summary>
    Private Sub chartSecond_DrawChartForPrinting(ByVal aoChart As ChartEx) Handles chartSecond.DrawChartForPrinting
        If moAnalysis.FaultingSelectedSegmentKey.Length = 0 Then
            Charts.ChartProfileAccumulatedFaulting(aoChart, moAnalysis.FaultingSelectedProfileKey.GetValue, True)
        Else
            Charts.ChartJointFaulting(aoChart, moAnalysis.FaultingSelectedProfileKey.GetValue,
                moAnalysis.FaultingSelectedSegmentKey.GetValue, True)
        End If
    End Sub

    Private Sub tvSelections_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSelections.AfterSelect
        ' Skipped unless Ready is True, which UpdateData sets only at its end.
        If Ready Then
            ' Root nodes are named by profile key and child nodes by segment key, so a root clears
            ' the segment key to show the whole profile, while a child stores its parent's profile
            ' key together with its own segment key.
            If e.Node.Parent Is Nothing Then
                moAnalysis.FaultingSelectedProfileKey.SetValue(e.Node.Name)
                moAnalysis.FaultingSelectedSegmentKey.SetValue("")
                LoadSegmentResults()
            Else
                moAnalysis.FaultingSelectedProfileKey.SetValue(e.Node.Parent.Name)
                moAnalysis.FaultingSelectedSegmentKey.SetValue(e.Node.Name)
                LoadJointResults()
            End If
        End If
    End Sub

    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

    End Sub

    Private Sub LoadJointResults()
        gvResults.BeginDataUpdate()
        gvResults.Columns.Clear()
        ' With no stored segment nothing is charted or bound, but the columns are still cleared,
        ' leaving the grid without columns.
        If moAnalysis.FaultingSelectedSegmentKey.Length <> 0 Then
            Charts.ChartJointFaulting2(chartFirst.Chart, moAnalysis.FaultingSelectedProfileKey.GetValue, moAnalysis.FaultingSelectedSegmentKey.GetValue, False)
            ' Painting is held until the second chart's X range is reset to the first chart's min
            ' and max, so both charts show the same span and zooming starts from it.
            chartSecond.Chart.SuspendPainting()
            Charts.ChartJointFaulting(chartSecond.Chart, moAnalysis.FaultingSelectedProfileKey.GetValue,
                moAnalysis.FaultingSelectedSegmentKey.GetValue, False)
            chartSecond.ResetZoomHistory(chartFirst.Chart.ChartArea.AxisX.Min, chartFirst.Chart.ChartArea.AxisX.Max)
            chartSecond.Chart.ResumePainting()

            ' The selected profile supplies the file key used to look up the project file for the
            ' joint table.
            Dim loProfile As SelectedProfile = moAnalysis.ActualSelections(moAnalysis.FaultingSelectedProfileKey.GetValue)
            Dim loTable As DataTable = AFMGenerator.CreateJointFaultingTable(Workspace.Project.Files(loProfile.FileKey.GetValue),
                moAnalysis.FaultingSelectedSegment, moAnalysis.UnitInfo)

            grdResults.DataSource = loTable

            gvResults.PopulateColumns()
            gvResults.Columns(0).Visible = False 'Hide the handle column
            ' These alignments depend on the column order the joint table produces.
            gvResults.Columns(1).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            gvResults.Columns(2).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
        End If
        ' Runs whether or not a table was bound, so BeginDataUpdate and EndDataUpdate stay paired.
        grdResults.UpdateColumnFormats()
        gvResults.EndDataUpdate()
        gvResults.BestFitColumns()
    End Sub

    Private Sub LoadSegmentResults()
        gvResults.BeginDataUpdate()
        gvResults.Columns.Clear()
        ' Same flow as LoadJointResults, but keyed only on the profile.
        If moAnalysis.FaultingSelectedProfileKey.Length <> 0 Then
            Charts.ChartProfileMaxFaulting(chartFirst.Chart, moAnalysis.FaultingSelectedProfileKey.GetValue, False)
            chartSecond.Chart.SuspendPainting()
            Charts.ChartProfileAccumulatedFaulting(chartSecond.Chart, moAnalysis.FaultingSelectedProfileKey.GetValue, False)
            chartSecond.ResetZoomHistory(chartFirst.Chart.ChartArea.AxisX.Min, chartFirst.Chart.ChartArea.AxisX.Max)
            chartSecond.Chart.ResumePainting()

            Dim loTable As DataTable = AFMGenerator.CreateProfileFaultingTable(moAnalysis,
                moAnalysis.FaultingSelectedProfileKey.GetValue, vbNewLine)
            grdResults.DataSource = loTable

            gvResults.PopulateColumns()
        End If
        grdResults.UpdateColumnFormats()
        gvResults.EndDataUpdate()
        gvResults.BestFitColumns()
    End Sub

    Public Overrides Sub ClearData()
        'These two are in case there's only one Profile with a single joint
        chartFirst.Clear()
        chartSecond.Clear()

        moAnalysis = Nothing
    End Sub


    Public Overrides Sub UpdateData()
        ' Replaced on every refresh; when the analysis is not analyzed, only the charts are
        ' cleared and the old tree nodes remain.
        moAnalysis = Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting)
        If moAnalysis.Analyzed Then
            'Fill the tree view
            tvSelections.Nodes.Clear()
            For Each loProfile As SelectedProfile In moAnalysis.ActualSelections
                Dim loExpandedSelection As ExpandedSelection = loProfile.Expand(moAnalysis.FilesReadOnly)
                Dim loNode As TreeNode = tvSelections.Nodes.Add(loProfile.Key, loExpandedSelection.Title)
                For Each loSegment As ZaldaTix.Common.Analyses.AFM.Segment In moAnalysis.Segments(loProfile.Key)
                    Dim loSegmentNode As TreeNode = loNode.Nodes.Add(loSegment.Key,
                        ZaldaTix.Reports.Utils.SegmentToString(loSegment, loExpandedSelection.File))
                    ' Selecting the node with the stored segment key raises AfterSelect, which
                    ' loads its joints only if Ready is already True.
                    If loSegmentNode.Name = moAnalysis.FaultingSelectedSegmentKey.GetValue Then
                        tvSelections.SelectedNode = loSegmentNode
                        loSegmentNode.EnsureVisible()
                    End If
                Next
            Next
        Else
            chartFirst.Clear()
            chartSecond.Clear()
        End If
        ' Ready is dropped while strings are refreshed and raised afterwards, enabling the tree
        ' handler.
        Me.Ready = False
        Call UpdateLanguage()
        Me.Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        chartFirst.UpdateStrings()
        chartSecond.UpdateStrings()
    End Sub
End Class

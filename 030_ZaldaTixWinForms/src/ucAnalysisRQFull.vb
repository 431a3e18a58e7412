' Fills a grid with the full ride-quality results of the current project, or clears it when the
' analysis hasn't run, then rebuilds and right-aligns the columns after the leading ones.
Imports ZaldaTix.Common

Partial Friend NotInheritable Class ucAnalysisRQFull

    Friend Sub Hide()
        Visible = False
    End Sub

    Friend Sub Show()
        Visible = True
    End Sub

    Friend Sub ClearData()
        grdResults.DataSource = Nothing
    End Sub

    Friend Sub UpdateData()
        ' With no project open, the grid keeps whatever it showed before.
        If Workspace.Project Is Nothing Then Return

        Dim RqAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis = Workspace.Project.Analyses(eAnalysisType.RideQuality)

        gvResults.BeginUpdate()

        If RqAnalysis.Analyzed Then
            grdResults.DataSource = Reports.Analyses.RQ.Tables.CreateResultsFullTable(RqAnalysis)
        Else
            grdResults.DataSource = Nothing
        End If
        gvResults.PopulateColumns()

        grdResults.UpdateColumnFormats()

        ' Only column 0 stays left-aligned when left/right is required, otherwise columns 0 and 1
        ' do.
        If RqAnalysis.CurrentRQIndex.RequiresLeftRight Then
            For idx As Integer = 1 To gvResults.Columns.Count - 1
                gvResults.Columns(idx).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Next
        Else
            For idx As Integer = 2 To gvResults.Columns.Count - 1
                gvResults.Columns(idx).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Next
        End If

        ' Widths are fitted after alignment, while updates are still suspended.
        gvResults.BestFitColumns()

        gvResults.EndUpdate()

    End Sub

End Class

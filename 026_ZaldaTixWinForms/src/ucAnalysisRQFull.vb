Imports DevExpress.Utils
Imports DevExpress.XtraGrid

Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RQ
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisRQFull

#Region "UI Control Methods"

    ''' <summary>
    ''' Set the visibility of control to hidden
    ''' </summary>
    Friend Sub Hide()
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Set the visibility of control to visible
    ''' </summary>
    Friend Sub Show()
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Clear the data on the control
    ''' </summary>
    Friend Sub ClearData()
        grdResults.DataSource = Nothing
    End Sub

#End Region

#Region "Update UI methods"

    ''' <summary>
    ''' Update the control's data
    ''' </summary>
    Friend Sub UpdateData()
        ' Without a project the grid keeps its current contents.
        If Application.Project Is Nothing Then Exit Sub
        Dim RQ As Common.Analyses.RQ.Analysis = Application.Project.Analyses(AnalysisType.eAnalysisType.RideQuality)
        ' Batches the changes so the grid redraws once, at EndUpdate.
        gvResults.BeginUpdate()
        'Populate the results
        If RQ.Analyzed Then
            grdResults.DataSource = Common.Analyses.RQ.Tables.CreateResultsFullTable(RQ)
        Else
            grdResults.DataSource = Nothing
        End If
        ' Columns are rebuilt from the new data source, so formats and alignment must be applied
        ' after this call.
        gvResults.PopulateColumns()
        grdResults.UpdateColumnFormats()

        'Right-align all of the data except for the leading columns
        If RQ.CurrentRQIndex.RequiresLeftRight Then
            ' With left/right results only column 0 keeps left alignment; every later column is
            ' right-aligned.
            For i As Integer = 1 To gvResults.Columns.Count - 1
                gvResults.Columns(i).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            Next
        Else
            ' Otherwise columns 0 and 1 both keep left alignment.
            For i As Integer = 2 To gvResults.Columns.Count - 1
                gvResults.Columns(i).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            Next
        End If

        gvResults.BestFitColumns()

        gvResults.EndUpdate()
    End Sub

#End Region

End Class
End Namespace

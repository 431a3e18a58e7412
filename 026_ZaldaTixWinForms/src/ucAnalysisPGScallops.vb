Imports LORDATIX
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Win.Analyses.PG
Imports ZaldaTix.WinCharts
Imports LORDATIX.UI.Win
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Utils
Imports ZaldaTix.Win
Imports ZaldaTix.Common.Analyses

Namespace ZaldaTix.WinForms
''' <summary>
''' Shows the profilograph scallop results for one selected profile. The chosen profile key and
''' scallop view are stored on the analysis object and read back from it when the results load.
''' </summary>
Friend NotInheritable Class ucAnalysisPGScallops
    Inherits IContentControl

    'The analysis object associated with this user control.
    Private mAnalysis As PG.Analysis

    'True if initialization has completed.
    Private mLoaded As Boolean

    'Initializes the class.
    Friend Overrides Sub Initialize(ByVal rc As RibbonControl)
        'Throughout the user control, initialization must be careful not to write values back
        'to the analysis object or modify user control properties.

        'Load the values of the scallop type drop down list.
        ddScallopType.AddItem(My.Resources.Strings.All, ScallopViewType.eScallopViewType.All)
        ' Each item's value is the enum value, which the selection handler casts back to
        ' eScallopViewType.
        ddScallopType.AddItem(My.Resources.Strings.Up, ScallopViewType.eScallopViewType.Up)
        ddScallopType.AddItem(My.Resources.Strings.Down, ScallopViewType.eScallopViewType.Down)

    End Sub

    'Loads the results into the controls.
    Private Sub LoadResults()

        'Re-draw the default chart with the appropriate profile.
        Charts.DrawDefectiveChart(chartResults.Chart, mAnalysis.SelectedProfiles(mAnalysis.ScallopsSelectionKey.GetValue()), False)
        chartResults.UpdateDefaultAxisRanges(True)

        'Load the grid.
        grdResults.BeginUpdate()

        ' The table is built from the values stored on the analysis, so they must be set before
        ' this call.
        grdResults.DataSource = Tables.CreateScallopsResultsTable(mAnalysis, mAnalysis.ScallopsSelectionKey.GetValue(), mAnalysis.ScallopsView.GetValue(), ControlChars.CrLf)
        ' Columns are rebuilt from the new table on every load, so the alignments below have to be
        ' set again each time.
        gvResults.PopulateColumns()
        grdResults.UpdateColumnFormats()

        'Set column alignments here to get around limitation of column formatting.
        gvResults.Columns(0).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
        ' This assumes the table has at least four columns, with text in the first and numbers in
        ' the rest.
        gvResults.Columns(1).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
        gvResults.Columns(2).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
        gvResults.Columns(3).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far

        grdResults.EndUpdate()
        ' Fitting after EndUpdate measures the final content.
        gvResults.BestFitColumns()

    End Sub

    'Clear the data from the controls.
    Friend Overrides Sub ClearData()

        'Let go of the analysis object.
        mAnalysis = Nothing

        'Clear the controls.
        chartResults.Clear()
        grdResults.DataSource = Nothing

    End Sub

    'Loads the data from the analysis object into the controls.
    Friend Overrides Sub UpdateData()
        'Throughout the user control, initialization must be careful not to write values back
        'to the analysis object or modify user control properties.

        'Get the analysis object.
        mAnalysis = DirectCast(Application.Project.Analyses(AnalysisType.eAnalysisType.Profilograph), PG.Analysis)

        'Load the scallop results.
        If mAnalysis.Analyzed AndAlso mAnalysis.ScallopsSelectionKey.Length <> 0 Then
            ' Results load only when the analysis has run and a profile key is stored; otherwise
            ' an empty chart and table are shown.
            Me.LoadResults()
        Else
            Charts.DrawDefectiveChart(chartResults.Chart, Nothing, False)
            StringTableControls.Clear(grdResults, gvResults)
        End If

        'Reset the events flags.
        mLoaded = False

        'Fill in the profiles drop down list.
        ddProfile.Properties.Items.Clear()
        For Each pSelectedProfile As SelectedProfile In mAnalysis.SelectedProfiles
            Dim pExpandedSelection As ExpandedSelection = pSelectedProfile.Expand(mAnalysis.FilesReadOnly)
            ' The item value is the profile key, so the stored key selects the matching item
            ' below.
            ddProfile.AddItem(pExpandedSelection.Title, pSelectedProfile.Key)
        Next
        ' mLoaded is still False here, so this selection does not write back to the analysis or
        ' reload the results.
        ddProfile.SetCurrentItem(mAnalysis.ScallopsSelectionKey.GetValue())

        'Set the value for scallop type value.
        ddScallopType.SetCurrentItem(mAnalysis.ScallopsView.GetValue())

        'Enable events.
        mLoaded = True

    End Sub

    'Updates the language for all of the controls in the user control.
    Friend Overrides Sub UpdateLanguage()

        'Load the language.
        lblProfile.Text = My.Resources.Strings.Profile
        lblType.Text = My.Resources.Strings.Scallops

        'Set the cell accessible names for narration.
        ddProfile.AccessibilityObject.Name = lblProfile.Text
        ' This copies the label text, so it must follow the label updates above.
        ddScallopType.AccessibilityObject.Name = lblType.Text

        'Update the strings in the chart.
        chartResults.UpdateStrings()

    End Sub

    Private Sub grdResults_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdResults.Resize
    End Sub

    Private Sub chartResults_DrawChartForPrinting(ByVal chart As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting
        If mAnalysis.Analyzed AndAlso mAnalysis.ScallopsSelectionKey.Length <> 0 Then
            Charts.DrawDefectiveChart(chart, mAnalysis.SelectedProfiles(mAnalysis.ScallopsSelectionKey.GetValue()), True)
        Else
            Charts.DrawDefectiveChart(chart, Nothing, True)
        End If
    End Sub

    Private Sub ddType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddScallopType.SelectedIndexChanged

        'Update the configuration and results if necessary.
        If mLoaded = True Then
            Utils.AddTrace(Name, ddScallopType.Name, ddScallopType.SelectedInt32Item.Text)
            ' The value is stored before reloading because LoadResults reads it back from the
            ' analysis.
            mAnalysis.ScallopsView.SetValue(CType(ddScallopType.SelectedInt32Item.Value, ScallopViewType.eScallopViewType))
            Me.LoadResults()
        End If
    End Sub

    Private Sub ddProfile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddProfile.SelectedIndexChanged

        'Update the configuration and analysis results if necessary.
        If mLoaded = True Then
            Utils.AddTrace(Name, ddProfile.Name, ddProfile.SelectedStringItem.Text)
            mAnalysis.ScallopsSelectionKey.SetValue(ddProfile.SelectedStringItem.Value)
            Me.LoadResults()
        End If

    End Sub

    Private Sub ucAnalysisPGScallops_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chartResults.DelayedAspectInitializeOnLoad = True
    End Sub

End Class
End Namespace

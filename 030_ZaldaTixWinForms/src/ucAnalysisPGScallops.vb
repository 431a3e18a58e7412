' Shows the scallop results of the profilograph analysis as a chart and a grid, with one dropdown
' for the profile and one for the scallop view type. UpdateData takes the analysis from the
' workspace, draws the results and refills the profile dropdown. The mbReady flag is cleared while
' the dropdowns are refilled and their current items set, so the change handlers do nothing during
' that time. Once the user changes a dropdown, the handler writes the choice into the analysis and
' calls LoadResults, which redraws the chart and rebuilds the grid from those stored values.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Reports.Analyses.PG
Imports ZaldaTix.Reports.Analyses.PG.Charts
Imports ZaldaTix.Reports.Analyses.PG.Tables

Friend NotInheritable Class ucAnalysisPGScallops
    Inherits IContentControl

    ''' <summary>
    ''' False while UpdateData refills the dropdowns, so the selection-changed handlers neither
    ''' write back to the analysis nor reload results in that time.
    ''' </summary>
    Private mbReady As Boolean
    ''' <summary>
    ''' Set by UpdateData and cleared by ClearData, and the handlers and LoadResults dereference it.
    ''' </summary>
    Private moAnalysis As ZaldaTix.Common.Analyses.PG.Analysis

#Region " Form Control "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Private Sub ucAnalysisPGScallops_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Give the chart a little kick for the first time it shows up
        ' This will take care of a bizarre problem on reports
        chartResults.InteractionEnabled = True
    End Sub

    Private Sub chartResults_DrawChartForPrinting(aoChart As LORDATIX.UI.Win.ChartEx) Handles chartResults.DrawChartForPrinting
        ' The print output shows the selected profile only when the analysis has run and a
        ' selection key exists. Otherwise the chart is drawn with Nothing, and the True argument
        ' marks drawing for printing.
        If moAnalysis.Analyzed AndAlso moAnalysis.ScallopsSelectionKey.Length <> 0 Then
            DrawDefectiveChart(aoChart, moAnalysis, moAnalysis.SelectedProfiles(moAnalysis.ScallopsSelectionKey.GetValue), True)
        Else
            DrawDefectiveChart(aoChart, moAnalysis, Nothing, True)
        End If
    End Sub

#End Region

    Private Sub ddProfile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProfile.SelectedIndexChanged
        If Not mbReady Then Exit Sub

        ' The choice is stored in the analysis rather than here, so printing and the next
        ' UpdateData use the same profile.
        moAnalysis.ScallopsSelectionKey.SetValue(ddProfile.SelectedStringItem.Value)

        LoadResults()
    End Sub

    Private Sub ddType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddScallopType.SelectedIndexChanged
        If Not mbReady Then Exit Sub

        ' The dropdown holds the enum as an Int32 (see Initialize), so it is cast back here.
        moAnalysis.ScallopsView.SetValue(CType(ddScallopType.SelectedInt32Item.Value, ScallopViewType.eScallopViewType))

        LoadResults()
    End Sub

#Region " IContentControl Members "
    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' Each item value is the enum cast to Integer, which is what the type handler and
        ' UpdateData's SetCurrentItem expect.
        ddScallopType.AddItem(Languages.Strings.All, CInt(ScallopViewType.eScallopViewType.All))
        ddScallopType.AddItem(Languages.Strings.Up, CInt(ScallopViewType.eScallopViewType.Up))
        ddScallopType.AddItem(Languages.Strings.Down, CInt(ScallopViewType.eScallopViewType.Down))
    End Sub

    Private Sub LoadResults()
        DrawDefectiveChart(chartResults.Chart, moAnalysis, moAnalysis.SelectedProfiles(moAnalysis.ScallopsSelectionKey.GetValue), False)
        chartResults.UpdateDefaultAxisRanges(True)

        ' The data source swap and column setup are wrapped in Begin/EndUpdate so the grid
        ' repaints once. The code indexes columns 0 to 3, so the table needs at least four
        ' columns: the first is left-aligned and the others right-aligned.
        grdResults.BeginUpdate()
        grdResults.DataSource = CreateScallopsResultsTable(moAnalysis, moAnalysis.ScallopsSelectionKey.GetValue,
                                                           moAnalysis.ScallopsView.GetValue, vbNewLine)
        gvResults.PopulateColumns()
        grdResults.UpdateColumnFormats()
        gvResults.Columns(0).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        gvResults.Columns(1).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        gvResults.Columns(2).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        gvResults.Columns(3).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        grdResults.EndUpdate()

        ' Column widths are fitted after EndUpdate, so they are measured on the finished columns.
        gvResults.BestFitColumns()
    End Sub

    Public Overrides Sub ClearData()
        moAnalysis = Nothing
        chartResults.Clear()
        grdResults.DataSource = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        moAnalysis = CType(Workspace.Project.Analyses(eAnalysisType.Profilograph), ZaldaTix.Common.Analyses.PG.Analysis)

        If moAnalysis.Analyzed AndAlso moAnalysis.ScallopsSelectionKey.Length <> 0 Then
            LoadResults()
        Else
            ' With no results or no selection, the chart is drawn empty and the grid columns are
            ' removed, so columns from an earlier load do not stay visible.
            DrawDefectiveChart(chartResults.Chart, moAnalysis, Nothing, False)
            grdResults.DataSource = Nothing
            gvResults.Columns.Clear()
        End If

        mbReady = False
        ddProfile.Properties.Items.Clear()
        For Each loSP As Common.SelectedProfile In moAnalysis.SelectedProfiles
            ' Expanding against the read-only files gives the title shown for each profile, while
            ' its key is kept as the item value.
            Dim loEP As Common.ExpandedSelection = loSP.Expand(moAnalysis.FilesReadOnly)
            ddProfile.AddItem(loEP.Title, loSP.Key)
        Next
        ddProfile.SetCurrentItem(moAnalysis.ScallopsSelectionKey.GetValue)
        ddScallopType.SetCurrentItem(CInt(moAnalysis.ScallopsView.GetValue))
        mbReady = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        lblProfile.Text = Languages.Strings.Profile
        lblType.Text = Languages.Strings.Scallops

        ddProfile.AccessibilityObject.Name = lblProfile.Text
        ddScallopType.AccessibilityObject.Name = lblType.Text

        chartResults.UpdateStrings()
    End Sub
#End Region

End Class

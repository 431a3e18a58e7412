' A user control that lets the user choose profiles for the project's PrecisionBias analysis, runs
' that analysis on a background worker and shows a summary grid of its results. Selector events
' and ribbon actions change the analysis's selected profiles and then clear its results. The
' analysis's StateChanged event, and a successful worker run, reload the grid and reset which
' controls are enabled. UpdateData must run first: the selection handlers do nothing until it sets
' Loaded.
Imports LORDATIX.UI.Win
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisPB
    Inherits IAnalysisControl

    ''' <summary>
    ''' Declared WithEvents so the StateChanged handler follows whichever analysis UpdateData
    ''' assigns. ClearData sets it to Nothing.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.PB.Analysis

#Region " Events "
    Friend Sub New()
        Me.InitializeComponent()

        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
    End Sub
#End Region

#Region " Implementation "
    ''' <summary>
    ''' Keeps the grid and the enabled states in step with any change the analysis reports,
    ''' including cleared results.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        LoadResults()
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. The action argument passed to RunWorkerAsync is not read here.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        moAnalysis.Analyze()
    End Sub

    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        ' The status dialog is hidden on both paths. On success the results are loaded before it
        ' closes; on failure a warning box follows.
        If moAnalysis.Analyzed Then
            LoadResults()
            moStatus.HideDialog()
        Else
            moStatus.HideDialog()
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Utils.AddTrace("ucAnalysisPB", "btnAnalyze_Click")
        ' The worker is started before the status dialog is shown, so the completion handler can
        ' hide it.
        moBackgroundWorker.RunWorkerAsync(Common.eAction.Analyze)
        moStatus.ShowDialog(Me.ParentForm, My.Resources.Strings.ZaldaTix, My.Resources.Strings.Analyze)
    End Sub

    Private Sub ucProfiles_SelectionAdded(ByVal oSelection As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        ' Selector events raised while UpdateData repopulates the selector are ignored, so loading
        ' stored selections does not clear stored results.
        If Not Loaded Then
            Return
        End If

        ' A checked profile is added and an unchecked one is removed by file and profile key.
        ' Either way the old results no longer match the selection and are cleared.
        If oSelection.ProfileSelected = True Then
            moAnalysis.AddSelection(oSelection.FileKey, oSelection.ProfileKey)
        Else
            moAnalysis.SelectedProfiles.Remove(oSelection.FileKey, oSelection.ProfileKey)
        End If
        moAnalysis.ClearResults()
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Not Loaded Then
            Return
        End If
        moAnalysis.ClearResults()
    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Not Loaded Then
            Return
        End If
        moAnalysis.ClearResults()
    End Sub

    Private Sub EnableControls()
        If Me.Visible Then
            ' The ribbon is shared, so its Report item is only touched while this control is
            ' showing.
            moRibbonPage.Ribbon.Items(My.Resources.Strings.Report).Enabled = moAnalysis.Analyzed
        End If
        ' Analyze is offered only when there are no current results and the selection validates.
        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate()
        grdResults.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub

    Friend Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
    End Sub

    Friend Overrides Sub Initialize(ByVal foRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        moStatus = New frmStatus
        UpdateLanguage()

        moRibbonPage.Visible = False
        ' The page group is added hidden to the first ribbon page, before the base initialization.
        foRibbon.Pages.Item(0).Groups.Add(moRibbonPage)

        MyBase.Initialize(foRibbon)
    End Sub

    Private Sub LoadResults()
        EnableControls()

        grdResults.DataSource = Reports.Analyses.PBGenerator.CreateSummaryTable(moAnalysis)
        ' Right-aligns the second column, so the summary table must have at least two columns.
        grdResultsView.Columns(1).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far

        grdResultsView.BestFitColumns()
    End Sub

    Friend Overrides Sub PerformAction(ByVal foAction As Common.eAction)
        Select Case foAction
            Case Common.eAction.SelectAll
                moAnalysis.AddSelectionAll(Common.Application.Project.Files)
                ' Reloads the selector so its checks reflect the selection just changed in the
                ' analysis.
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()

            Case Common.eAction.SelectCenter
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Center, Common.Application.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()

            Case Common.eAction.SelectLeft
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Left, Common.Application.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()

            Case Common.eAction.SelectRight
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Right, Common.Application.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()

            Case Common.eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
        End Select
    End Sub

    Friend Overrides Sub Show(ByVal foRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Me.Enabled = True
        Me.Visible = True

        foRibbon.Items(My.Resources.Strings.Run).Enabled = True
        foRibbon.Items(My.Resources.Strings.Report).Enabled = True
        foRibbon.Items(My.Resources.Strings.Customize).Enabled = True
        foRibbon.Items(My.Resources.Strings.Copy).Enabled = True
        foRibbon.Items(My.Resources.Strings.Paste).Enabled = True

        ' Show first enables Report unconditionally. Because Visible is now True, EnableControls
        ' then sets it back to Analyzed, so Report stays disabled until results exist.
        EnableControls()
    End Sub
#End Region

#Region " Properties "
    Friend Overrides Sub ClearData()
        ucProfiles.ClearData()
        ' Both the typed reference and the base Analysis are released, so neither keeps the old
        ' project's analysis.
        moAnalysis = Nothing
        MyBase.Analysis = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        ' Cleared for the whole reload so that selection events raised by the selector calls below
        ' are ignored.
        Loaded = False

        Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.PrecisionBias)
        moAnalysis = CType(Analysis, ZaldaTix.Common.Analyses.PB.Analysis)

        ucProfiles.LoadData(moAnalysis.SelectedProfiles)
        ucProfiles.LoadProfiles(True, True, False, False, False)
        ucProfiles.CheckPerformedOnProfiles(True)

        LoadResults()

        Loaded = True
    End Sub

    Friend Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        ucProfiles.UpdateLanguage()

        lblTitle.Text = My.Resources.Strings.AnalysisPB
        btnAnalyze.Text = My.Resources.Strings.Analyze
    End Sub
#End Region

End Class
End Namespace

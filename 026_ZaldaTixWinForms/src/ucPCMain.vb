' Hosts the ProfilerCertification analysis as three child panels (inputs, results details, results
' summary) that share one work area, with the analysis's selected view value deciding which panel
' is visible. UpdateData takes the analysis from the project and binds moAnalysis, so most
' handlers here need it to have run first; ClearData unbinds it again. Initialize has to run
' before Show because it adds the ribbon group and the panels. The Analyze button runs the
' analysis on a background worker behind a status dialog, and completion fills both result panels
' and switches to the summary.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucPCMain

#Region " Class Variables "

    ''' <summary>
    ''' WithEvents moves the StateChanged subscription to whatever object is assigned here:
    ''' UpdateData assigns one and ClearData detaches it by assigning Nothing.
    ''' </summary>
    Private WithEvents moAnalysis As Common.Analyses.PC.Analysis


    ''' <summary>
    ''' The panels are created once with this control, added to tlpWorkArea in Initialize, and shown
    ''' or hidden only through SetView.
    ''' </summary>
    Private moInputs As New ucPCInputs
    Private moResultsDetails As New ucPCResultsDetails
    Private moSummaryAnalysis As New ucPCResultsSummary

#End Region

#Region " Constructor "

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click

    End Sub

#End Region

#Region " Analysis Events "

    ''' <summary>
    ''' SetView already calls EnableControls; an analyzed state also reloads both result panels, and
    ''' LoadResults refreshes the controls again afterwards.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        SetView()
        If moAnalysis.Analyzed Then
            LoadResults()
        Else
            EnableControls()
        End If
    End Sub

#End Region

#Region " Background Worker "

    ''' <summary>
    ''' Runs on the worker thread and does nothing but the analysis; every UI update waits for
    ''' RunWorkerCompleted.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        moAnalysis.Analyze()
    End Sub
    ''' <summary>
    ''' On success the view is set to summary before UpdateData, so UpdateData presses the matching
    ''' menu item and SetView shows the summary panel. On failure the status dialog is hidden before
    ''' the message box opens.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted

        If moAnalysis.Analyzed Then
            LoadResults()
            moAnalysis.SelectedView.SetValue(Common.Analyses.PC.ViewType.eViewType.ResultsSummary)
            UpdateData()
            frStatus.HideDialog()
        Else
            frStatus.HideDialog()
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.AnalysisFailed, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

#End Region

#Region " Command Button Event Handlers "

    Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Utils.AddTrace("Navigate", Me.btnAnalyze.Name, String.Empty)
        ' The worker starts before the status dialog is shown, and RunWorkerCompleted hides the
        ' dialog on either outcome.
        moBackgroundWorker.RunWorkerAsync(Common.eAction.Analyze)
        frStatus.ShowDialog(Me.ParentForm, Languages.My.Resources.Strings.ZaldaTix, Languages.My.Resources.Strings.Analyze)

    End Sub

#End Region

#Region " Menu Navigation Event Handlers "

    Private Sub mnuNavInputs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        ' Each navigation handler first checks AllowMenuClick, then stores the new view value and
        ' applies it through SetView.
        If AllowMenuClick() Then
            Utils.AddTrace("Navigate", "Inputs")
            moAnalysis.SelectedView.SetValue(Common.Analyses.PC.ViewType.eViewType.Inputs)
            SetView()
        End If
    End Sub
    Private Sub mnuNavResultsSummary_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavResultsSummary.ItemClick
        If AllowMenuClick() Then
            Utils.AddTrace("Navigate", "ResultsSummary")
            moAnalysis.SelectedView.SetValue(Common.Analyses.PC.ViewType.eViewType.ResultsSummary)
            ' The summary panel is refreshed from the analysis before it becomes visible.
            moSummaryAnalysis.UpdateData(moAnalysis)
            SetView()
        End If
    End Sub
    Private Sub mnuNavResultsDetails_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavResultsDetails.ItemClick
        If AllowMenuClick() Then
            Utils.AddTrace("Navigate", "ResultsDetails")
            moAnalysis.SelectedView.SetValue(Common.Analyses.PC.ViewType.eViewType.ResultsDetails)
            moResultsDetails.UpdateData(moAnalysis)
            SetView()
        End If
    End Sub

#End Region

#Region " IAnalysisControl Event Handlers "

    Private Sub ucAnalysisPCMain_TemplateSelected(ByVal strFileName As String) Handles MyBase.TemplateSelected
        ' The analysis is reloaded from the project's unit info, and UpdateData then rebinds it
        ' and redraws every panel.
        moAnalysis.LoadFromTemplate(Common.Application.Project.CreateUnitInfo)
        UpdateData()
    End Sub

    Private Sub EnableControls()
        ' The Print ribbon item is only touched while this control is visible.
        If Visible Then
            rpgAnalysis.Ribbon.Items.Item("Print").Enabled = moAnalysis.Analyzed
        End If
        ' For example, Analyzed=False and Validate=True turns Analyze on and Navigate off; once
        ' analyzed, Analyze turns off and Navigate turns on.
        btnAnalyze.Enabled = (Not moAnalysis.Analyzed AndAlso moAnalysis.Validate)
        btnNavigate.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub

#End Region

#Region " IAnalysisControl Functions "

    Friend Overrides Sub Hide()
        ' rpgAnalysis sits on the shared ribbon page, so it has to be hidden together with the
        ' control.
        rpgAnalysis.Visible = False
        Visible = False
        Enabled = False
    End Sub
    Friend Overrides Sub Show(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Enabled = True
        rpgAnalysis.Visible = True
        Visible = True

        ribbon.Items.Item("New").Enabled = False
        ribbon.Items.Item("Open").Enabled = False
        ribbon.Items.Item("Certification").Enabled = False
        ribbon.Items.Item("Save").Enabled = True
        ' Because Visible is already True, the EnableControls call at the end sets Print back to
        ' the analysis's Analyzed value.
        ribbon.Items.Item("Print").Enabled = True

        EnableControls()
    End Sub
    Friend Overrides Sub Initialize(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        frStatus = New frmStatus
        UpdateLanguage()
        rpgAnalysis.AllowMinimize = False
        rpgAnalysis.ShowCaptionButton = False
        rpgAnalysis.Visible = False
        ' The group is added to the first ribbon page and stays hidden until Show.
        ribbon.Pages(0).Groups.Add(rpgAnalysis)

        btnNavigate.Visible = True
        btnNavigate.DropDownControl = mnuNav

        moInputs.Initialize(ribbon)
        moInputs.Dock = DockStyle.Fill
        tlpWorkArea.Controls.Add(moInputs)
        moInputs.Visible = False
        moResultsDetails.Dock = DockStyle.Fill
        tlpWorkArea.Controls.Add(moResultsDetails)
        moResultsDetails.Visible = False
        moSummaryAnalysis.Dock = DockStyle.Fill
        tlpWorkArea.Controls.Add(moSummaryAnalysis)
        moSummaryAnalysis.Visible = False

        ' The base initialization runs after the panels are in place.
        MyBase.Initialize(ribbon)

    End Sub
    Private Sub SetView()
        ' Exactly one panel is visible for each of the three view values; any other value leaves
        ' visibility as it was.
        Select Case moAnalysis.SelectedView.GetValue
            Case Common.Analyses.PC.ViewType.eViewType.Inputs
                moResultsDetails.Visible = False
                moSummaryAnalysis.Visible = False
                moInputs.Visible = True
            Case Common.Analyses.PC.ViewType.eViewType.ResultsDetails
                moInputs.Visible = False
                moSummaryAnalysis.Visible = False
                moResultsDetails.Visible = True
            Case Common.Analyses.PC.ViewType.eViewType.ResultsSummary
                moInputs.Visible = False
                moResultsDetails.Visible = False
                moSummaryAnalysis.Visible = True
        End Select
        lblAnalysisType.Text = Languages.My.Resources.Strings.AnalysisCertification & " - " & moAnalysis.SelectedView.ToString
        EnableControls()
    End Sub
    Friend Overrides Sub ClearData()

        moResultsDetails.ClearData()
        moSummaryAnalysis.ClearData()
        moInputs.ClearData()

        ' Both the typed field and the base field are cleared, so UpdateData has to run again
        ' before handlers that use moAnalysis.
        moAnalysis = Nothing
        MyBase.moAnalysis = Nothing

    End Sub
    Friend Overrides Sub UpdateData()

        ' disableContent is set for the whole refresh and cleared only at the end.
        disableContent = True

        MyBase.moAnalysis = Common.Application.Project.Analyses.Item(Common.AnalysisType.eAnalysisType.ProfilerCertification)
        moAnalysis = DirectCast(MyBase.moAnalysis, Common.Analyses.PC.Analysis)
        ' The pressed menu item is chosen to match the stored view, so the Navigate menu reflects
        ' a view that was saved earlier.
        Select Case moAnalysis.SelectedView.GetValue
            Case Common.Analyses.PC.ViewType.eViewType.Inputs
                mnuNavInputs.Down = True
            Case Common.Analyses.PC.ViewType.eViewType.ResultsDetails
                mnuNavResultsDetails.Down = True
            Case Common.Analyses.PC.ViewType.eViewType.ResultsSummary
                mnuNavResultsSummary.Down = True
        End Select
        moInputs.UpdateData()
        ' Results are loaded only for an analyzed analysis, before SetView shows the panel.
        If moAnalysis.Analyzed Then LoadResults()
        SetView()

        disableContent = False

    End Sub
    Friend Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        btnNavigate.Text = Languages.My.Resources.Strings.Navigate
        mnuNavInputs.Caption = Languages.My.Resources.Strings.Inputs
        mnuNavResultsDetails.Caption = Languages.My.Resources.Strings.PCResultsDetails
        mnuNavResultsSummary.Caption = Languages.My.Resources.Strings.PCResultsSummary
        moInputs.UpdateLanguage()
        ' The result panels take the analysis as an argument, so they are skipped while nothing is
        ' bound.
        If moAnalysis IsNot Nothing Then
            moResultsDetails.UpdateLanguage(moAnalysis)
            moSummaryAnalysis.UpdateLanguage(moAnalysis)
        End If
        ' The label loses its view suffix here until the next SetView adds it back.
        lblAnalysisType.Text = Languages.My.Resources.Strings.AnalysisCertification
        btnAnalyze.Text = Languages.My.Resources.Strings.Analyze
    End Sub
    Friend Overrides Sub PerformAction(ByVal action As Common.eAction)
        Select Case action
            Case Common.eAction.SelectAll
                ' Selecting all files renumbers the runs and refreshes the inputs, then clears
                ' earlier results. Actions other than SelectAll and ClearSelection are ignored.
                moAnalysis.AddSelectionAll(Common.Application.Project.Files)
                moAnalysis.SelectedProfiles.SetRunNumbers()
                moInputs.UpdateData()
                moAnalysis.ClearResults(False)
            Case Common.eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                moInputs.UpdateData()
                moAnalysis.ClearResults(False)
        End Select
    End Sub
    Private Sub LoadResults()
        ' Both result panels are filled before the controls are re-enabled.
        moSummaryAnalysis.UpdateData(moAnalysis)
        moResultsDetails.UpdateData(moAnalysis)
        EnableControls()
    End Sub

#End Region

End Class
End Namespace

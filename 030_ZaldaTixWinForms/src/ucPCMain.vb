' Hosts the analysis fetched from the workspace project under eAnalysisType.ProfilerCertification,
' showing one of three panels (inputs, results summary, results details) in pnlContent according
' to the analysis's SelectedView. UpdateData must run first: it assigns moAnalysis, loads every
' panel, applies the view and only then sets Ready, which the navigation handlers check before
' acting. The navigation menu, template selection and ribbon actions all change the analysis and
' then refresh panels and button states. Analyze runs the calculation off the UI thread, then
' switches to the summary view and reloads everything.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common.Analyses.PC
Imports ZaldaTix.Wpf

Friend NotInheritable Class ucPCMain
    Inherits IAnalysisControl
#Region "Properties"
    ''' <summary>
    ''' Reassigned by UpdateData, so StateChanged always follows the project's current analysis;
    ''' ClearData sets it to Nothing, and the members that read it expect UpdateData to have run
    ''' since.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.PC.Analysis

    ''' <summary>
    ''' SetView already refreshes button states, so the not-analyzed branch refreshes them a second
    ''' time; in the analyzed branch LoadResults repopulates both result panels and refreshes them
    ''' again.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        SetView()
        If moAnalysis.Analyzed = True Then
            LoadResults()
        Else
            EnableControls()
        End If
    End Sub
#End Region
#Region "Events"
    Private Sub mnuNavInputs_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        ' Ready is False while UpdateData is reloading, so navigation is ignored until an analysis
        ' is fully loaded.
        If Ready = True Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Inputs)
            SetView()
        End If
    End Sub

    Private Sub mnuNavResultsSummary_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavResultsSummary.ItemClick
        If Ready = True Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.ResultsSummary)
            ' The target panel gets the current results before SetView makes it visible.
            moFormResultsSummary.UpdateData(moAnalysis)
            SetView()
        End If
    End Sub

    Private Sub mnuNavResultsDetails_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavResultsDetails.ItemClick
        If Ready = True Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.ResultsDetails)
            moFormResultsDetails.UpdateData(moAnalysis)
            SetView()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' An unknown template key does nothing; on a match, UpdateData reloads the panels and view
    ''' from the changed analysis.
    ''' </summary>
    Private Sub TemplateSelectedHandler(asKey As String) Handles Me.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing

        ' Load template
        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) Then
            moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If
    End Sub

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Both handlers are attached once here. moFormInputs exists before this constructor body
        ' runs because field initializers run first.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler moFormInputs.ValidationChanged, AddressOf InputsValidationChangedHandler

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Initialize docks these three panels into pnlContent, and SetView keeps exactly one of them
    ''' visible for a known view value.
    ''' </summary>
    Private ReadOnly moFormInputs As New ucPCInputs
    Private ReadOnly moFormResultsDetails As New ucPCResultsDetails
    Private ReadOnly moFormResultsSummary As New ucPCResultsSummary

    Private Sub InputsValidationChangedHandler()
        UpdateValidation()
    End Sub

    ''' <summary>
    ''' Enable/disable the controls depending on the current analysis state
    ''' </summary>
    Private Sub EnableControls()
        ' The shared ribbon's tbbReport item is changed only while this control is visible, and is
        ' enabled only once results exist.
        If Visible Then moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
        ' Analyze is offered only when there are no results and validation passes; PerformAction
        ' clears results after a selection change, which makes it available again.
        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate
        btnNavigate.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub

    Public Overrides Sub Hide()
        moRibbonPageGroup.Visible = False
        Visible = False
        Enabled = False
    End Sub

    Public Overrides Sub Show(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Enabled = True
        moRibbonPageGroup.Visible = True
        Visible = True
        'Sets status of profile selection buttons on workspace ribbon
        aoRibbon.Items.Item("btnLeft").Enabled = False
        aoRibbon.Items.Item("btnCenter").Enabled = False
        aoRibbon.Items.Item("btnRight").Enabled = False
        aoRibbon.Items.Item("btnAll").Enabled = True
        aoRibbon.Items.Item("btnClear").Enabled = True
        EnableControls()
    End Sub

    ''' <summary>
    ''' Runs once per ribbon: the page group is added hidden to the first ribbon page, and Show/Hide
    ''' then toggle it. UpdateLanguage runs here before any analysis is loaded, hence its Nothing
    ''' check.
    ''' </summary>
    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        UpdateLanguage()
        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        ' Set up for menu
        btnNavigate.Visible = True
        btnNavigate.DropDownControl = mnuNav

        'Add forms to content panel
        moFormInputs.Initialize(aoRibbon)
        moFormInputs.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormInputs)
        moFormInputs.Visible = False
        moFormResultsDetails.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormResultsDetails)
        moFormResultsDetails.Visible = False
        moFormResultsSummary.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormResultsSummary)
        moFormResultsSummary.Visible = False
        MyBase.Initialize(aoRibbon)
    End Sub

    Private Sub LoadResults()
        moFormResultsSummary.UpdateData(moAnalysis)
        moFormResultsDetails.UpdateData(moAnalysis)
        EnableControls()
    End Sub

    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                ' Every file in the project is added, run numbers are reassigned, and the inputs
                ' panel is refreshed. Results are then cleared because they no longer match the
                ' selection.
                moAnalysis.AddSelectionAll(Workspace.Project.Files)
                moAnalysis.SelectedProfiles.SetRunNumbers()
                moFormInputs.UpdateData()
                moAnalysis.ClearResults()

            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                moFormInputs.UpdateData()
                moAnalysis.ClearResults()
        End Select
    End Sub

    Private Sub SetView()
        ' Other panels are hidden before the chosen one is shown; an unrecognised view value
        ' leaves visibility unchanged but still updates the title and buttons.
        Select Case moAnalysis.SelectedView.GetValue
            Case ViewType.eViewType.Inputs
                moFormResultsDetails.Visible = False
                moFormResultsSummary.Visible = False
                moFormInputs.Visible = True
            Case ViewType.eViewType.ResultsDetails
                moFormInputs.Visible = False
                moFormResultsSummary.Visible = False
                moFormResultsDetails.Visible = True
            Case ViewType.eViewType.ResultsSummary
                moFormInputs.Visible = False
                moFormResultsDetails.Visible = False
                moFormResultsSummary.Visible = True
        End Select
        ' For example, the title reads "<AnalysisCertification text>: <view text>", using the
        ' view's ToString.
        lblTitle.Text = ZaldaTix.Languages.Strings.AnalysisCertification & ": " & moAnalysis.SelectedView.ToString
        EnableControls()
    End Sub

    Public Overrides Sub ClearData()
        moFormResultsDetails.ClearData()
        moFormResultsSummary.ClearData()
        moFormInputs.ClearData()
        moAnalysis = Nothing
        IAnalysis = Nothing
    End Sub

    ''' <summary>
    ''' Ready stays False through the whole reload so that navigation clicks made meanwhile are
    ''' skipped.
    ''' </summary>
    Public Overrides Sub UpdateData()
        Ready = False
        IAnalysis = Workspace.Project.Analyses(eAnalysisType.ProfilerCertification)
        ' CType throws if the project holds an analysis of another class under this key.
        moAnalysis = CType(IAnalysis, ZaldaTix.Common.Analyses.PC.Analysis)
        Select Case moAnalysis.SelectedView.GetValue
            ' Presses the menu item that matches the stored view, so the dropdown reflects it
            ' without going through the click handlers' Ready-guarded path.
            Case ViewType.eViewType.Inputs
                mnuNavInputs.Down = True
            Case ViewType.eViewType.ResultsDetails
                mnuNavResultsDetails.Down = True
            Case ViewType.eViewType.ResultsSummary
                mnuNavResultsSummary.Down = True
        End Select

        ' Load inputs
        moFormInputs.UpdateData()

        ' Load results
        If moAnalysis.Analyzed Then LoadResults()

        ' Set view
        SetView()

        ' Set ready state
        Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        btnNavigate.Text = Languages.Strings.Navigate
        mnuNavInputs.Caption = Languages.Strings.Inputs
        mnuNavResultsDetails.Caption = Languages.Strings.PCResultsDetails
        mnuNavResultsSummary.Caption = Languages.Strings.PCResultsSummary
        moFormInputs.UpdateLanguage()
        ' Before the first UpdateData there is no analysis, so the title and result panels are
        ' left untouched.
        If moAnalysis IsNot Nothing Then
            lblTitle.Text = Languages.Strings.AnalysisCertification & ": " & moAnalysis.SelectedView.ToString
            moFormResultsDetails.UpdateLanguage(moAnalysis)
            moFormResultsSummary.UpdateLanguage(moAnalysis)
        End If
        btnAnalyze.Text = Languages.Strings.Analyze
    End Sub

    Private Async Sub btnAnalyze_Click(sender As Object, e As System.EventArgs)
        Dim loStatusWPFVM As StatusVM
        Dim loStatusWPFV As Object

        ' Create status message
        loStatusWPFVM = New StatusVM With {.Message = Languages.Strings.Analyze}
        ' The status window is parented to the host form and shown before work starts; every exit
        ' path below hides it.
        loStatusWPFV = Wpf.WpfHost.CreateStatusWindow(loStatusWPFVM, Me.ParentForm)

        ' Display message
        loStatusWPFV.Show()

        Dim loActivity As System.Diagnostics.Activity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucPCMain)}.{NameOf(btnAnalyze_Click)}")
        ' Disabled during the run to prevent a second concurrent analysis; the Finally block
        ' recomputes it from the new state.
        btnAnalyze.Enabled = False
        Try
            ' Analyze
            Dim lbWasSuccessful As Boolean = Await System.Threading.Tasks.Task.Run(Function() moAnalysis.Analyze)
        Catch ex As Exception
            loStatusWPFV.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            ' Exit Sub still runs the Finally block, so the activity is disposed and buttons are
            ' refreshed even on failure.
            Exit Sub
        Finally
            loActivity?.Dispose()
            EnableControls()
        End Try

        ' Success is judged by the analysis's Analyzed flag rather than the returned value.
        If moAnalysis.Analyzed Then
            LoadResults()

            ' Exit inputs view
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.ResultsSummary)
            ' UpdateData reloads results again and presses the summary menu item to match the new
            ' view.
            UpdateData()
            loStatusWPFV.Hide()
        Else
            loStatusWPFV.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub
End Class

' A WinForms control hosts the APS analysis screen. It swaps an inputs panel and a results panel
' inside pnlContent, keeps ribbon and button states in step with the analysis, and runs the
' analysis on a background task. Initialize must run first: it adds the ribbon group, widens the
' navigation table and adds both child panels hidden. UpdateData re-reads the APS analysis from
' the workspace project, marks the matching menu item, refreshes both children and picks the
' visible panel. State changes, template loads and a successful analyze run all end in UpdateData.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common.Analyses.APS
Imports LORDATIX.Common
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf

Friend NotInheritable Class ucAPSMain

    ''' <summary>
    ''' Any state change rebuilds the whole control from the project, not just the parts that
    ''' changed.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        UpdateData()
    End Sub

    Private Sub btnApplyOffsets_Click(sender As Object, e As EventArgs) Handles btnApplyOffsets.Click
        ' The button stays disabled after applying; only EnableControls turns it back on, setting
        ' it from Analyzed.
        Using activity As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAPSMain)}.{NameOf(btnApplyOffsets_Click)}")
            btnApplyOffsets.Enabled = False
            Cursor = Cursors.WaitCursor
            moAnalysis.ApplyOffsets()
            Cursor = Cursors.Default
        End Using
    End Sub

    Private Sub mnuNavInputs_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        ' Ready is False while UpdateData runs, so these handlers do nothing until it finishes.
        If Ready Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Inputs)
            SetView()
        End If
    End Sub
    Private Sub mnuNavCorrelation_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavCorrelation.ItemClick
        ' The chart views refresh the results panel before SetView shows it, so it reflects the
        ' newly selected view; Inputs skips this.
        If Ready Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Correlation)
            moFormResults.UpdateData()
            SetView()
        End If
    End Sub
    Private Sub mnuNavElevation_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavElevation.ItemClick
        If Ready Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Elevation)
            moFormResults.UpdateData()
            SetView()
        End If
    End Sub
    Private Sub mnuNavSlope_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavSlope.ItemClick
        If Ready Then
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Slope)
            moFormResults.UpdateData()
            SetView()
        End If
    End Sub

    Private Sub TemplateSelectedHandler(key As String) Handles MyBase.TemplateSelected
        Dim loTemplate As Common.AnalysisTemplate = Nothing
        ' An unknown key leaves the analysis and the screen unchanged.
        If Common.Workspace.AnalysisTemplates.TryGetValue(key, loTemplate) Then
            moAnalysis.LoadFromTemplate(loTemplate, Common.Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If
    End Sub

    Friend Sub New()

        InitializeComponent()
        ' btnAnalyze_Click has no Handles clause, so it is attached here.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler moFormInputs.ValidationChanged, AddressOf InputsValidationChangedHandler

    End Sub

    ''' <summary>
    ''' Both child panels are created once and reused; UpdateData and ClearData only refresh or
    ''' clear their contents.
    ''' </summary>
    Private ReadOnly moFormInputs As New ucAPSInputs
    Private ReadOnly moFormResults As New ucAPSResults
    Private WithEvents btnApplyOffsets As New SimpleButton
    ''' <summary>
    ''' Declared WithEvents, so StateChanged follows whichever instance UpdateData assigns.
    ''' </summary>
    Private WithEvents moAnalysis As Common.Analyses.APS.Analysis

    Private Sub InputsValidationChangedHandler()
        UpdateValidation()
    End Sub

    ''' <summary>
    ''' Needs moAnalysis set. For example, with Analyzed True, Analyze is disabled and Apply Offsets
    ''' and Navigate are enabled; with Analyzed False, Analyze depends on Validate.
    ''' </summary>
    Private Sub EnableControls()
        ' The report ribbon item is shared, so it is only touched while this screen is shown.
        If Visible Then
            moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
        End If

        btnAnalyze.Enabled = (Not (moAnalysis.Analyzed) AndAlso moAnalysis.Validate())
        btnApplyOffsets.Enabled = moAnalysis.Analyzed
        btnNavigate.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub
    Public Overrides Sub Hide()
        moRibbonPageGroup.Visible = False
        Visible = False
        Enabled = False
    End Sub
    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                ' Both actions change the profile selection, so only the inputs panel is
                ' refreshed.
                moAnalysis.AddSelectionAll(Common.Workspace.Project.Files)
                moFormInputs.UpdateData()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                moFormInputs.UpdateData()
        End Select

    End Sub
    Public Overrides Sub Show(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Enabled = True
        moRibbonPageGroup.Visible = True
        Visible = True

        ' The alignment buttons are disabled and All and Clear are enabled for this screen;
        ' EnableControls then sets the report button.
        aoRibbon.Items.Item("btnLeft").Enabled = False
        aoRibbon.Items.Item("btnCenter").Enabled = False
        aoRibbon.Items.Item("btnRight").Enabled = False

        aoRibbon.Items.Item("btnAll").Enabled = True
        aoRibbon.Items.Item("btnClear").Enabled = True
        EnableControls()
    End Sub

    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        UpdateLanguage()

        ' Only height and margin are copied here; the width comes from the caption in
        ' UpdateLanguage.
        btnApplyOffsets.Height = btnAnalyze.Height
        btnApplyOffsets.Margin = btnAnalyze.Margin

        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        tblNavigation.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ' A fourth column is added: Navigate moves to column 3 and Apply Offsets takes column 2.
        tblNavigation.ColumnCount = 4

        tblNavigation.SetColumn(btnNavigate, 3)
        tblNavigation.Controls.Add(btnApplyOffsets, 2, 0)

        btnNavigate.Visible = True
        btnNavigate.DropDownControl = mnuNav

        moFormInputs.Initialize(aoRibbon)
        moFormInputs.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormInputs)
        ' Both panels start hidden; SetView shows one of them later.
        moFormInputs.Visible = False

        moFormResults.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormResults)
        moFormResults.Visible = False

        MyBase.Initialize(aoRibbon)
    End Sub

    Private Sub SetView()
        ' All three chart views share the results panel. An unmatched value leaves visibility as
        ' it was, but the title is still updated.
        Select Case moAnalysis.SelectedView.GetValue
            Case ViewType.eViewType.Inputs
                moFormResults.Visible = False
                moFormInputs.Visible = True
            Case ViewType.eViewType.Correlation
                moFormInputs.Visible = False
                moFormResults.Visible = True
            Case ViewType.eViewType.Elevation
                moFormInputs.Visible = False
                moFormResults.Visible = True
            Case ViewType.eViewType.Slope
                moFormInputs.Visible = False
                moFormResults.Visible = True
        End Select
        lblTitle.Text = Strings.AnalysisAPS + ": " + moAnalysis.SelectedView.ToString
    End Sub
    Public Overrides Sub ClearData()
        moFormInputs.ClearData()
        moFormResults.ClearData()
        ' After this, moAnalysis is Nothing, so UpdateData must run before EnableControls or
        ' SetView; UpdateLanguage checks for it.
        moAnalysis = Nothing
        IAnalysis = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        Ready = False
        IAnalysis = Common.Workspace.Project.Analyses(Common.eAnalysisType.APS)
        ' DirectCast throws if the project's APS entry is not this analysis type.
        moAnalysis = DirectCast(IAnalysis, Common.Analyses.APS.Analysis)
        Select Case moAnalysis.SelectedView.GetValue

            Case ViewType.eViewType.Correlation
                mnuNavCorrelation.Down = True
            Case ViewType.eViewType.Slope
                mnuNavSlope.Down = True
            Case ViewType.eViewType.Elevation
                mnuNavElevation.Down = True
            Case ViewType.eViewType.Inputs
                mnuNavInputs.Down = True
        End Select

        moFormInputs.UpdateData()
        moFormResults.UpdateData()

        UpdateLanguage()
        SetView()

        EnableControls()
        Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()

        MyBase.UpdateLanguage()

        btnAnalyze.Text = Strings.Analyze
        btnApplyOffsets.Text = Strings.ApplyOffsets
        ' The width is recomputed after each caption change, so translated text fits.
        btnApplyOffsets.Width = btnApplyOffsets.CalcBestSize.Width
        btnNavigate.Text = Strings.Navigate

        mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)
        mnuNavCorrelation.Caption = ChartType.ToString(ChartType.eChartType.Correlation)
        ' The elevation and slope entries take their captions from the Shifted and Filtered chart
        ' types.
        mnuNavElevation.Caption = ChartType.ToString(ChartType.eChartType.Shifted)
        mnuNavSlope.Caption = ChartType.ToString(ChartType.eChartType.Filtered)

        moFormInputs.UpdateLanguage()
        moFormResults.UpdateLanguage()
        If moAnalysis IsNot Nothing Then
            lblTitle.Text = Strings.AnalysisAPS + ": " + moAnalysis.SelectedView.ToString
        End If
    End Sub
    ''' <summary>
    ''' Analyze is disabled for the whole run. Success is judged by Analyzed, not by whether the
    ''' call returned.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        btnAnalyze.Enabled = False
        Dim loView As New StatusVM With {.Message = Strings.Analyze}
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(loView, ParentForm)
        loStatus.Show()
        Using loActivity As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAPSMain)}.{NameOf(btnAnalyze_Click)}")
            Try
                ' Analyze runs off the UI thread, and the code after Await continues on the UI
                ' thread.
                Await Task.Run(Function() moAnalysis.Analyze())
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using
        If moAnalysis.Analyzed Then
            ' On success the screen opens on the correlation view, and UpdateData sets the
            ' controls again.
            moAnalysis.SelectedView.SetValue(ViewType.eViewType.Correlation)
            UpdateData()
            loStatus.Hide()
        Else
            loStatus.Hide()
            ' On failure, EnableControls re-enables Analyze if the inputs still validate, and then
            ' the user sees the failure message.
            EnableControls()
            WindowsUtils.ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub


End Class

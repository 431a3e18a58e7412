' A WinForms control that drives the power spectral density analysis, binding its settings (octave
' bands or a constant frequency interval, bands per octave, log scale, selected chart) and its
' profile selection to the project's PSD analysis object, running the analysis on a background
' task, and drawing the chosen chart. UpdateData loads the analysis from the workspace with Ready
' set to False, so that filling the controls does not write values back, and sets Ready to True at
' the end. Setting and selection handlers write into the analysis and clear its results. The
' analysis's StateChanged event triggers LoadResults, which redraws or clears the chart and then
' calls EnableControls to recompute which controls are active. Initialize adds the ribbon group
' that Show and Hide later toggle.
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PSD
Imports ZaldaTix.Wpf
Imports ZaldaTix.Wpf.TelemetryUtils
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports LORDATIX.Units

Friend NotInheritable Class ucAnalysisPSDMain
    Inherits IAnalysisControl

    ''' <summary>
    ''' Assigned in UpdateData and set to Nothing in ClearData, so UpdateData must run before any
    ''' handler that reads it. Because it is declared WithEvents, assigning a new object moves the
    ''' StateChanged subscription to that object.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis

#Region "Event Handlers"

    ''' <summary>
    ''' Any state change of the analysis rebuilds the chart and the control states from its Analyzed
    ''' flag.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        LoadResults()

    End Sub


    ''' <summary>
    ''' Printing draws onto the chart that the print path supplies and passes True, while every
    ''' on-screen draw in this control passes False.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(ByVal aoChart As ChartEx) _
        Handles chartResults.DrawChartForPrinting

        Reports.Analyses.PSD.Charts.DrawChart(aoChart,
                moAnalysis.SelectedChart.GetValue, True)

    End Sub


    Private Sub chartResults_LogScaleChanged() _
        Handles chartResults.LogScaleChanged

        ' Stores the toggle in the analysis so that UpdateData can restore it through
        ' chartResults.LogScaleEnabled.
        moAnalysis.UseLogScale.SetValue(chartResults.LogScaleEnabled)

    End Sub


    Private Sub chkOctaveBands_CheckedChanged(sender As Object, e As EventArgs) Handles chkOctaveBands.CheckedChanged
        ' The Ready gate stops UpdateData's assignment of Checked from being written back into the
        ' analysis.
        If Ready Then moAnalysis.UseOctaveBands.SetValue(chkOctaveBands.Checked)
    End Sub


    Private Sub mnuNavElevationWL_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavElevationWL.ItemClick
        If Ready Then
            ' Each navigation item stores its chart type first, so that DrawChart reads the new
            ' value back through GetValue. The axis ranges are then reset for the new data.
            moAnalysis.SelectedChart.SetValue(ChartType.eChartType.ElevationWaveLength)

            Reports.Analyses.PSD.Charts.DrawChart(chartResults.Chart,
                moAnalysis.SelectedChart.GetValue, False)

            chartResults.UpdateDefaultAxisRanges(True)
        End If

    End Sub


    Private Sub mnuNavElevationWN_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavElevationWN.ItemClick
        If Ready Then
            moAnalysis.SelectedChart.SetValue(ChartType.eChartType.ElevationWaveNumber)

            Reports.Analyses.PSD.Charts.DrawChart(chartResults.Chart,
                moAnalysis.SelectedChart.GetValue, False)

            chartResults.UpdateDefaultAxisRanges(True)
        End If

    End Sub


    Private Sub mnuNavSlopeWL_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSlopeWL.ItemClick
        If Ready Then
            moAnalysis.SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)

            Reports.Analyses.PSD.Charts.DrawChart(chartResults.Chart,
                moAnalysis.SelectedChart.GetValue, False)

            chartResults.UpdateDefaultAxisRanges(True)
        End If

    End Sub


    Private Sub mnuNavSlopeWN_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSlopeWN.ItemClick
        If Ready Then
            moAnalysis.SelectedChart.SetValue(ChartType.eChartType.SlopeWaveNumber)

            Reports.Analyses.PSD.Charts.DrawChart(chartResults.Chart,
                moAnalysis.SelectedChart.GetValue, False)

            chartResults.UpdateDefaultAxisRanges(True)
        End If

    End Sub

    Private Sub txtBandsPerOctave_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        ' Only digits and control keys such as backspace are accepted. ParseBandsPerOctave still
        ' checks the whole text, because the text can change without a key press.
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub


    Private Sub txtBandsPerOctave_TextChanged(sender As Object, e As EventArgs)
        If Ready Then
            ' ParseBandsPerOctave returns Integer.MinValue for bad text. For example, "12" stores
            ' 12, while "" stores nothing and leaves the previous value in the analysis.
            ' EnableControls then turns Analyze off for the bad text.
            Dim liVal As Int32 = ParseBandsPerOctave()
            If liVal <> Integer.MinValue Then
                moAnalysis.BandsPerOctave.SetValue(liVal)
            End If
            EnableControls()
        End If

    End Sub


    Private Sub txtFreqInterval_TextChanged(sender As Object, e As EventArgs)
        If Ready Then
            ' NaN marks rejected text. For example, "2.5" is stored, but "10" falls outside the
            ' range 0 up to but not including 10, so it is not stored.
            Dim lfVal As Single = ParseFrequencyInterval()
            If Not Single.IsNaN(lfVal) Then
                moAnalysis.ConstantFreqInterval.SetValue(lfVal)
            End If
            EnableControls()
        End If

    End Sub


    Private Sub TemplateSelectedHandler(asKey As String) Handles MyBase.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing

        ' An unknown key is ignored. On a match, UpdateData refills every control from the
        ' analysis that the template has just loaded.
        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) Then
            moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If

    End Sub


    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Ready Then
            ' The same event reports both adding and removing a profile, and ProfileSelected
            ' decides which. In both cases the results are cleared because they no longer match
            ' the selection.
            If aoRecord.ProfileSelected Then
                moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)
            Else
                moAnalysis.SelectedProfiles.Remove(aoRecord.FileKey, aoRecord.ProfileKey)
            End If
            moAnalysis.ClearResults()
        End If

    End Sub


    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Ready Then
            moAnalysis.ClearResults()
        End If

    End Sub


    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Ready Then
            moAnalysis.ClearResults()
        End If

    End Sub

#End Region


    Friend Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.txtBandsPerOctave.MaxLength = 2

        ' The handlers are attached here rather than through Handles clauses. MaxLength 2 above
        ' matches ParseBandsPerOctave's upper limit of 99.
        AddHandler txtBandsPerOctave.KeyPress, AddressOf Me.txtBandsPerOctave_KeyPress
        AddHandler txtBandsPerOctave.TextChanged, AddressOf Me.txtBandsPerOctave_TextChanged
        AddHandler txtFreqInterval.TextChanged, AddressOf Me.txtFreqInterval_TextChanged
        AddHandler btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

    End Sub


    Private Sub EnableControls()

        ' The report item is found in the ribbon by the key "tbbReport" and is changed only while
        ' this control is visible.
        If Me.Visible Then
            Me.moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled =
                moAnalysis.Analyzed
        End If

        Me.btnNavigate.Enabled = moAnalysis.Analyzed
        chartResults.Enabled = moAnalysis.Analyzed

        ' Octave mode enables the bands-per-octave box, and constant-interval mode enables the
        ' interval box, so exactly one of them is editable.
        Me.txtBandsPerOctave.Enabled = moAnalysis.UseOctaveBands.GetValue
        Me.txtFreqInterval.Enabled = Not moAnalysis.UseOctaveBands.GetValue

        ' Analyze is enabled only when there are no current results, Validate passes, and the box
        ' for the active mode parses. For example, octave mode with an empty box gives
        ' Integer.MinValue, so Analyze is disabled.
        Dim lbEnableAnalyze As Boolean = Not moAnalysis.Analyzed AndAlso
            moAnalysis.Validate

        If lbEnableAnalyze Then
            If moAnalysis.UseOctaveBands.GetValue Then
                lbEnableAnalyze = ParseBandsPerOctave() <> Integer.MinValue
            Else
                lbEnableAnalyze = Not Single.IsNaN(ParseFrequencyInterval())
            End If
        End If

        btnAnalyze.Enabled = lbEnableAnalyze

        UpdateValidation()

    End Sub


    Public Overrides Sub Hide()
        ' Hide leaves the ribbon selection buttons that Show enabled unchanged.
        Visible = False
        Enabled = False
        moRibbonPageGroup.Visible = False

    End Sub


    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        ' Set the profile selector control's available filters.
        ReDim Me.miAvailableFilters(4)
        ' ReDim with an upper bound of 4 gives five slots, indexed 0 to 4, one for each filter
        ' listed.
        Me.miAvailableFilters(0) = eWavelengthFilterType.None
        Me.miAvailableFilters(1) = eWavelengthFilterType.IRI
        Me.miAvailableFilters(2) = eWavelengthFilterType.Butterworth4Bandpass
        Me.miAvailableFilters(3) = eWavelengthFilterType.Butterworth3Lowpass
        Me.miAvailableFilters(4) = eWavelengthFilterType.Butterworth3Highpass

        Me.ucProfiles.AvailableFilterTypes = Me.miAvailableFilters

        UpdateLanguage()

        ' Add controls to the home ribbon page.
        Me.btnNavigate.Visible = True

        Me.btnNavigate.DropDownControl = Me.mnuNav
        Me.moRibbonPageGroup.AllowMinimize = False
        Me.moRibbonPageGroup.ShowCaptionButton = False
        Me.moRibbonPageGroup.Visible = False
        ' The group goes on the first ribbon page and stays hidden until Show is called.
        aoRibbon.Pages(0).Groups.Add(Me.moRibbonPageGroup)

        MyBase.Initialize(aoRibbon)

    End Sub


    Private Sub LoadResults()

        If moAnalysis.Analyzed Then
            ' Initialize the chart.
            Reports.Analyses.PSD.Charts.DrawChart(Me.chartResults.Chart,
                moAnalysis.SelectedChart.GetValue, False)
            chartResults.UpdateDefaultAxisRanges(True)
        Else
            chartResults.Clear()
        End If

        EnableControls()

    End Sub


    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                ' Each selection action changes the analysis's selections, reloads the profile
                ' list so it reflects them, and then clears the results.
                moAnalysis.AddSelectionAll(Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, False, True, False, True)
                moAnalysis.ClearResults()
            Case eAction.SelectCenter
                moAnalysis.AddSelection(eChannelType.Center, Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, False, True, False, True)
                moAnalysis.ClearResults()
            Case eAction.SelectLeft
                moAnalysis.AddSelection(eChannelType.Left, Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, False, True, False, True)
                moAnalysis.ClearResults()
            Case eAction.SelectRight
                moAnalysis.AddSelection(eChannelType.Right, Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, False, True, False, True)
                moAnalysis.ClearResults()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                ucProfiles.LoadProfiles(True, False, True, False, True)
                moAnalysis.ClearResults()
        End Select

    End Sub


    Public Overrides Sub Show(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Enabled = True
        moRibbonPageGroup.Visible = True
        Visible = True

        ' The shared selection buttons are looked up by their key in the ribbon.
        aoRibbon.Items.Item("btnLeft").Enabled = True
        aoRibbon.Items.Item("btnCenter").Enabled = True
        aoRibbon.Items.Item("btnRight").Enabled = True
        aoRibbon.Items.Item("btnAll").Enabled = True
        aoRibbon.Items.Item("btnClear").Enabled = True

        EnableControls()

    End Sub


    Public Overrides Sub ClearData()

        ' After this call, moAnalysis and IAnalysis are Nothing until UpdateData assigns them
        ' again.
        moAnalysis = Nothing
        IAnalysis = Nothing
        ucProfiles.ClearData()
        chartResults.Clear()

    End Sub


    Public Overrides Sub UpdateData()

        ' With Ready False, every Ready-gated handler ignores the control changes made below.
        Ready = False

        ' Load the analysis.
        IAnalysis = Workspace.Project.Analyses.Item(eAnalysisType.PowerSpectralDensity)
        ' DirectCast throws if the analysis stored for PowerSpectralDensity is not a PSD Analysis.
        moAnalysis = DirectCast(IAnalysis, ZaldaTix.Common.Analyses.PSD.Analysis)

        ' Select the current PSD chart from the navigation menu.
        Select Case moAnalysis.SelectedChart.GetValue
            Case ChartType.eChartType.ElevationWaveLength
                mnuNavElevationWL.Down = True
            Case ChartType.eChartType.ElevationWaveNumber
                mnuNavElevationWN.Down = True
            Case ChartType.eChartType.SlopeWaveLength
                mnuNavSlopeWL.Down = True
            Case ChartType.eChartType.SlopeWaveNumber
                mnuNavSlopeWN.Down = True
        End Select

        Me.chkOctaveBands.Checked = moAnalysis.UseOctaveBands.GetValue
        Me.txtBandsPerOctave.Text = moAnalysis.BandsPerOctave.ToString
        Me.txtFreqInterval.Text = moAnalysis.ConstantFreqInterval.ToString

        ucProfiles.CurrentProject = Workspace.Project
        Me.ucProfiles.Selections = moAnalysis.SelectedProfiles
        ucProfiles.LoadProfiles(True, False, True, False, True)

        ' chartResults.Ready is set to False while the stored log-scale flag is assigned, then set
        ' back to True.
        chartResults.Ready = False
        chartResults.LogScaleEnabled = moAnalysis.UseLogScale.GetValue
        chartResults.Ready = True
        ' This runs after the text boxes are filled, so the parsing inside EnableControls sees the
        ' loaded values.
        LoadResults()
        UpdateLanguage()

        Ready = True

    End Sub


    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()

        ucProfiles.UpdateLanguage()

        Me.lblTitle.Text = Languages.Strings.AnalysisPSD
        Me.btnAnalyze.Text = Languages.Strings.Analyze
        Me.btnNavigate.Text = Languages.Strings.Navigate

        mnuNavElevationWL.Caption = ChartType.ToString(ChartType.eChartType.ElevationWaveLength)
        mnuNavElevationWN.Caption = ChartType.ToString(ChartType.eChartType.ElevationWaveNumber)
        mnuNavSlopeWL.Caption = ChartType.ToString(ChartType.eChartType.SlopeWaveLength)
        mnuNavSlopeWN.Caption = ChartType.ToString(ChartType.eChartType.SlopeWaveNumber)

        Me.chkOctaveBands.Text = Languages.Strings.PSDOctaveBands
        Me.lblBandsPerOctave.Text = Languages.Strings.PSDBandsPerOctave
        chartResults.UpdateStrings()
        ' moAnalysis is Nothing before the first UpdateData and after ClearData. In that case the
        ' label keeps its old text, which otherwise gets the interval's unit appended.
        If moAnalysis IsNot Nothing Then
            Me.lblFreqInterval.Text = Languages.Strings.PSDFreqInterval & moAnalysis.ConstantFreqInterval.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
        End If

        ' The accessible names are copied from the label texts that were just updated.
        txtBandsPerOctave.AccessibilityObject.Name = lblBandsPerOctave.Text
        txtFreqInterval.AccessibilityObject.Name = lblFreqInterval.Text

    End Sub


    Private Function ParseBandsPerOctave() As Integer

        Dim liVal As Int32
        ' Accepts 0 to 99, which matches MaxLength 2. For example, "7" gives 7, while "" or "abc"
        ' gives Integer.MinValue.
        If (Not Integer.TryParse(txtBandsPerOctave.Text, liVal) OrElse
                liVal < 0 OrElse liVal >= 100) Then

            liVal = Integer.MinValue
        End If

        Return liVal

    End Function


    Private Function ParseFrequencyInterval() As Single

        Dim lfVal As Single
        ' Single.TryParse uses the current culture's number format. For example, "0.5" gives 0.5,
        ' while "10" or "-1" gives NaN.
        If (Not Single.TryParse(txtFreqInterval.Text, lfVal) OrElse
                lfVal < 0 OrElse lfVal >= 10) Then

            lfVal = Single.NaN
        End If

        Return lfVal

    End Function


    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)

        Dim vm As New Wpf.StatusVM
        vm.Message = Languages.Strings.Analyze

        ' Show the status view that locks the user interface as a modeless child of this form.
        Dim view = Wpf.WpfHost.CreateStatusWindow(vm, Me.ParentForm)
        view.Show()

        ' Start telemetry trace
        Using activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAnalysisPSDMain)}.{NameOf(btnAnalyze_Click)}")

            ' Perform the analysis.
            Try
                ' Analyze runs on a thread-pool thread. The outcome is read from
                ' moAnalysis.Analyzed below, not from the returned value.
                Dim success As Boolean = Await Task.Run(Function() moAnalysis.Analyze())
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try

        End Using

        ' Display the analysis results.
        If moAnalysis.Analyzed Then
            LoadResults()
            view.Hide()
        Else
            view.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed,
                Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub


End Class

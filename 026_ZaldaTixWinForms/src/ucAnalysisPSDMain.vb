' Lets the user set up and run a power spectral density analysis, covering profile selection,
' octave bands or a constant frequency interval, and the chart type, with the analysis run on a
' background worker while a status dialog is shown. UpdateData binds the control to the project's
' PSD analysis and copies its settings into the editors while MonitorChanges is off, so the change
' handlers do not write those values back. After that, each edit is pushed into the analysis, and
' any change to the profile selection clears the results. LoadResults draws or clears the chart
' and then refreshes enablement. It is called when the analysis raises StateChanged, when the
' worker finishes, and at the end of UpdateData. Initialize creates the status dialog that the
' Analyze click relies on.
Option Strict On
Option Explicit On
Imports ZaldaTix.Common.Analyses.PSD
Imports ZaldaTix.Win.Analyses.PSD
Imports LORDATIX
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisPSDMain
  Inherits IAnalysisControl

  ''' <summary>
  ''' The Analyze click is hooked here with AddHandler rather than a Handles clause, so this single
  ''' subscription is the only thing that runs the handler.
  ''' </summary>
  Friend Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    AddHandler Me.btnAnalyze.Click, AddressOf btnAnalyze_Click

  End Sub

  ''' <summary>
  ''' Declared WithEvents so the StateChanged handler follows whichever analysis is assigned.
  ''' UpdateData assigns it and ClearData sets it to Nothing, and every handler that uses it assumes
  ''' UpdateData has already run.
  ''' </summary>
  Private WithEvents moAnalysis As Analysis

#Region " Results "

  ''' <summary>
  ''' Any state change in the analysis redraws or clears the chart through LoadResults, which also
  ''' re-evaluates which controls are enabled.
  ''' </summary>
  Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
    ' Load any previously saved results
    LoadResults()
  End Sub


#End Region


#Region " Worker "

  ''' <summary>
  ''' Runs on a worker thread, so the computation stays off the UI thread. The eAction argument
  ''' passed to RunWorkerAsync is not read here.
  ''' </summary>
  Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
    moAnalysis.Analyze()
  End Sub

  ''' <summary>
  ''' Success is judged by moAnalysis.Analyzed, not by e.Error. On failure the status dialog is
  ''' hidden before the message box appears, so the box does not open behind it.
  ''' </summary>
  Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted

    If moAnalysis.Analyzed Then
      ' Update the results
      LoadResults()
      ' Update UI
      moStatus.HideDialog()
    Else
      ' Update UI
      moStatus.HideDialog()
      ' Show and analysis failed window to the user
      LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
    End If
  End Sub

#End Region

#Region " Events "

  ''' <summary>
  ''' The worker is started first and the status dialog is opened second. RunWorkerCompleted hides
  ''' the dialog whether or not the analysis succeeds.
  ''' </summary>
  Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), btnAnalyze.Name, String.Empty)
    'Analyze
    moBackgroundWorker.RunWorkerAsync(Common.eAction.Analyze)

    'Show the status window
    moStatus.ShowDialog(MyBase.ParentForm, My.Resources.Strings.ZaldaTix, My.Resources.Strings.Analyze)

  End Sub

  ''' <summary>
  ''' Printing draws into the supplied ChartEx using the stored chart type, passing True where the
  ''' on-screen redraws pass False.
  ''' </summary>
  Private Sub chartResults_DrawChartForPrinting(ByVal e As ChartEx) Handles chartResults.DrawChartForPrinting

    Charts.DrawChart(e, moAnalysis.SelectedChart.GetValue, True)

  End Sub

  ''' <summary>
  ''' Stores the chart's log-scale choice in the analysis so UpdateData can restore it later. Unlike
  ''' the other setting handlers, this one has no MonitorChanges guard.
  ''' </summary>
  Private Sub chartResults_LogScaleChanged() Handles chartResults.LogScaleChanged

    moAnalysis.UseLogScale.SetValue(chartResults.UseLogScale)

  End Sub


  ''' <summary>
  ''' The MonitorChanges guard keeps UpdateData's own assignment to Checked from being written back
  ''' into the analysis.
  ''' </summary>
  Private Sub chkOctaveBands_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOctaveBands.CheckedChanged
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(chkOctaveBands.Checked), chkOctaveBands.Checked.ToString)
    moAnalysis.UseOctaveBands.SetValue(chkOctaveBands.Checked)

  End Sub

  ''' <summary>
  ''' All four navigation items follow the same steps: store the chart type, redraw with it, and
  ''' reset the default axis ranges. Because the choice is stored, later calls to LoadResults and
  ''' printing use the same type.
  ''' </summary>
  Private Sub mnuNavElevationWL_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavElevationWL.ItemClick
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(mnuNavElevationWL))

    moAnalysis.SelectedChart.SetValue(ChartType.eChartType.ElevationWaveLength)
    Charts.DrawChart(chartResults.ChartEx, moAnalysis.SelectedChart.GetValue, False)
    chartResults.UpdateDefaultAxisRanges(True)

  End Sub
  Private Sub mnuNavElevationWN_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavElevationWN.ItemClick
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(mnuNavElevationWN))

    moAnalysis.SelectedChart.SetValue(ChartType.eChartType.ElevationWaveNumber)
    Charts.DrawChart(chartResults.ChartEx, moAnalysis.SelectedChart.GetValue, False)
    chartResults.UpdateDefaultAxisRanges(True)

  End Sub

  Private Sub mnuNavSlopeWL_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSlopeWL.ItemClick
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(mnuNavSlopeWL))

    moAnalysis.SelectedChart.SetValue(ChartType.eChartType.SlopeWaveLength)
    Charts.DrawChart(chartResults.ChartEx, moAnalysis.SelectedChart.GetValue, False)
    chartResults.UpdateDefaultAxisRanges(True)
  End Sub
  Private Sub mnuNavSlopeWN_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSlopeWN.ItemClick
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(mnuNavSlopeWN))

    moAnalysis.SelectedChart.SetValue(ChartType.eChartType.SlopeWaveNumber)
    Charts.DrawChart(chartResults.ChartEx, moAnalysis.SelectedChart.GetValue, False)
    chartResults.UpdateDefaultAxisRanges(True)
  End Sub

  ''' <summary>
  ''' Blank text is ignored, so the analysis keeps its previous value while the field is empty.
  ''' Non-blank text goes through CInt, which relies on the "d" edit mask set in UpdateData.
  ''' </summary>
  Private Sub txtBandsPerOctave_TextChanged(sender As Object, e As EventArgs) Handles txtBandsPerOctave.TextChanged
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(txtBandsPerOctave), txtBandsPerOctave.Text)
    If String.IsNullOrWhiteSpace(txtBandsPerOctave.Text) Then Exit Sub
    moAnalysis.BandsPerOctave.SetValue(CInt(txtBandsPerOctave.Text))

  End Sub
  ''' <summary>
  ''' The value is converted with CSng, which uses the current culture. The "n" mask set in
  ''' UpdateData shapes the input this handler receives.
  ''' </summary>
  Private Sub txtFreqInterval_EditValueChanged(sender As Object, e As EventArgs) Handles txtFreqInterval.EditValueChanged
    If Not MonitorChanges Then Exit Sub

    Utils.AddTrace(NameOf(ucAnalysisPSDMain), NameOf(txtFreqInterval), txtFreqInterval.Text)
    If String.IsNullOrWhiteSpace(txtFreqInterval.Text) Then Exit Sub
    moAnalysis.ConstantFreqInterval.SetValue(CSng(txtFreqInterval.Text))

  End Sub

  ''' <summary>
  ''' The template values are loaded into the analysis first, and then UpdateData rebinds every
  ''' editor from the analysis.
  ''' </summary>
  Private Sub ucAnalysisPSDMain_TemplateSelected(ByVal sTemplate As String) Handles Me.TemplateSelected
    'Load the template values
    moAnalysis.LoadFromTemplate(Common.Application.Project.CreateUnitInfo)
    'Update the selection screen
    UpdateData()
  End Sub

  ''' <summary>
  ''' Record.ProfileSelected decides whether the profile is added to or removed from the analysis.
  ''' Either way, the results are cleared afterwards.
  ''' </summary>
  Private Sub ucProfiles_SelectionAdded(ByVal Record As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded

    If Not MonitorChanges Then Exit Sub

    If Record.ProfileSelected Then
      moAnalysis.AddSelection(Record.FileKey, Record.ProfileKey)
    Else
      moAnalysis.SelectedProfiles.Remove(Record.FileKey, Record.ProfileKey)
    End If
    moAnalysis.ClearResults()

  End Sub
  ''' <summary>
  ''' A change in the selection makes any existing results out of date, so they are cleared.
  ''' </summary>
  Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
    If Not MonitorChanges Then Exit Sub

    moAnalysis.ClearResults()

  End Sub
  ''' <summary>
  ''' A change to the selection filter clears the results in the same way.
  ''' </summary>
  Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
    If Not MonitorChanges Then Exit Sub

    moAnalysis.ClearResults()

  End Sub

#End Region

#Region " Methods "

  ''' <summary>
  ''' Analyze is enabled only when there are no results yet and Validate passes, while navigation
  ''' and the chart need results. The ribbon navigation item is only changed while the control is
  ''' visible. Exactly one of the two interval boxes is enabled, chosen by UseOctaveBands.
  ''' </summary>
  Private Sub EnableControls()
    If Me.Visible Then pnlAnalysisTab.Ribbon.Items(cAnalysisTabIDs.NavigationID).Enabled = moAnalysis.Analyzed
    Me.btnAnalyze.Enabled = (moAnalysis.Analyzed = False) AndAlso moAnalysis.Validate
    Me.btnNavigate.Enabled = moAnalysis.Analyzed
    Me.chartResults.Enabled = moAnalysis.Analyzed
    UpdateValidation()

    Me.txtBandsPerOctave.Enabled = moAnalysis.UseOctaveBands.GetValue
    Me.txtFreqInterval.Enabled = Not moAnalysis.UseOctaveBands.GetValue
  End Sub

  ''' <summary>
  ''' Hides both the control and its ribbon group, which Show makes visible again.
  ''' </summary>
  Friend Overrides Sub Hide()

    Me.Visible = False
    Me.Enabled = False

    Me.pnlAnalysisTab.Visible = False

  End Sub
  ''' <summary>
  ''' Five filter types are offered to the profile selector. The status dialog created here is the
  ''' one the Analyze click opens. The ribbon group is added hidden to the first ribbon page, and
  ''' the base Initialize runs last.
  ''' </summary>
  Friend Overrides Sub Initialize(ByVal Ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
    'Load the filter types
    FilterTypes = New WavelengthFilterType.eWavelengthFilterType() {WavelengthFilterType.eWavelengthFilterType.None, WavelengthFilterType.eWavelengthFilterType.IRI, WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass, WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass}
    ucProfiles.SetFilterTypeList(FilterTypes)

    moStatus = New frmStatus
    UpdateLanguage()

    btnNavigate.Visible = True
    btnNavigate.DropDownControl = mnuNav

    pnlAnalysisTab.AllowMinimize = False
    pnlAnalysisTab.ShowCaptionButton = False
    pnlAnalysisTab.Visible = False
    Ribbon.Pages(0).Groups.Add(pnlAnalysisTab)

    MyBase.Initialize(Ribbon)
  End Sub
  ''' <summary>
  ''' Redraws with the stored chart type when results exist and otherwise clears the chart. In both
  ''' cases it then runs EnableControls.
  ''' </summary>
  Private Sub LoadResults()

    If moAnalysis.Analyzed Then
      Charts.DrawChart(chartResults.ChartEx, moAnalysis.SelectedChart.GetValue, False)
      chartResults.UpdateDefaultAxisRanges(True)
    Else
      chartResults.Clear()
    End If

    EnableControls()

  End Sub
  ''' <summary>
  ''' Each selection action changes the analysis selection, reloads the profile list with the same
  ''' flags UpdateData uses, and then clears the results. Any other action does nothing.
  ''' </summary>
  Friend Overrides Sub PerformAction(ByVal eAction As Common.eAction)

    'Perform the action for this user control
    Select Case eAction
      Case Common.eAction.SelectAll
        moAnalysis.AddSelectionAll(Common.Application.Project.Files)
        ucProfiles.LoadProfiles(True, False, True, False, True)
        moAnalysis.ClearResults()
      Case Common.eAction.SelectCenter
        'Add only the center profiles
        moAnalysis.AddSelection(Profiles.eChannelType.Center, Common.Application.Project.Files)
        ucProfiles.LoadProfiles(True, False, True, False, True)
        moAnalysis.ClearResults()
      Case Common.eAction.SelectLeft
        'Add only the left profiles
        moAnalysis.AddSelection(Profiles.eChannelType.Left, Common.Application.Project.Files)
        ucProfiles.LoadProfiles(True, False, True, False, True)
        moAnalysis.ClearResults()
      Case Common.eAction.SelectRight
        'Add only the right profiles
        moAnalysis.AddSelection(Profiles.eChannelType.Right, Common.Application.Project.Files)
        ucProfiles.LoadProfiles(True, False, True, False, True)
        moAnalysis.ClearResults()
      Case Common.eAction.ClearSelection
        moAnalysis.SelectedProfiles.Clear()
        ucProfiles.LoadProfiles(True, False, True, False, True)
        moAnalysis.ClearResults()
      Case Else

    End Select

  End Sub
  ''' <summary>
  ''' Enables the edit-menu selection commands that PerformAction handles, then sets the control
  ''' states from the analysis.
  ''' </summary>
  Friend Overrides Sub Show(ByVal Ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)

    'Enable everything
    Me.Enabled = True
    pnlAnalysisTab.Visible = True
    Me.Visible = True

    ' Allow most of the zaldatix buttons
    Ribbon.Items(Common.ribID.Menu_Edit_SelectAll).Enabled = True
    Ribbon.Items(Common.ribID.Menu_Edit_SelectCenter).Enabled = True
    Ribbon.Items(Common.ribID.Menu_Edit_SelectLeft).Enabled = True
    Ribbon.Items(Common.ribID.Menu_Edit_SelectRight).Enabled = True
    Ribbon.Items(Common.ribID.Menu_Edit_ClearSelection).Enabled = True

    EnableControls()
  End Sub

  ''' <summary>
  ''' Setting the WithEvents field to Nothing also detaches the StateChanged handler.
  ''' </summary>
  Friend Overrides Sub ClearData()
    'Clear out the previous values
    moAnalysis = Nothing
    MyBase.Analysis = Nothing
    ucProfiles.ClearData()
    chartResults.Clear()
  End Sub
  ''' <summary>
  ''' MonitorChanges stays False until the last step, so none of the assignments below are written
  ''' back into the analysis.
  ''' </summary>
  Friend Overrides Sub UpdateData()

    'Update the analysis
    MonitorChanges = False
    MyBase.Analysis = Common.Application.Project.Analyses.Item(Common.AnalysisType.eAnalysisType.PowerSpectralDensity)
    moAnalysis = CType(MyBase.Analysis, Analysis)


    'Update the PSD results chart type
    Select Case moAnalysis.SelectedChart.GetValue
      Case ChartType.eChartType.ElevationWaveLength
        Me.mnuNavElevationWL.Down = True
      Case ChartType.eChartType.ElevationWaveNumber
        Me.mnuNavElevationWN.Down = True
      Case ChartType.eChartType.SlopeWaveLength
        Me.mnuNavSlopeWL.Down = True
      Case ChartType.eChartType.SlopeWaveNumber
        Me.mnuNavSlopeWN.Down = True
    End Select

    Me.chkOctaveBands.Checked = moAnalysis.UseOctaveBands.GetValue

    'Octave Bands Interval
    txtBandsPerOctave.Properties.Mask.EditMask = "d"
    txtBandsPerOctave.EditValue = moAnalysis.BandsPerOctave.ToString

    'Constant Frequency Interval
    txtFreqInterval.Properties.Mask.EditMask = "n" & moAnalysis.ConstantFreqInterval.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture)
    txtFreqInterval.EditValue = moAnalysis.ConstantFreqInterval.ToString

    'Load the profiles
    ucProfiles.LoadProfiles(moAnalysis.SelectedProfiles)
    ucProfiles.LoadProfiles(True, False, True, False, True)

    'Load the results chart
    'Disable the event until the range is set
    chartResults.AutomaticRangeChange = False
    'Update the dialog
    chartResults.UseLogScale = moAnalysis.UseLogScale.GetValue
    'Enable the event
    chartResults.AutomaticRangeChange = True

    ' This runs while MonitorChanges is still False, so drawing results and enabling controls
    ' cannot trigger write-backs.
    LoadResults()

    'Update the language
    UpdateLanguage()
    'Ready to monitor changes again
    MonitorChanges = True
  End Sub

  ''' <summary>
  ''' This can run from Initialize before moAnalysis is assigned, so the frequency interval label is
  ''' only set once an analysis exists, and UpdateData calls this method again. The accessibility
  ''' names are copied from the labels after the label texts are set.
  ''' </summary>
  Friend Overrides Sub UpdateLanguage()
    MyBase.UpdateLanguage()
    ucProfiles.UpdateLanguage()
    lblTitle.Text = My.Resources.Strings.AnalysisPSD
    btnAnalyze.Text = My.Resources.Strings.Analyze
    btnNavigate.Text = My.Resources.Strings.Navigate
    mnuNavElevationWL.Caption = ChartType.ToString(ChartType.eChartType.ElevationWaveLength)
    mnuNavElevationWN.Caption = ChartType.ToString(ChartType.eChartType.ElevationWaveNumber)
    mnuNavSlopeWL.Caption = ChartType.ToString(ChartType.eChartType.SlopeWaveLength)
    mnuNavSlopeWN.Caption = ChartType.ToString(ChartType.eChartType.SlopeWaveNumber)
    chkOctaveBands.Text = My.Resources.Strings.PSDOctaveBands
    lblBandsPerOctave.Text = My.Resources.Strings.PSDBandsPerOctave

    chartResults.UpdateStrings()

    If Not moAnalysis Is Nothing Then lblFreqInterval.Text = My.Resources.Strings.PSDFreqInterval & moAnalysis.ConstantFreqInterval.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)

    txtBandsPerOctave.AccessibilityObject.Name = lblBandsPerOctave.Text
    txtFreqInterval.AccessibilityObject.Name = lblFreqInterval.Text


  End Sub

#End Region

End Class
End Namespace

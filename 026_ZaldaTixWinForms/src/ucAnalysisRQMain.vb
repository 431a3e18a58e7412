' Drives the ride-quality analysis panel. It holds dropdowns for interval type and index, a
' baselength box, a threshold box, an exclude-leave-outs checkbox, a profile selector, and three
' result views, of which SetView puts only the one for the current interval into pnlResults.
' UpdateData fetches the project's RideQuality analysis, loads every control from it, and only
' then sets Updating, so later control events write back into the analysis and clear its selection
' or results. The Analyze button runs the analysis on a background worker behind a status dialog.
' Completion, or a StateChanged event, reloads the active result view and re-enables controls.
' Initialize creates that status dialog and adds the ribbon group, so it runs before Analyze or
' Show use them.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisRQMain
  Inherits IAnalysisControl

  ''' <summary>
  ''' WithEvents routes StateChanged to moAnalysis_StateChanged. Reassigning this field in
  ''' UpdateData or clearing it in ClearData moves or drops that handler.
  ''' </summary>
  Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis

  ''' <summary>
  ''' These views are created once and reused across intervals. UpdateData hands the analysis to the
  ''' fixed and continuous views.
  ''' </summary>
  Private moContinuousResults As New ucAnalysisRQContinuous
  Private moFixedResults As New ucAnalysisRQFixed
  Private moFullResults As New ucAnalysisRQFull

  Friend Sub New()
    InitializeComponent()
    ' The click handler has no Handles clause, so this AddHandler is its only hookup.
    AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
  End Sub

#Region "Events"
  ''' <summary>
  ''' Every state change of the analysis refreshes the active result view, and through LoadResults
  ''' it also refreshes the enabled state of the Analyze button and the result views.
  ''' </summary>
  Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
    LoadResults()
  End Sub

#Region "Analysis"

  ''' <summary>
  ''' Runs on the worker thread and analyzes all files of the current project. Success is not
  ''' reported here; RunWorkerCompleted reads Analyzed instead.
  ''' </summary>
  Private Sub moBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mobwAnalyze.DoWork
    moAnalysis.Analyze(Common.Application.Project.Files)
  End Sub

  ''' <summary>
  ''' Runs back on the UI thread. On success the results load before the dialog closes. On failure
  ''' the dialog is closed first so the message box does not appear over it.
  ''' </summary>
  Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mobwAnalyze.RunWorkerCompleted
    If moAnalysis.Analyzed Then
      LoadResults()
      lrStatus.HideDialog()
    Else
      lrStatus.HideDialog()
      ' Pumps pending window messages so the hidden status dialog is repainted away before the
      ' modal message box opens.
      System.Windows.Forms.Application.DoEvents()
      LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.AnalysisFailed, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End If
  End Sub

  Private Sub btnAnalyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Utils.AddTrace(Me.Name, btnAnalyze.Name, String.Empty)
    ' The worker starts before the status dialog is shown, so the work runs while the dialog is
    ' up, and RunWorkerCompleted is the one that hides it.
    mobwAnalyze.RunWorkerAsync(Common.eAction.Analyze)
    lrStatus.ShowDialog(ParentForm, Languages.My.Resources.Strings.ZaldaTix, Languages.My.Resources.Strings.Analyze)
  End Sub

#End Region

  Private Sub chkExcludeLeaveOuts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExcludeLeaveOuts.CheckedChanged
    ' Updating is False while UpdateData pushes values into the controls. This guard keeps those
    ' programmatic changes from being traced or written back into the analysis.
    If Not Updating Then Exit Sub
    Utils.AddTrace(Me.Name, chkExcludeLeaveOuts.Name, chkExcludeLeaveOuts.Checked.ToString)
    moAnalysis.ExcludeLeaveOuts.SetValue(chkExcludeLeaveOuts.Checked)
  End Sub

  Private Sub ddAnalysisType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddAnalysisType.SelectedIndexChanged
    If Not Updating Then Exit Sub
    Utils.AddTrace(Me.Name, ddAnalysisType.Name, ddAnalysisType.SelectedInt32Item.Text)
    ' A new interval type drops the current profile selection. SetView then swaps the result view,
    ' and UpdateData rebuilds the index list plus the baselength and threshold fields for the new
    ' interval.
    moAnalysis.SelectedProfiles.Clear()
    moAnalysis.RQInterval.SetValue(CType(ddAnalysisType.SelectedInt32Item.Value, Common.Analyses.RQ.RQIntervalType.eRQIntervalType))
    SetView()
    UpdateData()
  End Sub

  Private Sub ddRQIndex_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRQIndex.SelectedIndexChanged
    If Not Updating Then Exit Sub
    Utils.AddTrace(Me.Name, ddRQIndex.Name, ddRQIndex.SelectedInt32Item.Text)
    ' Changing the index also drops the selection. UpdateData reloads the profile list, whose
    ' selection rules differ for IRI.
    moAnalysis.SelectedProfiles.Clear()
    moAnalysis.RQIndex.SetValue(CType(ddRQIndex.SelectedInt32Item.Value, Common.Analyses.RQ.RQIndexType.eRQType))
    UpdateData()
  End Sub

  Private Sub txtBaselength_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBaselength.EditValueChanged

    If Not Updating Then Exit Sub
    Utils.AddTrace(Me.Name, txtBaselength.Name, txtBaselength.Text)
    ' Baselength is kept separately per interval on the current index. For Full neither branch
    ' runs, and UpdateData hides this box in that case.
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
      moAnalysis.CurrentRQIndex.ContinuousSegmentLength.SetValue(txtBaselength.GetSingle)
    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
      moAnalysis.CurrentRQIndex.FixedSegmentLength.SetValue(txtBaselength.GetSingle)
    End If
  End Sub

  Private Sub txtThreshold_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtThreshold.EditValueChanged
    If Not Updating Then Exit Sub
    Utils.AddTrace(Me.Name, txtThreshold.Name, txtThreshold.Text)

    ' The threshold is stored the same way as the baselength, per interval on the current index.
    ' For Full nothing is stored, and the box is hidden.
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
      moAnalysis.CurrentRQIndex.ContinuousThreshold.SetValue(txtThreshold.GetSingle)
    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
      moAnalysis.CurrentRQIndex.FixedThreshold.SetValue(txtThreshold.GetSingle)
    End If
  End Sub
#End Region
  ''' <summary>
  ''' Applying a template reloads the analysis from the project's unit info, then refreshes every
  ''' control from it.
  ''' </summary>
  Private Sub ucAnalysisRQMain_TemplateSelected(Key As String) Handles Me.TemplateSelected
    moAnalysis.LoadFromTemplate(Common.Application.Project.CreateUnitInfo)
    UpdateData()
  End Sub
  ''' <summary>
  ''' Each selector toggle changes one entry. A selected record with an empty ProfileKey is added by
  ''' file alone, otherwise by file and profile, and an unselected record is removed by its Key. Any
  ''' change clears existing results, since they no longer match the selection.
  ''' </summary>
  Private Sub ucProfiles_SelectionAdded(ByVal key As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
    If Not Updating Then Exit Sub
    If key.ProfileSelected Then
      If key.ProfileKey.Length = 0 Then
        moAnalysis.AddSelection(key.FileKey)
      Else
        moAnalysis.AddSelection(key.FileKey, key.ProfileKey)
      End If
    Else
      moAnalysis.SelectedProfiles.Remove(key.Key)
    End If
    moAnalysis.ClearResults()
  End Sub

  ''' <summary>
  ''' Selection and filter changes here only clear results; the selection itself is maintained by
  ''' SelectionAdded.
  ''' </summary>
  Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
    If Not Updating Then Exit Sub
    moAnalysis.ClearResults()

  End Sub

  Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
    If Not Updating Then Exit Sub
    moAnalysis.ClearResults()
  End Sub
#Region "Private Procedures"
  ''' <summary>
  ''' Analyze is enabled only while there are no results and Validate passes, so after a successful
  ''' run it stays disabled until something clears the results. The result views and the ribbon
  ''' graph item follow Analyzed, and the graph item is only touched while this panel is visible.
  ''' </summary>
  Private Sub EnableControls()
    If Visible Then GroupProfiles.Ribbon.Items("rbShowGraph").Enabled = moAnalysis.Analyzed

    btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate()
    UpdateValidation()

    moContinuousResults.Enabled = moAnalysis.Analyzed
    moFixedResults.Enabled = moAnalysis.Analyzed
    moFullResults.Enabled = moAnalysis.Analyzed
  End Sub

  ''' <summary>
  ''' Cross slope format, transition length and filter code apply to IRI only. Data view and axis
  ''' range are enabled for every index.
  ''' </summary>
  Private Sub EnableRibbonControls()
    If moAnalysis.RQIndex.GetValue() = common.Analyses.RQ.RQIndexType.eRQType.IRI Then
      GroupProfiles.Ribbon.Items("rbCrossSlopeFormat").Enabled = True
      GroupProfiles.Ribbon.Items("rbTransitionLength").Enabled = True
      GroupProfiles.Ribbon.Items("rbFilterCode").Enabled = True
    Else
      GroupProfiles.Ribbon.Items("rbCrossSlopeFormat").Enabled = False
      GroupProfiles.Ribbon.Items("rbTransitionLength").Enabled = False
      GroupProfiles.Ribbon.Items("rbFilterCode").Enabled = False
    End If

    GroupProfiles.Ribbon.Items("rbDataView").Enabled = True
    GroupProfiles.Ribbon.Items("rbAxisRange").Enabled = True

    If Visible Then GroupProfiles.Ribbon.Items("rbShowGraph").Enabled = moAnalysis.Analyzed

  End Sub

  ''' <summary>
  ''' One-time setup. It docks the result views to fill pnlResults and fills the interval dropdown
  ''' with Full, Continuous and Fixed, each carrying its enum value. It also creates the status
  ''' dialog used by Analyze and adds GroupProfiles, hidden, to the ribbon's first page.
  ''' </summary>
  Friend Overrides Sub Initialize(ByVal rcRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
    moContinuousResults.Dock = DockStyle.Fill
    moFixedResults.Dock = DockStyle.Fill
    moFullResults.Dock = DockStyle.Fill
    EnableComboBoxes(True)
    With ddAnalysisType.Properties
      .BeginUpdate()
      .Items.Clear()
      ddAnalysisType.AddItem(Common.Analyses.RQ.RQIntervalType.ToString(common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full), common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full)
      ddAnalysisType.AddItem(Common.Analyses.RQ.RQIntervalType.ToString(common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous), common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous)
      ddAnalysisType.AddItem(Common.Analyses.RQ.RQIntervalType.ToString(common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed), common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)
      .EndUpdate()
    End With
    lrStatus = New frmStatus
    UpdateLanguage()

    GroupProfiles.AllowMinimize = False
    GroupProfiles.ShowCaptionButton = False
    GroupProfiles.Visible = False
    rcRibbon.Pages(0).Groups.Add(GroupProfiles)
    MyBase.Initialize(rcRibbon)
  End Sub

  ''' <summary>
  ''' Hides and disables this panel, all three result views and its ribbon group. Show reverses this
  ''' through SetView.
  ''' </summary>
  Friend Overrides Sub Hide()
    Visible = False
    Enabled = False
    moContinuousResults.Hide()
    moFixedResults.Hide()
    moFullResults.Hide()
    GroupProfiles.Visible = False
  End Sub

  ''' <summary>
  ''' SetView and EnableRibbonControls read moAnalysis, so UpdateData must have assigned the
  ''' analysis before Show is called.
  ''' </summary>
  Friend Overrides Sub Show(ByVal rcRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
    Enabled = True
    SetView()
    GroupProfiles.Visible = True
    Visible = True
    EnableRibbonControls()
  End Sub

  ''' <summary>
  ''' With IRI the selector allows only one vertical-alignment selection and receives True as its
  ''' first load flag. The other indexes allow several selections.
  ''' </summary>
  Private Sub LoadProfiles()

    ucProfiles.AllowProfileSelection = True

    If moAnalysis.RQIndex.GetValue() = common.Analyses.RQ.RQIndexType.eRQType.IRI Then
      ucProfiles.AllowMultiVertAlignSelection = False
      ucProfiles.LoadProfiles(True, False, True, False, True)
    Else
      ucProfiles.AllowMultiVertAlignSelection = True
      ucProfiles.LoadProfiles(False, False, True, False, True)
    End If
  End Sub

  ''' <summary>
  ''' Only the view matching the current interval is refreshed; the other two are not touched.
  ''' EnableControls then applies the Analyzed state.
  ''' </summary>
  Private Sub LoadResults()
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
      moContinuousResults.UpdateData()
    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
      moFixedResults.UpdateData()
    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
      moFullResults.UpdateData()
    End If
    EnableControls()
  End Sub

  ''' <summary>
  ''' Rebuilt on every UpdateData because the list depends on the interval. Four indexes are always
  ''' listed, and HRIandIRI and MRIandIRI are added only when the interval is not Continuous. If the
  ''' stored index is then absent and SelectedIndex is -1, UpdateData falls back to IRI.
  ''' </summary>
  Private Sub LoadRQIndexes()

    With ddRQIndex.Properties
      .BeginUpdate()
      .Items.Clear()
      ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.IRI), common.Analyses.RQ.RQIndexType.eRQType.IRI)
      ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.HRI), common.Analyses.RQ.RQIndexType.eRQType.HRI)
      ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.MRI), common.Analyses.RQ.RQIndexType.eRQType.MRI)
      ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.RN), common.Analyses.RQ.RQIndexType.eRQType.RN)

      If moAnalysis.RQInterval.GetValue() <> common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
        ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.HRIandIRI), common.Analyses.RQ.RQIndexType.eRQType.HRIandIRI)
        ddRQIndex.AddItem(common.Analyses.RQ.RQIndexType.ToString(common.Analyses.RQ.RQIndexType.eRQType.MRIandIRI), common.Analyses.RQ.RQIndexType.eRQType.MRIandIRI)
      End If

      .EndUpdate()
    End With

  End Sub

  ''' <summary>
  ''' Each ribbon action changes the selection across all project files: everything, one channel
  ''' (center, left or right), or nothing. It then reloads the selector so it shows the new
  ''' selection, and clears the now-outdated results.
  ''' </summary>
  Friend Overrides Sub PerformAction(ByVal eSelection As Common.eAction)
    Select Case eSelection
      Case Common.eAction.SelectAll
        moAnalysis.AddSelectionAll(Common.Application.Project.Files)
        LoadProfiles()
        moAnalysis.ClearResults()
      Case Common.eAction.SelectCenter
        moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Center, Common.Application.Project.Files)
        LoadProfiles()
        moAnalysis.ClearResults()
      Case Common.eAction.SelectLeft
        moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Left, Common.Application.Project.Files)
        LoadProfiles()
        moAnalysis.ClearResults()

      Case Common.eAction.SelectRight
        moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Right, Common.Application.Project.Files)
        LoadProfiles()
        moAnalysis.ClearResults()

      Case Common.eAction.ClearSelection
        moAnalysis.SelectedProfiles.Clear()
        LoadProfiles()
        moAnalysis.ClearResults()
    End Select

  End Sub

  ''' <summary>
  ''' Empties the panel and adds only the view for the current interval, hiding the other two.
  ''' Because Initialize docked each view with Fill, the added view fills pnlResults.
  ''' </summary>
  Private Sub SetView()

    pnlResults.Controls.Clear()
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
      moFullResults.Hide()
      moFixedResults.Hide()
      moContinuousResults.Show()
      pnlResults.Controls.Add(moContinuousResults)

    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
      moFullResults.Hide()
      moContinuousResults.Hide()
      moFixedResults.Show()
      moFixedResults.Visible = True
      pnlResults.Controls.Add(moFixedResults)

    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
      moFixedResults.Hide()
      moContinuousResults.Hide()
      moFullResults.Show()
      pnlResults.Controls.Add(moFullResults)

    End If

  End Sub

  ''' <summary>
  ''' Drops the analysis held here and in the base class, which also detaches StateChanged, and
  ''' clears the selector and all three views. UpdateData must run again before any handler, Show or
  ''' SetView touches moAnalysis.
  ''' </summary>
  Friend Overrides Sub ClearData()
    moAnalysis = Nothing
    MyBase.Analysis = Nothing
    ucProfiles.ClearData()
    moFullResults.ClearData()
    moContinuousResults.ClearData()
    moFixedResults.ClearData()
  End Sub

#End Region

  ''' <summary>
  ''' Updating goes False first so that the SetCurrentItem, Checked and EditValue assignments below
  ''' do not trigger handlers that write back into the analysis. It becomes True again only at the
  ''' very end.
  ''' </summary>
  Friend Overrides Sub UpdateData()
    Updating = False
    MyBase.Analysis = Common.Application.Project.Analyses.Item(Common.AnalysisType.eAnalysisType.RideQuality)
    moAnalysis = MyBase.Analysis
    moFixedResults.Analysis = moAnalysis
    moContinuousResults.Analysis = moAnalysis

    ' The index list must be rebuilt before the index is selected, because which entries exist
    ' depends on the interval.
    LoadRQIndexes()
    'Load the Analysis Type dropdown
    ddAnalysisType.SetCurrentItem(moAnalysis.RQInterval.GetValue())
    '  Load the RQ type dropdown
    ddRQIndex.SetCurrentItem(moAnalysis.RQIndex.GetValue())
    ' No matching entry means the stored index is not offered for this interval, so IRI is stored
    ' in the analysis and selected instead.
    If ddRQIndex.SelectedIndex = -1 Then
      moAnalysis.RQIndex.SetValue(common.Analyses.RQ.RQIndexType.eRQType.IRI)
      ddRQIndex.SetCurrentItem(CInt(moAnalysis.RQIndex.GetValue()))
    End If

    chkExcludeLeaveOuts.Checked = moAnalysis.ExcludeLeaveOuts.GetValue()
    ' Full uses neither baselength nor threshold, so their boxes and labels are hidden.
    lblBaselength.Visible = (moAnalysis.RQInterval.GetValue() <> common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full)
    txtBaselength.Visible = (moAnalysis.RQInterval.GetValue() <> common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full)
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then

      txtBaselength.EditValue = moAnalysis.CurrentRQIndex.ContinuousSegmentLength.ToString()
      ' The mask is "f" plus the property's display decimals, so 2 decimals gives "f2". Invariant
      ' culture keeps the digit count in plain digits.
      txtBaselength.Properties.Mask.EditMask = "f" & moAnalysis.CurrentRQIndex.ContinuousSegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture)

    ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then

      txtBaselength.EditValue = moAnalysis.CurrentRQIndex.FixedSegmentLength.ToString()
      txtBaselength.Properties.Mask.EditMask = "f" & moAnalysis.CurrentRQIndex.FixedSegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture)

    End If
    ' The threshold source depends on the interval. The mask appends " m/km" or " in/mi" when the
    ' value has units, so a metric value with 1 decimal gets "f1 m/km".
    Dim espThreshold As LORDATIX.Properties.TGSingle
    If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
      txtThreshold.Visible = False
      lblThreshold.Visible = False
    Else
      If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
        espThreshold = moAnalysis.CurrentRQIndex.ContinuousThreshold
      ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
        espThreshold = moAnalysis.CurrentRQIndex.FixedThreshold
      End If
      If espThreshold.HasUnits Then
        If espThreshold.Unit.Metric = True Then
          txtThreshold.Properties.Mask.EditMask = "f" & espThreshold.DisplayFormat.NumberDecimalDigits & " m/km"
        Else
          txtThreshold.Properties.Mask.EditMask = "f" & espThreshold.DisplayFormat.NumberDecimalDigits & " in/mi"
        End If
      Else
        txtThreshold.Properties.Mask.EditMask = "f" & espThreshold.DisplayFormat.NumberDecimalDigits
      End If
      txtThreshold.EditValue = espThreshold.ToString
      txtThreshold.Visible = True
      lblThreshold.Visible = True
    End If

    ' The selector is given the analysis's own SelectedProfiles before loading, so its ticks
    ' reflect the stored selection.
    ucProfiles.SelectedProfiles = moAnalysis.SelectedProfiles
    LoadProfiles()

    ' LoadResults also runs EnableControls, so the button and view states match the reloaded
    ' analysis.
    LoadResults()

    ' When hidden, SetView is skipped here because Show calls it anyway.
    If Visible Then
      SetView()
    End If
    ' Labels are set after the values because they include the units of the current interval's
    ' properties.
    UpdateLanguage()
    EnableRibbonControls()

    Updating = True
  End Sub

  ''' <summary>
  ''' Sets all caption texts. The threshold label gets a unit suffix only when the threshold has
  ''' units, while the baselength label always gets one. For Full both labels keep their previous
  ''' text and are hidden.
  ''' </summary>
  Friend Overrides Sub UpdateLanguage()
    MyBase.UpdateLanguage()
    ucProfiles.UpdateLanguage()
    lblTitle.Text = Languages.My.Resources.Strings.AnalysisRideQuality

    btnAnalyze.Text = Languages.My.Resources.Strings.Analyze

    lblRQIndex.Text = Languages.My.Resources.Strings.RQIndex
    chkExcludeLeaveOuts.Text = Languages.My.Resources.Strings.ExcludeLeaveOuts
    lblAnalyisType.Text = Languages.My.Resources.Strings.AnalysisType
    ' moAnalysis is Nothing before the first UpdateData and after ClearData, so the unit-dependent
    ' labels are skipped then.
    If moAnalysis IsNot Nothing Then
      If moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
        If moAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
          lblThreshold.Text = Languages.My.Resources.Strings.RQThreshold & moAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        Else
          lblThreshold.Text = Languages.My.Resources.Strings.RQThreshold
        End If
        lblBaselength.Text = Languages.My.Resources.Strings.Baselength & moAnalysis.CurrentRQIndex.ContinuousSegmentLength.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)

      ElseIf moAnalysis.RQInterval.GetValue() = common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
        If moAnalysis.CurrentRQIndex.FixedThreshold.HasUnits Then
          lblThreshold.Text = Languages.My.Resources.Strings.RQThreshold & moAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        Else
          lblThreshold.Text = Languages.My.Resources.Strings.RQThreshold
        End If
        lblBaselength.Text = Languages.My.Resources.Strings.Baselength & moAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
      End If
    End If
    ' Accessibility names are copied from the labels, so these lines must run after the label
    ' texts above are set.
    ddAnalysisType.AccessibilityObject.Name = lblAnalyisType.Text
    ddRQIndex.AccessibilityObject.Name = lblRQIndex.Text
    txtThreshold.AccessibilityObject.Name = lblThreshold.Text
    txtBaselength.AccessibilityObject.Name = lblBaselength.Text
  End Sub

End Class
End Namespace

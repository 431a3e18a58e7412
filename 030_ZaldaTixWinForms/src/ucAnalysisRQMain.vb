' Edits and runs the ride quality analysis taken from the workspace project. UpdateData fetches
' the analysis and fills the interval and index drop-downs, the baselength and threshold boxes and
' the profile selector, all while Ready is False. Handlers that write user edits back into the
' analysis check Ready, so they do nothing during that refill. Three result panels (full,
' continuous, fixed) are built once, and SetView places the one matching the interval into
' pnlResults. The analysis's StateChanged event refreshes that panel, and Analyze runs on a
' background task behind a status window.
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RQ
Imports ZaldaTix.Wpf
Imports ZaldaTix.Wpf.TelemetryUtils
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.UI.Win

Partial Class ucAnalysisRQMain
    Inherits IAnalysisControl

    ''' <summary>
    ''' Each StateChanged from the analysis refreshes the panel for the current interval and
    ''' re-evaluates the Analyze button, the report item and panel enabling against Analyzed.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        LoadResults()
    End Sub

    ''' <summary>
    ''' Because the field is WithEvents, the assignment in UpdateData moves the StateChanged
    ''' subscription to the new object, and setting it to Nothing in ClearData drops it.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.RQ.Analysis

#Region "DropDown Event Handlers"
    ''' <summary>
    ''' Changing the interval clears selected profiles, sets the interval and swaps the result
    ''' panel. UpdateData then rebuilds the index list, which differs for Continuous, and points the
    ''' baselength and threshold boxes at the new interval's properties.
    ''' </summary>
    Private Sub ddAnalysisType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddAnalysisType.SelectedIndexChanged
        If Ready = True Then
            moAnalysis.SelectedProfiles.Clear()
            ' The item value is the enum value stored when Initialize added the item, so the cast
            ' restores the interval directly.
            moAnalysis.RQInterval.SetValue(CType(ddAnalysisType.SelectedInt32Item.Value, RQIntervalType.eRQIntervalType))
            SetView()
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Changing the index clears selected profiles because LoadProfiles offers a different profile
    ''' list for IRI than for the other indexes.
    ''' </summary>
    Private Sub ddRQIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRQIndex.SelectedIndexChanged
        If Ready = True Then
            moAnalysis.SelectedProfiles.Clear()
            moAnalysis.RQIndex.SetValue(CType(ddRQIndex.SelectedInt32Item.Value, RideQualityIndex))
            UpdateData()
        End If
    End Sub
#End Region

#Region "Handles Text changed Properties"
    Private Sub txtBaselength_EditValueChanged(sender As Object, e As EventArgs) Handles txtBaselength.EditValueChanged
        If Ready = True Then

            ' The box feeds the continuous or fixed segment length of the current index; for Full
            ' the box is hidden and nothing is written.
            If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                moAnalysis.CurrentRQIndex.ContinuousSegmentLength.SetValue(txtBaselength.GetSingle)
            ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                moAnalysis.CurrentRQIndex.FixedSegmentLength.SetValue(txtBaselength.GetSingle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same split as baselength: the threshold goes to the continuous or fixed property, and Full
    ''' writes nothing.
    ''' </summary>
    Private Sub txtThreshold_EditValueChanged(sender As Object, e As EventArgs) Handles txtThreshold.EditValueChanged
        If Ready = True Then
            If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                moAnalysis.CurrentRQIndex.ContinuousThreshold.SetValue(txtThreshold.GetSingle)
            ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                moAnalysis.CurrentRQIndex.FixedThreshold.SetValue(txtThreshold.GetSingle)
            End If
        End If
    End Sub
#End Region

#Region "Routines for Templates"

    ''' <summary>
    ''' An unknown key is ignored. A found template overwrites the analysis settings using the
    ''' project's unit info, and UpdateData then redraws every control from them.
    ''' </summary>
    Private Sub TemplateSelectedHandler(ByVal asKey As String) Handles MyBase.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing

        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) Then
            moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If
    End Sub

#End Region

#Region "Select Profiles Selection Changed"

    ''' <summary>
    ''' A checked record with an empty ProfileKey is added by file key alone, otherwise by file and
    ''' profile key. An unchecked record is removed by its Key. Either way the old results no longer
    ''' match the selection and are cleared.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Ready = True Then
            If aoRecord.ProfileSelected = True Then
                If aoRecord.ProfileKey.Length = 0 Then
                    moAnalysis.AddSelection(aoRecord.FileKey)
                Else
                    moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)
                End If
            Else
                moAnalysis.SelectedProfiles.Remove(aoRecord.Key)
            End If
            moAnalysis.ClearResults()
        End If
    End Sub

    ''' <summary>
    ''' Any other selection change also invalidates existing results.
    ''' </summary>
    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Ready = True Then
            moAnalysis.ClearResults()
        End If
    End Sub

    ''' <summary>
    ''' A changed filter invalidates results just as a selection change does.
    ''' </summary>
    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Ready = True Then
            moAnalysis.ClearResults()
        End If
    End Sub

#End Region

#Region "New/Dispose/EnableControls"
    ''' <summary>
    ''' The panels live for the life of this control and are only reparented into pnlResults by
    ''' SetView, never recreated.
    ''' </summary>
    Private ReadOnly moUCContinuous As New ucAnalysisRQContinuous
    Private ReadOnly moUCFixed As New ucAnalysisRQFixed
    Private ReadOnly moUCFull As New ucAnalysisRQFull

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        ' Analyze is wired here rather than with Handles, because the handler is Async Sub.
        AddHandler btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

    End Sub

    ''' <summary>
    ''' The report item is looked up on the whole ribbon, not just this control's group, so it is
    ''' set only while this control is visible.
    ''' </summary>
    Private Sub EnableControls()
        If Visible = True Then
            moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
        End If
        ' Analyze is enabled only when there is no current result and Validate passes, so after a
        ' successful run it stays disabled until results are cleared.
        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso
                             moAnalysis.Validate()
        UpdateValidation()

        ' Result panels are usable only while results exist.
        moUCContinuous.Enabled = moAnalysis.Analyzed
        moUCFixed.Enabled = moAnalysis.Analyzed
        moUCFull.Enabled = moAnalysis.Analyzed
    End Sub

    ''' <summary>
    ''' Left, center and right channel selection is offered only for IRI, while All and Clear are
    ''' always available.
    ''' </summary>
    Private Sub EnableRibbonControls()
        If moAnalysis.RQIndex.GetValue = RideQualityIndex.IRI Then
            moRibbonPageGroup.Ribbon.Items.Item("btnLeft").Enabled = True
            moRibbonPageGroup.Ribbon.Items.Item("btnCenter").Enabled = True
            moRibbonPageGroup.Ribbon.Items.Item("btnRight").Enabled = True
        Else
            moRibbonPageGroup.Ribbon.Items.Item("btnLeft").Enabled = False
            moRibbonPageGroup.Ribbon.Items.Item("btnCenter").Enabled = False
            moRibbonPageGroup.Ribbon.Items.Item("btnRight").Enabled = False
        End If

        moRibbonPageGroup.Ribbon.Items.Item("btnAll").Enabled = True
        moRibbonPageGroup.Ribbon.Items.Item("btnClear").Enabled = True
        If Visible = True Then
            moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
        End If
    End Sub
#End Region

#Region "Overrides"
#Region "Initialize/Hide/Show"
    ''' <summary>
    ''' Each interval item carries its enum value, which lets UpdateData select it with
    ''' SetCurrentItem(CInt(...)). The ribbon group is added hidden to the first page and is only
    ''' shown by Show.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        moUCContinuous.Dock = DockStyle.Fill
        moUCFixed.Dock = DockStyle.Fill
        moUCFull.Dock = DockStyle.Fill
        AllowStandalone250Filter = True
        With ddAnalysisType
            .Properties.BeginUpdate()
            .Properties.Items.Clear()
            .AddItem(RQIntervalType.ToString(RQIntervalType.eRQIntervalType.Full), RQIntervalType.eRQIntervalType.Full)
            .AddItem(RQIntervalType.ToString(RQIntervalType.eRQIntervalType.Continuous), RQIntervalType.eRQIntervalType.Continuous)
            .AddItem(RQIntervalType.ToString(RQIntervalType.eRQIntervalType.Fixed), RQIntervalType.eRQIntervalType.Fixed)
            .Properties.EndUpdate()
        End With
        UpdateLanguage()
        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)
        MyBase.Initialize(aoRibbon)
    End Sub

    ''' <summary>
    ''' Hides and disables this control, its three panels and its ribbon group together.
    ''' </summary>
    Public Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
        moUCContinuous.Hide()
        moUCFixed.Hide()
        moUCFull.Hide()
        moRibbonPageGroup.Visible = False
    End Sub

    ''' <summary>
    ''' moAnalysis must already be set by UpdateData, since SetView and EnableRibbonControls read
    ''' it. SetView runs before the control becomes visible, so the right panel is in place when it
    ''' appears.
    ''' </summary>
    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Me.Enabled = True
        SetView()
        moRibbonPageGroup.Visible = True
        Me.Visible = True
        EnableRibbonControls()
    End Sub
#End Region

#Region "LoadResults/LoadProfiles/LoadAvailableProfiles/LoadRQIndexes"
    ''' <summary>
    ''' The IRI branch hides the available list and passes a different first argument than the other
    ''' indexes.
    ''' </summary>
    Private Sub LoadProfiles()
        ucProfiles.AllowStandalone250Filter = True
        If moAnalysis.RQIndex.GetValue = RideQualityIndex.IRI Then
            ucProfiles.ShowAvailable = False
            ucProfiles.LoadProfiles(True, False, True, False, True)
        Else
            ucProfiles.ShowAvailable = True
            ucProfiles.LoadProfiles(False, False, True, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Only the panel for the current interval is refreshed; the others keep whatever they last
    ''' showed.
    ''' </summary>
    Private Sub LoadResults()
        If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
            moUCContinuous.UpdateData()
        ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
            moUCFixed.UpdateData()
        ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
            moUCFull.UpdateData()
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' The combined indexes are left out for Continuous. If a combined index was current and the
    ''' interval becomes Continuous, UpdateData finds no matching item and falls back to IRI.
    ''' </summary>
    Private Sub LoadRQIndexes()
        With ddRQIndex
            .Properties.BeginUpdate()
            .Properties.Items.Clear()
            .AddItem(RQIndexType.ToString(RideQualityIndex.IRI), RideQualityIndex.IRI)
            .AddItem(RQIndexType.ToString(RideQualityIndex.HRI), RideQualityIndex.HRI)
            .AddItem(RQIndexType.ToString(RideQualityIndex.MRI), RideQualityIndex.MRI)
            .AddItem(RQIndexType.ToString(RideQualityIndex.RN), RideQualityIndex.RN)
            If moAnalysis.RQInterval.GetValue <> RQIntervalType.eRQIntervalType.Continuous Then
                .AddItem(RQIndexType.ToString(RideQualityIndex.HRIandIRI), RideQualityIndex.HRIandIRI)
                .AddItem(RQIndexType.ToString(RideQualityIndex.MRIandIRI), RideQualityIndex.MRIandIRI)
            End If
            .Properties.EndUpdate()
        End With
    End Sub

#End Region


#Region "SetData/UpdateData/UpdateLanguage"
    ''' <summary>
    ''' Each action changes the analysis selection, then reloads the profile list so it reflects the
    ''' change, then clears results that no longer match.
    ''' </summary>
    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                moAnalysis.AddSelectionAll(Workspace.Project.Files)
                LoadProfiles()
                moAnalysis.ClearResults()
            Case eAction.SelectLeft
                moAnalysis.AddSelection(eChannelType.Left, Workspace.Project.Files)
                LoadProfiles()
                moAnalysis.ClearResults()
            Case eAction.SelectRight
                moAnalysis.AddSelection(eChannelType.Right, Workspace.Project.Files)
                LoadProfiles()
                moAnalysis.ClearResults()
            Case eAction.SelectCenter
                moAnalysis.AddSelection(eChannelType.Center, Workspace.Project.Files)
                LoadProfiles()
                moAnalysis.ClearResults()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                LoadProfiles()
                moAnalysis.ClearResults()
        End Select
    End Sub

    ''' <summary>
    ''' pnlResults is emptied first, so it holds at most one panel. An interval outside the three
    ''' known values leaves it empty.
    ''' </summary>
    Private Sub SetView()
        pnlResults.Controls.Clear()
        If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
            moUCFull.Hide()
            moUCFixed.Hide()
            moUCContinuous.Show()
            pnlResults.Controls.Add(moUCContinuous)

        ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
            moUCFull.Hide()
            moUCContinuous.Hide()
            moUCFixed.Show()
            moUCFixed.Visible = True
            pnlResults.Controls.Add(moUCFixed)

        ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
            moUCFixed.Hide()
            moUCContinuous.Hide()
            moUCFull.Show()
            pnlResults.Controls.Add(moUCFull)
        End If
    End Sub

    ''' <summary>
    ''' After this, anything reading moAnalysis (Show, SetView, the enable routines) must wait for
    ''' the next UpdateData.
    ''' </summary>
    Public Overrides Sub ClearData()
        moAnalysis = Nothing
        IAnalysis = Nothing
        ucProfiles.ClearData()
        moUCFull.ClearData()
        moUCContinuous.ClearData()
        moUCFixed.ClearData()
    End Sub

    ''' <summary>
    ''' Ready is cleared first so that SetCurrentItem and EditValue assignments below do not trigger
    ''' handlers that would write back into the analysis or clear profiles.
    ''' </summary>
    Public Overrides Sub UpdateData()
        Ready = False
        IAnalysis = Workspace.Project.Analyses(eAnalysisType.RideQuality)
        moAnalysis = CType(IAnalysis, ZaldaTix.Common.Analyses.RQ.Analysis)
        moUCFixed.Analysis = moAnalysis
        moUCContinuous.Analysis = moAnalysis
        ' The index list depends on the interval, so it is rebuilt before the current index is
        ' selected.
        LoadRQIndexes()

        ddAnalysisType.SetCurrentItem(CInt(moAnalysis.RQInterval.GetValue))
        ddRQIndex.SetCurrentItem(CInt(moAnalysis.RQIndex.GetValue))
        ' Example: with HRIandIRI stored and interval Continuous, no item matches and
        ' SelectedIndex is -1, so the index is reset to IRI and selected again.
        If ddRQIndex.SelectedIndex = -1 Then
            Me.moAnalysis.RQIndex.SetValue(RideQualityIndex.IRI)
            ddRQIndex.SetCurrentItem(CInt(Me.moAnalysis.RQIndex.GetValue))
        End If

        ' Full has no segment length, so the baselength label and box are hidden.
        lblBaselength.Visible = Not (moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full)
        txtBaselength.Visible = Not (moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full)

        If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
            txtBaselength.EditValue = moAnalysis.CurrentRQIndex.ContinuousSegmentLength.ToString
            ' The mask allows 1 to 5 integer digits and an optional decimal part, with \R. as the
            ' mask's decimal separator. The digit limit is the property's NumberDecimalDigits,
            ' formatted invariantly; with 2 it becomes \d{1,5}(\R.\d{1,2})?, accepting 120 or
            ' 120.25.
            txtBaselength.Properties.Mask.EditMask = "\d{1,5}(\R.\d{1," & moAnalysis.CurrentRQIndex.ContinuousSegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"
        ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
            txtBaselength.EditValue = moAnalysis.CurrentRQIndex.FixedSegmentLength.ToString
            txtBaselength.Properties.Mask.EditMask = "\d{1,5}(\R.\d{1," & moAnalysis.CurrentRQIndex.FixedSegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"
        End If

        If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
            txtThreshold.Visible = False
            lblThreshold.Visible = False
        Else
            ' The interval is Continuous or Fixed here, so one of the two branches below always
            ' assigns the property.
            Dim loProperty As TGSingle = Nothing
            If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                loProperty = moAnalysis.CurrentRQIndex.ContinuousThreshold
            ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                loProperty = moAnalysis.CurrentRQIndex.FixedThreshold
            End If
            ' Metric units allow 0 to 2 integer digits, other units 1 to 3, and unitless values
            ' exactly one digit. Unlike baselength, the decimal group has no ?, so it is required;
            ' with 2 decimals and a metric unit, 0.85 fits and 12 alone does not.
            If loProperty.HasUnits Then
                If loProperty.Unit.Metric Then
                    txtThreshold.Properties.Mask.EditMask = "\d{0,2}(\R.\d{1," & loProperty.DisplayFormat.NumberDecimalDigits & "})"
                Else
                    txtThreshold.Properties.Mask.EditMask = "\d{1,3}(\R.\d{1," & loProperty.DisplayFormat.NumberDecimalDigits & "})"
                End If
            Else
                txtThreshold.Properties.Mask.EditMask = "\d(\R.\d{1," & loProperty.DisplayFormat.NumberDecimalDigits & "})"
            End If
            ' The value is set after the mask so the mask applies to the loaded text.
            txtThreshold.EditValue = loProperty.ToString
            txtThreshold.Visible = True
            lblThreshold.Visible = True
        End If

        ' The selector receives the project and the analysis's selections before LoadProfiles
        ' builds its list.
        ucProfiles.CurrentProject = Workspace.Project
        ucProfiles.Selections = moAnalysis.SelectedProfiles

        LoadProfiles()
        LoadResults()

        ' A hidden control gets its panel later, when Show calls SetView.
        If Visible = True Then
            SetView()
        End If
        UpdateLanguage()
        EnableRibbonControls()
        ' From here on, user edits flow back into the analysis again.
        Ready = True
    End Sub

    ''' <summary>
    ''' The threshold and baselength labels gain a unit suffix from the current interval's
    ''' properties. For Full, or before any analysis is loaded, they keep their previous text.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        ucProfiles.UpdateLanguage()

        lblTitle.Text = Languages.Strings.AnalysisRideQuality
        btnAnalyze.Text = Languages.Strings.Analyze

        lblRQIndex.Text = Languages.Strings.RQIndex
        lblAnalyisType.Text = Languages.Strings.AnalysisType

        If moAnalysis IsNot Nothing Then
            If moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                If moAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
                    lblThreshold.Text = Languages.Strings.RQThreshold & moAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                Else
                    lblThreshold.Text = Languages.Strings.RQThreshold
                End If
                lblBaselength.Text = Languages.Strings.Baselength & moAnalysis.CurrentRQIndex.ContinuousSegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

            ElseIf moAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                If moAnalysis.CurrentRQIndex.FixedThreshold.HasUnits Then
                    lblThreshold.Text = Languages.Strings.RQThreshold & moAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                Else
                    lblThreshold.Text = Languages.Strings.RQThreshold
                End If
                lblBaselength.Text = Languages.Strings.Baselength & moAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            End If
        End If
        ' Accessible names are copied from the label texts, so assistive tools announce the same
        ' captions the user sees.
        ddAnalysisType.AccessibilityObject.Name = lblAnalyisType.Text
        ddRQIndex.AccessibilityObject.Name = lblRQIndex.Text
        txtThreshold.AccessibilityObject.Name = lblThreshold.Text
        txtBaselength.AccessibilityObject.Name = lblBaselength.Text
    End Sub

#End Region
#End Region
    ''' <summary>
    ''' The status window is shown first. The analysis then runs on a thread-pool task so the UI
    ''' stays responsive. The await resumes on the UI context, so the code after it can update
    ''' controls.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)

        Dim loStatus As Object
        Dim loViewModel As StatusVM
        loViewModel = New StatusVM
        loViewModel.Message = Languages.Strings.Analyze
        loStatus = Wpf.WpfHost.CreateStatusWindow(loViewModel, ParentForm)
        loStatus.Show()

        ' StartActivity may return Nothing when nothing listens. The ?. then yields Nothing, which
        ' If treats as False, so the tags are skipped.
        Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAnalysisRQMain)}.{NameOf(btnAnalyze_Click)}")
            If loActivity?.IsAllDataRequested Then
                loActivity.SetTag("Type", moAnalysis.RQInterval.GetValue.ToString)
                loActivity.SetTag("Index", moAnalysis.RQIndex.GetValue.ToString)
            End If
            Try
                Await Task.Run(Function() moAnalysis.Analyze(Workspace.Project.Files))
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using

        ' Success is judged by the Analyzed flag, not by the task's result. The status window
        ' closes in both branches, and a warning is shown only on failure.
        If moAnalysis.Analyzed Then
            LoadResults()
            loStatus.Hide()
        Else
            loStatus.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub
End Class

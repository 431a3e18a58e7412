' Lets the user edit and run the profilograph analysis that belongs to the workspace project.
' UpdateData binds the control to that analysis, fills every input from it and then sets Ready, so
' the input handlers write back only user edits. Changes to the profile selection, made here or
' through ribbon actions, clear any earlier results. Analyze runs the analyzer on a worker thread.
' The analysis's StateChanged event refreshes the simulation and scallops result panels and the
' enabled state of the buttons. The navigation menu stores the chosen view on the analysis, and
' SetView shows the matching panel.
Imports System.Collections.Generic
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Common.Analyses.PG.ViewType
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.UI.Win
Friend NotInheritable Class ucAnalysisPGMain
    Inherits IAnalysisControl

    ''' <summary>
    ''' UpdateData replaces this WithEvents field and ClearData sets it to Nothing. Event wiring
    ''' follows each assignment, so only the analysis that is currently bound raises StateChanged
    ''' here.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.PG.Analysis

    ''' <summary>
    ''' Both result panels are docked to fill grpResults in Initialize, and SetView keeps only one
    ''' of them visible at a time.
    ''' </summary>
    Private ReadOnly moFormScallops As New ucAnalysisPGScallops
    Private ReadOnly moFormSimulation As New ucAnalysisPGSimulation

    ''' <summary>
    ''' Reloads both panels and reapplies EnableControls each time the analysis reports a change of
    ''' state.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged

        LoadResults()

    End Sub

    ''' <summary>
    ''' The two menu items share GroupIndex 1 with check style, so only one stays down at a time;
    ''' the item released raises DownChanged too, so each handler acts only while its item is down.
    ''' </summary>
    Private Sub mnuNavScallops_DownChanged(sender As Object, e As ItemClickEventArgs) Handles mnuNavScallops.DownChanged

        If Ready AndAlso mnuNavScallops.Down Then

            ' The view is stored on the analysis before SetView runs, because SetView reads it
            ' back to choose the panel.
            moAnalysis.SelectedView.SetValue(eViewType.Scallops)
            SetView()

        End If

    End Sub

    Private Sub mnuNavSimulation_DownChanged(sender As Object, e As ItemClickEventArgs) Handles mnuNavSimulation.DownChanged

        If Ready AndAlso mnuNavSimulation.Down Then

            moAnalysis.SelectedView.SetValue(eViewType.Simulation)
            SetView()

        End If

    End Sub

    ''' <summary>
    ''' The dialog works on the analysis object itself. It is disposed explicitly because a form
    ''' shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub btnWheelOffsets_Click(sender As Object, e As EventArgs) Handles btnWheelOffsets.Click

        If Ready Then

            Dim aoForm As New frmWheelOffsets(moAnalysis)

            aoForm.ShowDialog()

            aoForm.Dispose()

        End If

    End Sub

    Private Sub rgIndexType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rgIndexType.SelectedIndexChanged

        ' Item 1 is the rounded profile index and item 0 the raw one, as captioned in
        ' UpdateLanguage. The flag is therefore true only for item 1.
        If Ready Then moAnalysis.UseRoundedPI.SetValue(rgIndexType.SelectedIndex = 1)

    End Sub

    Private Sub txtBlankingBand_EditValueChanged(sender As Object, e As EventArgs) Handles txtBlankingBand.EditValueChanged

        Dim lfValue As Single

        If Ready Then

            ' Text that does not parse in the current culture, such as an empty box or a lone
            ' separator while typing, leaves the previous value on the analysis unchanged.
            If Single.TryParse(txtBlankingBand.Text, lfValue) Then

                moAnalysis.BlankingBand.SetValue(lfValue)

            End If

        End If

    End Sub

    Private Sub txtBaselength_EditValueChanged(sender As Object, e As EventArgs) Handles txtBaselength.EditValueChanged

        Dim lfValue As Single

        If Ready Then

            ' Same pattern as the blanking band: only parseable text reaches SegmentLength.
            If Single.TryParse(txtBaselength.Text, lfValue) Then

                moAnalysis.SegmentLength.SetValue(lfValue)

            End If

        End If

    End Sub

    Private Sub txtMinScallopWidth_EditValueChanged(sender As Object, e As EventArgs) Handles txtMinScallopWidth.EditValueChanged

        Dim lfValue As Single

        If Ready Then

            ' Follows the same parse-then-set pattern; invalid text keeps the stored minimum
            ' width.
            If Single.TryParse(txtMinScallopWidth.Text, lfValue) Then

                moAnalysis.MinScallopWidth.SetValue(lfValue)

            End If

        End If

    End Sub

    Private Sub txtMinScallopHeight_EditValueChanged(sender As Object, e As EventArgs) Handles txtMinScallopHeight.EditValueChanged

        Dim lfValue As Single

        If Ready Then

            ' Follows the same parse-then-set pattern for the minimum height.
            If Single.TryParse(txtMinScallopHeight.Text, lfValue) Then

                moAnalysis.MinScallopHeight.SetValue(lfValue)

            End If

        End If

    End Sub

    Private Sub txtScallopIncrement_EditValueChanged(sender As Object, e As EventArgs) Handles txtScallopIncrement.EditValueChanged

        Dim lfValue As Single

        If Ready Then

            ' Follows the same parse-then-set pattern for the rounding increment.
            If Single.TryParse(txtScallopIncrement.Text, lfValue) Then

                moAnalysis.ScallopRoundingIncrement.SetValue(lfValue)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs without the Ready check. An unknown key does nothing. After loading, UpdateData refills
    ''' every input from the analysis, so the screen shows the values the analysis now holds.
    ''' </summary>
    Private Sub TemplateSelectedHandler(asKey As String) Handles MyBase.TemplateSelected
        Dim aoTemplate As AnalysisTemplate = Nothing
        If Workspace.AnalysisTemplates.TryGetValue(asKey, aoTemplate) Then
            moAnalysis.LoadFromTemplate(aoTemplate, Workspace.Project.CreateUnitInfo())
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Adds the profile when the record is selected and otherwise removes it by the record's key.
    ''' Either way, the results are cleared afterwards.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded

        If Ready Then

            If aoRecord.ProfileSelected Then

                moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)

                ' A count of 1 right after an add means this profile is the only selection. It is
                ' marked as the reference both in the selector record and in the analysis. Later
                ' additions leave the basis where it is.
                If moAnalysis.SelectedProfiles.Count = 1 Then 'Automatically make first one the basis

                    aoRecord.Basis = True
                    moAnalysis.SelectedProfiles(0).IsReference.SetValue(True)

                End If

            Else

                moAnalysis.SelectedProfiles.Remove(aoRecord.Key)

            End If

            ' Any change to the selection makes earlier results stale.
            moAnalysis.ClearResults()

        End If

    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged

        If Ready Then moAnalysis.ClearResults()

    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged

        If Ready Then moAnalysis.ClearResults()

    End Sub

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' btnAnalyze_Click has no Handles clause, so this AddHandler is its only wiring.
        AddHandler Me.btnAnalyze.Click, AddressOf btnAnalyze_Click

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Limits the profile selector to two filter types and adds this control's ribbon group,
    ''' hidden, to the first ribbon page. It then hosts both result panels with scallops hidden, so
    ''' simulation is the panel shown until a view is chosen.
    ''' </summary>
    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        ' ReDim with upper bound 1 makes room for exactly the two filters assigned below.
        ReDim Me.miAvailableFilters(1)

        Me.miAvailableFilters(0) = eWavelengthFilterType.Butterworth3Lowpass
        Me.miAvailableFilters(1) = eWavelengthFilterType.MovingAverageLowpass

        ucProfiles.AvailableFilterTypes = Me.miAvailableFilters

        UpdateLanguage()

        btnNavigate.Visible = True
        btnNavigate.DropDownControl = mnuNav

        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False

        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        moFormSimulation.Dock = System.Windows.Forms.DockStyle.Fill
        moFormScallops.Dock = System.Windows.Forms.DockStyle.Fill

        Me.grpResults.Controls.Add(Me.moFormSimulation)
        Me.grpResults.Controls.Add(Me.moFormScallops)

        moFormScallops.Visible = False

        ' The base Initialize runs only after both panels are in grpResults. The scallops panel is
        ' initialized last.
        MyBase.Initialize(aoRibbon)

        Me.moFormScallops.Initialize(aoRibbon)

    End Sub

    ''' <summary>
    ''' The Report ribbon item is changed only while this control is visible. Analyze is enabled
    ''' only when there are no results and Validate passes, so after a successful run it stays
    ''' disabled until the results are cleared. Navigate and the results group are enabled only once
    ''' the analysis has results.
    ''' </summary>
    Private Sub EnableControls()

        If Visible Then
            moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = moAnalysis.Analyzed
        End If

        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate()
        btnNavigate.Enabled = moAnalysis.Analyzed


        grpResults.Enabled = moAnalysis.Analyzed

        UpdateValidation()
    End Sub

    ''' <summary>
    ''' Hides the ribbon group together with the control and disables the control.
    ''' </summary>
    Public Overrides Sub Hide()

        moRibbonPageGroup.Visible = False
        Visible = False
        Enabled = False

    End Sub

    Public Overrides Sub Show(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        Enabled = True
        moRibbonPageGroup.Visible = True
        Visible = True


        ' These ribbon buttons drive the selection actions handled in PerformAction.
        aoRibbon.Items("btnLeft").Enabled = True
        aoRibbon.Items("btnCenter").Enabled = True
        aoRibbon.Items("btnRight").Enabled = True
        aoRibbon.Items("btnAll").Enabled = True
        aoRibbon.Items("btnClear").Enabled = True


        EnableControls()

    End Sub

    Private Sub LoadProfiles()

        ' Rebuilds the selector from ucProfiles.Selections, which UpdateData points at the
        ' analysis's SelectedProfiles.
        ucProfiles.LoadProfiles(True, True, True, False, True)

    End Sub

    Private Sub LoadResults()

        moFormSimulation.UpdateData()
        moFormScallops.UpdateData()

        EnableControls()

    End Sub

    ''' <summary>
    ''' Each action first changes the selection on the analysis, then reloads the selector to show
    ''' it, then clears results. Actions not listed are ignored.
    ''' </summary>
    Public Overrides Sub PerformAction(aiAction As eAction)

        Select Case aiAction
            Case eAction.SelectAll
                moAnalysis.AddSelectionAll(Workspace.Project.Files)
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
            Case eAction.SelectLeft
                moAnalysis.AddSelection(eChannelType.Left, Workspace.Project.Files)
                LoadProfiles()
                moAnalysis.ClearResults()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                LoadProfiles()
                moAnalysis.ClearResults()
        End Select

    End Sub

    Private Sub SetView()

        ' Any view value other than these two leaves panel visibility as it is.
        If moAnalysis.SelectedView.GetValue() = eViewType.Scallops Then

            moFormSimulation.Visible = False
            moFormScallops.Visible = True


        ElseIf moAnalysis.SelectedView.GetValue() = eViewType.Simulation Then

            moFormSimulation.Visible = True
            moFormScallops.Visible = False

        End If

    End Sub

    Public Overrides Sub ClearData()

        ' Setting the WithEvents field to Nothing also detaches StateChanged from the old
        ' analysis.
        moAnalysis = Nothing
        Me.IAnalysis = Nothing
        ucProfiles.ClearData()
        moFormSimulation.ClearData()
        moFormScallops.ClearData()
    End Sub

    Public Overrides Sub UpdateData()

        ' With Ready false, the change handlers raised by the assignments below do not write the
        ' loaded values back. Ready is restored as the last step.
        Ready = False

        IAnalysis = Workspace.Project.Analyses(eAnalysisType.Profilograph)
        moAnalysis = CType(IAnalysis, ZaldaTix.Common.Analyses.PG.Analysis)

        ucProfiles.CurrentProject = Workspace.Project
        ucProfiles.Selections = moAnalysis.SelectedProfiles

        LoadProfiles()

        txtBaselength.EditValue = moAnalysis.SegmentLength.ToString()
        ' With two decimal digits, for example, the mask becomes \d{1,5}(\R.\d{1,2})?, which
        ' allows one to five whole digits and an optional fraction of one or two digits. The digit
        ' count is formatted with the invariant culture so the mask contains plain digits.
        txtBaselength.Properties.Mask.EditMask = "\d{1,5}(\R.\d{1," & moAnalysis.SegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"

        txtScallopIncrement.EditValue = moAnalysis.ScallopRoundingIncrement.ToString()
        ' The other masks differ only in the number of whole digits: 0–2 here and for the blanking
        ' band, and 0–1 for the minimum scallop height and width.
        txtScallopIncrement.Properties.Mask.EditMask = "\d{0,2}(\R.\d{1," & moAnalysis.ScallopRoundingIncrement.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"

        txtMinScallopHeight.EditValue = moAnalysis.MinScallopHeight.ToString()
        txtMinScallopHeight.Properties.Mask.EditMask = "\d{0,1}(\R.\d{1," & moAnalysis.MinScallopHeight.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"

        txtMinScallopWidth.EditValue = moAnalysis.MinScallopWidth.ToString()
        txtMinScallopWidth.Properties.Mask.EditMask = "\d{0,1}(\R.\d{1," & moAnalysis.MinScallopWidth.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"

        txtBlankingBand.EditValue = moAnalysis.BlankingBand.ToString()
        txtBlankingBand.Properties.Mask.EditMask = "\d{0,2}(\R.\d{1," & moAnalysis.BlankingBand.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"

        If moAnalysis.UseRoundedPI.GetValue() Then
            rgIndexType.SelectedIndex = 1
        Else
            rgIndexType.SelectedIndex = 0
        End If

        ' Pressing one item releases the other through their shared group. The DownChanged
        ' handlers do nothing here because Ready is false, so SetView below applies the view.
        Select Case moAnalysis.SelectedView.GetValue()

            Case eViewType.Simulation

                mnuNavSimulation.Down = True

            Case eViewType.Scallops

                mnuNavScallops.Down = True

        End Select

        SetView()

        LoadResults()

        UpdateLanguage()

        Ready = True

    End Sub

    Public Overrides Sub UpdateLanguage()

        MyBase.UpdateLanguage()

        grpResults.Text = Languages.Strings.Results
        lblTitle.Text = Languages.Strings.AnalysisProfilograph
        btnAnalyze.Text = Languages.Strings.Analyze
        btnNavigate.Text = Languages.Strings.Navigate

        mnuNavSimulation.Caption = ViewType.ToString(eViewType.Simulation)
        mnuNavScallops.Caption = ViewType.ToString(eViewType.Scallops)

        grpInputs.Text = Languages.Strings.Inputs

        btnWheelOffsets.Text = Languages.Strings.WheelOffsets & "..."

        ucProfiles.UpdateLanguage()

        rgIndexType.Properties.Items(0).Description = Languages.Strings.RawProfileIndex
        rgIndexType.Properties.Items(1).Description = Languages.Strings.RoundedProfileIndex

        moFormSimulation.UpdateLanguage()
        moFormScallops.UpdateLanguage()

        ' Unit suffixes need a bound analysis. Before the first UpdateData, the labels keep their
        ' previous text.
        If moAnalysis IsNot Nothing Then

            lblBaselength.Text = Languages.Strings.SegmentLength & moAnalysis.SegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            lblBlankingBand.Text = Languages.Strings.BlankingBand & moAnalysis.BlankingBand.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            lblMinScallopWidth.Text = Languages.Strings.MinimumScallopWidth & moAnalysis.MinScallopWidth.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            lblMinScallopHeight.Text = Languages.Strings.MinimumScallopHeight & moAnalysis.MinScallopHeight.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
            lblScallopIncrement.Text = Languages.Strings.ScallopRoundingIncrement & moAnalysis.ScallopRoundingIncrement.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

        End If

        ' The accessible names are copied after the labels are set, so they include the unit
        ' suffix.
        txtBlankingBand.AccessibilityObject.Name = lblBlankingBand.Text
        txtMinScallopWidth.AccessibilityObject.Name = lblMinScallopWidth.Text
        txtMinScallopHeight.AccessibilityObject.Name = lblMinScallopHeight.Text
        txtScallopIncrement.AccessibilityObject.Name = lblScallopIncrement.Text
        txtBaselength.AccessibilityObject.Name = lblBaselength.Text

    End Sub

    ''' <summary>
    ''' Shows a status window, then runs the analyzer on a thread-pool thread while the UI thread
    ''' awaits. The outcome is judged afterwards from moAnalysis.Analyzed.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        Dim loForm = Wpf.WpfHost.CreateStatusWindow(New StatusVM With {.Message = Languages.Strings.Analyze}, Me.ParentForm)

        loForm.Show()

        ' The telemetry activity is named after this control and handler and spans only the
        ' analyzer run.
        Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAnalysisPGMain)}.{NameOf(btnAnalyze_Click)}")

            Dim loAnalyzer = New Analyzer
            Try
                Dim lbSuccess As Boolean = Await Task.Run(Function()
                                                              Return loAnalyzer.Analyze(moAnalysis, Workspace.Project.Files.AsReadOnlyDictionary(), Workspace.Project.UsingMileposts.GetValue)
                                                          End Function)
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try

        End Using

        ' On success the results are loaded before the status window is hidden. On failure the
        ' window is hidden first, so the warning box is not shown beneath it.
        If moAnalysis.Analyzed Then

            LoadResults()
            loForm.Hide()

        Else
            loForm.Hide()
            LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

End Class

' Hosts the inputs, profile selection and results views for the profilograph analysis, and keeps
' the screen and the analysis model in step. UpdateData loads the project's analysis into the
' controls while ApplyChanges is False, so the change handlers return without writing back. After
' that, each edit writes its value into the model, and each profile selection change clears the
' stored results. The Analyze button runs the analysis on the background worker behind a status
' dialog. Results are loaded into the simulation and scallops child views either when the worker
' completes or when the model raises StateChanged.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisPGMain
    Inherits IAnalysisControl

    ''' <summary>
    ''' Declared WithEvents, so StateChanged is hooked to whatever analysis UpdateData assigns, and
    ''' unhooked when ClearData sets the field to Nothing.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.PG.Analysis
    ''' <summary>
    ''' Both result views are created here but are only placed into grpResults by Initialize, where
    ''' they are stacked and filled; SetView decides which one is visible.
    ''' </summary>
    Private moScallops As ucAnalysisPGScallops = New ucAnalysisPGScallops()
    Private moSimulation As ucAnalysisPGSimulation = New ucAnalysisPGSimulation()
    Friend Sub New()
        Me.InitializeComponent()

        ' Click is wired by hand here rather than with Handles, so this is the one place the
        ' analyze handler gets attached.
        AddHandler Me.btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

    End Sub
    ''' <summary>
    ''' Any state change in the model refreshes both result views and then the enabled state of the
    ''' controls.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged

        Me.LoadResults()

    End Sub
    ''' <summary>
    ''' Runs on the worker thread, so it only calls the model; all control updates wait for
    ''' RunWorkerCompleted.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(
                    ByVal sender As Object,
                    ByVal e As DoWorkEventArgs) _
                Handles moBackgroundWorker.DoWork

        Me.moAnalysis.Analyze(Application.Project.UsingMileposts.GetValue())

    End Sub
    Private Sub moBackgroundWorker_RunWorkerCompleted(
                    ByVal sender As Object,
                    ByVal e As RunWorkerCompletedEventArgs) _
                Handles moBackgroundWorker.RunWorkerCompleted

        ' Success is judged by the model's Analyzed flag rather than by the event arguments. The
        ' status dialog is hidden on both paths, and on failure it is hidden before the message
        ' box appears.
        If (Me.moAnalysis.Analyzed = True) Then

            Me.LoadResults()
            Me.Dialog.HideDialog()

        Else

            Me.Dialog.HideDialog()
            LORDATIX.UI.Win.Utils.ShowMessageBox(
                Me,
                Languages.My.Resources.Strings.AnalysisFailed,
                Languages.My.Resources.Strings.ZaldaTix,
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)

        End If

    End Sub
    Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As EventArgs)

        Utils.AddTrace("ucAnalysisPGMain", Me.btnAnalyze.Name, String.Empty)
        ' The worker is started before the status dialog is shown; RunWorkerCompleted is what
        ' hides the dialog again.
        Me.moBackgroundWorker.RunWorkerAsync(Common.eAction.Analyze)
        Me.Dialog.ShowDialog(Me.ParentForm, Languages.My.Resources.Strings.ZaldaTix, Languages.My.Resources.Strings.Analyze)

    End Sub
    Private Sub mnuNavScallops_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavScallops.DownChanged

        ' This guard is repeated in every input handler, so values set by UpdateData while
        ' ApplyChanges is False are never written back to the model.
        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", Me.mnuNavScallops.Name, Me.mnuNavScallops.Down.ToString())

        ' The item released when its peer goes down raises DownChanged too; only the item
        ' pressed sets the view.
        If Not Me.mnuNavScallops.Down Then Return

        ' The chosen view is stored in the model, so UpdateData can press the matching nav item
        ' again the next time the data is loaded.
        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Scallops)
        Me.SetView()

    End Sub
    Private Sub mnuNavSimulation_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavSimulation.DownChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", Me.mnuNavSimulation.Name, Me.mnuNavSimulation.Down.ToString())

        ' Same rule as for the scallops item: only the item that went down stores the view.
        If Not Me.mnuNavSimulation.Down Then Return

        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Simulation)
        Me.SetView()

    End Sub
    Private Sub btnWheelOffsets_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnWheelOffsets.Click

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "btnWheelOffsets_Click")

        ' The sender is cast to SimpleButton, so this handler expects only button clicks.
        Dim lsender As SimpleButton = CType(sender, SimpleButton)

        Utils.AddTrace("ucAnalysisPGMain", lsender.Name, lsender.Text)

        ' The dialog edits the same analysis object. It is disposed explicitly because a form
        ' shown with ShowDialog is not disposed when it closes.
        Dim lfrmWheelOffsets As New frmWheelOffsets(Me.moAnalysis)

        lfrmWheelOffsets.ShowDialog()

        lfrmWheelOffsets.Dispose()

    End Sub
    Private Sub rgIndexType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles rgIndexType.SelectedIndexChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "rgIndexType Selected index changed", Me.rgIndexType.SelectedIndex.ToString(CultureInfo.InvariantCulture))

        ' Index 1 means the rounded index and index 0 the raw one; UpdateData applies the reverse
        ' mapping when it loads the model.
        Me.moAnalysis.UseRoundedPI.SetValue(Me.rgIndexType.SelectedIndex = 1)

    End Sub
    Private Sub txtBlankingBand_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtBlankingBand.EditValueChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "BlankingBand - Value Changed", Me.txtBlankingBand.Text)

        ' The editor holds the value set by UpdateData or typed under its mask, and CSng converts
        ' it to Single before it is stored.
        Me.moAnalysis.BlankingBand.SetValue(CSng(Me.txtBlankingBand.EditValue))

    End Sub
    Private Sub txtBaselength_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtBaselength.EditValueChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "SegmentLength - Value Changed", Me.txtBaselength.Text)

        Me.moAnalysis.SegmentLength.SetValue(CSng(Me.txtBaselength.EditValue))

    End Sub
    Private Sub txtMinScallopWidth_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtMinScallopWidth.EditValueChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "MinimumScallopWidth - Value Changed", Me.txtMinScallopWidth.Text)

        Me.moAnalysis.MinScallopWidth.SetValue(CSng(Me.txtMinScallopWidth.EditValue))

    End Sub
    Private Sub txtMinScallopHeight_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtMinScallopHeight.EditValueChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "MinimumScallopHeight - Value Changed", Me.txtMinScallopHeight.Text)

        Me.moAnalysis.MinScallopHeight.SetValue(CSng(Me.txtMinScallopHeight.EditValue))

    End Sub
    Private Sub txtScallopIncrement_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtScallopIncrement.EditValueChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Utils.AddTrace("ucAnalysisPGMain", "ScallopIncrement - Value Changed", Me.txtScallopIncrement.Text)

        Me.moAnalysis.ScallopRoundingIncrement.SetValue(CSng(Me.txtScallopIncrement.EditValue))

    End Sub
    Private Sub ucAnalysisPGMain_TemplateSelected(ByVal templateName As String) Handles Me.TemplateSelected

        ' The template is loaded with the project's unit info, and UpdateData then reloads every
        ' control from the changed model.
        Me.moAnalysis.LoadFromTemplate(Application.Project.CreateUnitInfo())
        Me.UpdateData()

    End Sub
    Private Sub ucProfiles_SelectionAdded(ByVal psr As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded

        If (Me.ApplyChanges = False) Then
            Return
        End If

        ' A checked record adds its file and profile key to the analysis, and an unchecked one is
        ' removed by the record's own key. Either way the old results no longer match the
        ' selection.
        If psr.ProfileSelected Then
            Me.moAnalysis.AddSelection(psr.FileKey, psr.ProfileKey)
            ' When the count becomes 1, this is the first profile chosen, so it is marked as the
            ' basis in the list and as the reference in the model.
            If Me.moAnalysis.SelectedProfiles.Count = 1 Then
                'set this profile as a Reference
                psr.Basis = True
                Me.moAnalysis.SelectedProfiles.Item(0).IsReference.SetValue(True)
            End If
        Else
            Me.moAnalysis.SelectedProfiles.Remove(psr.Key)
        End If

        Me.moAnalysis.ClearResults()

    End Sub
    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Me.moAnalysis.ClearResults()

    End Sub
    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged

        If (Me.ApplyChanges = False) Then
            Return
        End If

        Me.moAnalysis.ClearResults()

    End Sub
    Friend Overrides Sub Initialize(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        ' With an upper bound of 1, this VB array holds two elements: the two filters offered on
        ' the ribbon and in the profile list.
        Me.RibbonFilters = New WavelengthFilterType.eWavelengthFilterType(1) {WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass}

        Me.ucProfiles.FilterTypes = Me.RibbonFilters

        Me.UpdateLanguage()

        Me.Dialog = New frmStatus()

        Me.Portal.Visible = True
        Me.Portal.DropDownControl = Me.mnuNav

        Me.PortalGroup.AllowMinimize = False
        Me.PortalGroup.ShowCaptionButton = False
        Me.PortalGroup.Visible = False

        ' The portal group is added to the first ribbon page but kept hidden until Show makes it
        ' visible.
        ribbon.Pages(0).Groups.Add(Me.PortalGroup)

        Me.moSimulation.Dock = DockStyle.Fill
        Me.moScallops.Dock = DockStyle.Fill
        Me.grpResults.Controls.Add(Me.moSimulation)
        Me.grpResults.Controls.Add(Me.moScallops)

        ' Only the simulation view starts visible; SetView switches between the two views once
        ' data is loaded.
        Me.moScallops.Visible = False

        MyBase.Initialize(ribbon)

        Me.moScallops.Initialize(ribbon)

    End Sub
    Private Sub EnableControls()

        ' The ribbon's copy item is only touched while this control is visible. Show sets Visible
        ' before calling EnableControls, so the item is updated on every Show.
        If (Me.Visible = True) Then
            Me.PortalGroup.Ribbon.Items("btnCopy").Enabled = Me.moAnalysis.Analyzed
        End If

        ' Analyze stays disabled once results exist or while the model's Validate fails. The
        ' navigation portal and the results group are usable only after a successful analysis.
        Me.btnAnalyze.Enabled = ((Not Me.moAnalysis.Analyzed) AndAlso (Me.moAnalysis.Validate()))
        Me.Portal.Enabled = Me.moAnalysis.Analyzed
        Me.grpResults.Enabled = Me.moAnalysis.Analyzed
        Me.UpdateValidation()

    End Sub
    ''' <summary>
    ''' The portal group is hidden along with the control, so its ribbon buttons disappear while
    ''' another analysis is shown.
    ''' </summary>
    Friend Overrides Sub Hide()

        Me.PortalGroup.Visible = False
        Me.Visible = False
        Me.Enabled = False

    End Sub
    Friend Overrides Sub Show(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        Me.Enabled = True
        Me.PortalGroup.Visible = True
        Me.Visible = True

        'Page Setup
        ribbon.Items(Constants.cFileMenuItemPrintSetup).Enabled = True

        'Print
        ribbon.Items(Constants.cFileMenuItemPrintPreview).Enabled = True

        'Export Data
        ribbon.Items(Constants.cFileMenuItemExportData).Enabled = True

        'Export Graph
        ribbon.Items(Constants.cFileMenuItemExportGraphs).Enabled = True
        ' Copy graphs is enabled with the other file menu items each time this analysis is shown.
        ribbon.Items(Constants.cFileMenuItemCopyGraphs).Enabled = True

        Me.EnableControls()

    End Sub
    ''' <summary>
    ''' Both child views are refreshed whichever one is visible, so switching views later needs no
    ''' reload.
    ''' </summary>
    Private Sub LoadResults()

        Me.moSimulation.UpdateData()
        Me.moScallops.UpdateData()
        Me.EnableControls()

    End Sub
    ''' <summary>
    ''' Each selection action follows the same three steps: change the model's selection, reload the
    ''' profile list to show it, then clear results that no longer apply. Actions not listed here
    ''' are ignored.
    ''' </summary>
    Friend Overrides Sub PerformAction(ByVal action As Common.eAction)

        Select Case action

            Case Common.eAction.SelectAll

                Me.moAnalysis.AddSelectionAll(Application.Project.Files)
                Me.ucProfiles.LoadProfiles(True, False, True, False, True)
                Me.moAnalysis.ClearResults()

            Case Common.eAction.SelectCenter

                Me.moAnalysis.AddSelection(eChannelType.Center, Application.Project.Files)
                Me.ucProfiles.LoadProfiles(True, False, True, False, True)
                Me.moAnalysis.ClearResults()

            Case Common.eAction.SelectLeft

                Me.moAnalysis.AddSelection(eChannelType.Left, Application.Project.Files)
                Me.ucProfiles.LoadProfiles(True, False, True, False, True)
                Me.moAnalysis.ClearResults()

            Case Common.eAction.SelectRight

                Me.moAnalysis.AddSelection(eChannelType.Right, Application.Project.Files)
                Me.ucProfiles.LoadProfiles(True, False, True, False, True)
                Me.moAnalysis.ClearResults()

            Case Common.eAction.ClearSelection

                Me.moAnalysis.SelectedProfiles.Clear()
                Me.ucProfiles.LoadProfiles(True, False, True, False, True)
                Me.moAnalysis.ClearResults()

            Case Else

        End Select

    End Sub
    ''' <summary>
    ''' If the stored view is neither Scallops nor Simulation, both views keep their current
    ''' visibility.
    ''' </summary>
    Private Sub SetView()
        If (Me.moAnalysis.SelectedView.GetValue() = ViewType.eViewType.Scallops) Then
            Me.moSimulation.Visible = False
            Me.moScallops.Visible = True
        ElseIf (Me.moAnalysis.SelectedView.GetValue() = ViewType.eViewType.Simulation) Then
            Me.moSimulation.Visible = True
            Me.moScallops.Visible = False
        End If
    End Sub

    Friend Overrides Sub ClearData()

        ' Setting the WithEvents field to Nothing detaches the StateChanged handler from the old
        ' analysis before the child views drop their data.
        Me.moAnalysis = Nothing
        MyBase.Analysis = Nothing
        Me.ucProfiles.ClearData()
        Me.moSimulation.ClearData()
        Me.moScallops.ClearData()

    End Sub
    Friend Overrides Sub UpdateData()

        ' Every control assignment below fires its change event, and this flag makes those
        ' handlers return early. It is set back to True only at the end of the method.
        Me.ApplyChanges = False

        ' CType fails with InvalidCastException if the project's profilograph entry is not a PG
        ' analysis.
        MyBase.Analysis = Application.Project.Analyses.Item(AnalysisType.eAnalysisType.Profilograph)

        Me.moAnalysis = CType(MyBase.Analysis, ZaldaTix.Common.Analyses.PG.Analysis)

        ' The profile list is handed the analysis's own selection collection before it loads, so
        ' the checks it shows come from the model.
        Me.ucProfiles.SelectedProfiles = Me.moAnalysis.SelectedProfiles

        Me.ucProfiles.LoadProfiles(True, True, True, False, True)

        Me.txtBaselength.EditValue = Me.moAnalysis.SegmentLength.ToString()
        ' The mask is "n" followed by the value's decimal digit count and a unit suffix from
        ' resources. For example, a display format with 2 decimal digits gives "n2" plus that
        ' suffix.
        Me.txtBaselength.Properties.Mask.EditMask = "n" & Me.moAnalysis.SegmentLength.DisplayFormat.NumberDecimalDigits &
                                                    Languages.My.Resources.Strings.ProfileUnitLittleTForMask

        Me.txtScallopIncrement.EditValue = Me.moAnalysis.ScallopRoundingIncrement.ToString()
        Me.txtScallopIncrement.Properties.Mask.EditMask = "n" & Me.moAnalysis.ScallopRoundingIncrement.DisplayFormat.NumberDecimalDigits &
                                                          Languages.My.Resources.Strings.ProfileUnitLittleTForMask

        Me.txtMinScallopHeight.EditValue = Me.moAnalysis.MinScallopHeight.ToString()
        Me.txtMinScallopHeight.Properties.Mask.EditMask = "n" & Me.moAnalysis.MinScallopHeight.DisplayFormat.NumberDecimalDigits &
                                                          Languages.My.Resources.Strings.ProfileUnitLittleTForMask

        Me.txtMinScallopWidth.EditValue = Me.moAnalysis.MinScallopWidth.ToString()
        Me.txtMinScallopWidth.Properties.Mask.EditMask = "n" & Me.moAnalysis.MinScallopWidth.DisplayFormat.NumberDecimalDigits &
                                                         Languages.My.Resources.Strings.ProfileUnitLittleTForMask

        Me.txtBlankingBand.EditValue = Me.moAnalysis.BlankingBand.ToString()
        Me.txtBlankingBand.Properties.Mask.EditMask = "n" & Me.moAnalysis.BlankingBand.DisplayFormat.NumberDecimalDigits &
                                                      Languages.My.Resources.Strings.ProfileUnitLittleTForMask

        If (Me.moAnalysis.UseRoundedPI.GetValue() = True) Then
            Me.rgIndexType.SelectedIndex = 1
        Else
            Me.rgIndexType.SelectedIndex = 0
        End If

        ' Pressing one nav item raises DownChanged, but the handlers return while ApplyChanges is
        ' False, so SetView below applies the view directly.
        Select Case Me.moAnalysis.SelectedView.GetValue()

            Case ViewType.eViewType.Simulation

                Me.mnuNavSimulation.Down = True

            Case ViewType.eViewType.Scallops

                Me.mnuNavScallops.Down = True

        End Select

        Me.SetView()
        ' Pending window messages are processed while ApplyChanges is still False, so any change
        ' events they raise reach handlers that return early.
        System.Windows.Forms.Application.DoEvents()

        Me.LoadResults()

        ' UpdateLanguage runs again here because the unit labels are only filled once moAnalysis
        ' is set.
        Me.UpdateLanguage()

        Me.ApplyChanges = True

    End Sub
    Friend Overrides Sub UpdateLanguage()

        MyBase.UpdateLanguage()

        Me.grpResults.Text = Languages.My.Resources.Strings.Results

        Me.lblTitle.Text = Languages.My.Resources.Strings.AnalysisProfilograph

        Me.btnAnalyze.Text = Languages.My.Resources.Strings.Analyze
        Me.Portal.Text = Languages.My.Resources.Strings.Navigate

        Me.mnuNavSimulation.Caption = ViewType.ToString(ViewType.eViewType.Simulation)
        Me.mnuNavScallops.Caption = ViewType.ToString(ViewType.eViewType.Scallops)

        Me.grpInputs.Text = Languages.My.Resources.Strings.Inputs
        Me.btnWheelOffsets.Text = Languages.My.Resources.Strings.WheelOffsets & Languages.My.Resources.Strings.Ellipsis

        Me.ucProfiles.UpdateLanguage()

        Me.rgIndexType.Properties.Items(0).Description = Languages.My.Resources.Strings.RawProfileIndex
        Me.rgIndexType.Properties.Items(1).Description = Languages.My.Resources.Strings.RoundedProfileIndex

        Me.moSimulation.UpdateLanguage()
        Me.moScallops.UpdateLanguage()

        ' Initialize calls UpdateLanguage before any data is loaded, when moAnalysis is still
        ' Nothing, so the unit labels are skipped until UpdateData has run.
        If (Me.moAnalysis IsNot Nothing) Then

            Me.lblBaselength.Text = Languages.My.Resources.Strings.SegmentLength & Me.moAnalysis.SegmentLength.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.lblBlankingBand.Text = Languages.My.Resources.Strings.BlankingBand & Me.moAnalysis.BlankingBand.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.lblMinScallopWidth.Text = Languages.My.Resources.Strings.MinimumScallopWidth & Me.moAnalysis.MinScallopWidth.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.lblMinScallopHeight.Text = Languages.My.Resources.Strings.MinimumScallopHeight & Me.moAnalysis.MinScallopHeight.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.lblScallopIncrement.Text = Languages.My.Resources.Strings.ScallopRoundingIncrement & Me.moAnalysis.ScallopRoundingIncrement.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)

        End If

        ' The editors' accessible names copy the label texts, so they must be set after the labels
        ' above.
        Me.txtBlankingBand.AccessibilityObject.Name = Me.lblBlankingBand.Text
        Me.txtMinScallopWidth.AccessibilityObject.Name = Me.lblMinScallopWidth.Text
        Me.txtMinScallopHeight.AccessibilityObject.Name = Me.lblMinScallopHeight.Text
        Me.txtScallopIncrement.AccessibilityObject.Name = Me.lblScallopIncrement.Text
        Me.txtBaselength.AccessibilityObject.Name = Me.lblBaselength.Text

    End Sub
End Class
End Namespace

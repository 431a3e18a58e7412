' Drives the main screen of the smoothness assurance analysis. It owns five content views in a
' panel, shows the one that matches the analysis's SelectedView2, and keeps the ribbon and
' navigation items in step with the Analyzed and Grinded state. Analyze and Grind run on a
' background worker while a status dialog is shown, and the completion handler reports the result
' and refreshes the grinding view. A grinding strategy menu is rebuilt from the analysis's
' strategies on every popup and cut back on close-up, and from it the user can apply, rename,
' delete or clone strategies. Initialize must run first because it fills the panel and builds the
' ribbon; UpdateData attaches the project's analysis and ClearData drops it.
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports ZaldaTix.Common.IO
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Common.Analyses.Grinding

Namespace ZaldaTix.WinForms
Partial Friend NotInheritable Class ucSAMMain
    Inherits IAnalysisControl

#Region "Constants"

    ''' <summary>
    ''' Background actions. A value is passed as the worker argument and copied into the result, so
    ''' the completion handler knows which action finished.
    ''' </summary>
    Private Enum eAction
        AnalyzeBG = 1
        Grind = 2
        CreateDefaultStrategy = 3
    End Enum

#End Region ' Constants

#Region "Member Variables"

    ''' <summary>
    ''' The content views below are created in the constructor and added to pnlMain in Initialize.
    ''' Hide, Show and SetView treat every control in that panel as an IContentControl.
    ''' </summary>
    Private moInputsView As ucSAMInputs
    Private moGrindingView As ucSAMGrinding
    Private moFixedResultsView As ucSAMFixedResults
    Private moContinuousResultsView As ucSAMContinuousResults
    Private moHistogramView As ucSAMHistogram
    ''' <summary>
    ''' Declared WithEvents so that StateChanged reaches moAnalysis_StateChanged. Each assignment in
    ''' UpdateData or ClearData also moves that event hookup to the new value.
    ''' </summary>
    Private WithEvents moAnalysis As Common.Analyses.SAM.Analysis

    Private WithEvents btnGrind As DevExpress.XtraEditors.SimpleButton

    Private WithEvents tbbLocations As BarSubItem

    Private WithEvents tbbLocationsEnable As BarButtonItem
    Private WithEvents tbbLocationsDisable As BarButtonItem

    Private WithEvents tbbStrategy As DevExpress.XtraBars.BarSubItem
    ''' <summary>
    ''' The two fixed strategy entries. They sit at link indexes 0 and 1 of tbbStrategy, and Popup
    ''' fills in their Description with the current strategy keys.
    ''' </summary>
    Private tbbStrategyDefault As BarButtonItem
    Private tbbStrategyOneGrind As BarButtonItem

    ''' <summary>
    ''' Added back as the last link on every popup and removed again on close-up.
    ''' </summary>
    Private WithEvents tbbStrategyNew As DevExpress.XtraBars.BarButtonItem

#End Region ' Member Variables

#Region "Constructors"

    ''' <summary>
    ''' The bar items and the grind button are created here, but they are only placed in the ribbon
    ''' and layout by Initialize.
    ''' </summary>
    Friend Sub New()
        btnGrind = New DevExpress.XtraEditors.SimpleButton
        tbbLocations = New BarSubItem
        tbbLocationsEnable = New BarButtonItem
        tbbLocationsDisable = New BarButtonItem
        tbbStrategy = New BarSubItem
        tbbStrategyDefault = New BarButtonItem
        tbbStrategyOneGrind = New BarButtonItem
        tbbStrategyNew = New BarButtonItem

        InitializeComponent()

        ' Bolds the two headers of the left and right profile result groups so they stand apart
        ' from the view entries under them.
        mnuNavFirstResults.Appearance.Font = New Drawing.Font(mnuNavFirstResults.Font, FontStyle.Bold)
        mnuNavSecondResults.Appearance.Font = New Drawing.Font(mnuNavSecondResults.Font, FontStyle.Bold)
        'Additional initialization
        moInputsView = New ucSAMInputs
        moGrindingView = New ucSAMGrinding
        moFixedResultsView = New ucSAMFixedResults
        moContinuousResultsView = New ucSAMContinuousResults
        moHistogramView = New ucSAMHistogram

        ' Copies the analyze button's height and margin so the grind button lines up with it in
        ' the same table row.
        btnGrind.Height = Me.btnAnalyze.Height
        btnGrind.Margin = Me.btnAnalyze.Margin

        ' Wired by hand because btnAnalyze is not declared WithEvents in this class.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click

    End Sub

#End Region ' Constructors

#Region "Private Functions"

    ''' <summary>
    ''' Shared by the fixed entries and by each per-strategy Apply item; args.Item.Description holds
    ''' the strategy key. If the owner has no description, the item sits directly in the strategy
    ''' menu and its own caption is logged. Otherwise the owner is a strategy folder, and its
    ''' caption (the strategy name) is logged.
    ''' </summary>
    Private Sub StrategyItemApply_ItemClick(ByVal e As Object, ByVal args As DevExpress.XtraBars.ItemClickEventArgs)
        If args.Link.OwnerItem.Description.Length = 0 Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_05_ApplyStrategy, args.Link.Caption)
        Else
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_05_ApplyStrategy, args.Link.OwnerItem.Caption)
        End If
        ' Pending edits in the grinding view are committed before the key changes, so they land on
        ' the strategy they were made for.
        moGrindingView.FinishEditing()
        moAnalysis.GrindingStrategyKey.SetValue(args.Item.Description)
        ' Calls ClearAGAnalysis after the switch so the analysis does not keep state built under
        ' the earlier strategy. The grinding view then reloads.
        moAnalysis.ClearAGAnalysis()
        moGrindingView.UpdateData()
    End Sub

    ''' <summary>
    ''' Runs from a strategy folder's Delete item. The folder's Description is the strategy key, and
    ''' its Caption is the strategy name shown in the prompt.
    ''' </summary>
    Private Sub StrategyItemDelete_ItemClick(ByVal e As Object, ByVal args As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsPrompt As String = My.Resources.Strings.StrategyDeleteConfirm & ControlChars.CrLf & args.Link.OwnerItem.Caption & "'?"
        ' Checked before removal, while the selected strategy can still be compared with the key
        ' being deleted. The result adds an extra line to the prompt and decides the fallback
        ' below.
        Dim lbSelected As Boolean = (moAnalysis.SelectedGrindingStrategy.Key = args.Link.OwnerItem.Description)
        If lbSelected Then
            lsPrompt = lsPrompt & LORDATIX.ControlChars.CrLf & "Page count will be set to default strategy content"
        End If
        If LORDATIX.UI.Win.Utils.ShowMessageBox(Me, lsPrompt, My.Resources.Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_02_DeleteGrindingStrategy, args.Link.OwnerItem.Caption)
            moAnalysis.GrindingStrategies.Remove(args.Link.OwnerItem.Description)
            ' The selection falls back to the default strategy only when the deleted strategy was
            ' the selected one.
            If lbSelected Then
                moAnalysis.GrindingStrategyKey.SetValue(moAnalysis.GrindingStrategies.DefaultStrategy.Key)
            End If
            moGrindingView.UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the strategy by the key stored in the item's Description and offers its current
    ''' name as the default answer. An empty reply, which is also what InputBox returns on Cancel,
    ''' leaves the name as it was.
    ''' </summary>
    Private Sub tbbStrategyManageRename_ItemClick(ByVal e As Object, ByVal args As DevExpress.XtraBars.ItemClickEventArgs)
        Dim loStrategy As GrindingStrategy = moAnalysis.GrindingStrategies(args.Item.Description)
        Dim lsNewName As String = loStrategy.Name.GetValue
        lsNewName = InputBox(String.Empty, String.Empty, lsNewName)
        If lsNewName.Length Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_03_RenameGrindingStrategy, lsNewName)
            loStrategy.Name.SetValue(lsNewName)
        End If
    End Sub

    ''' <summary>
    ''' Popup adds links every time it opens, so they are removed here from the last index down to
    ''' 2, keeping only the two fixed entries. Going backwards keeps the remaining indexes valid.
    ''' For example, three listed strategies give 2 + 3 + 1 = 6 links, and indexes 5 through 2 are
    ''' removed.
    ''' </summary>
    Private Sub tbbStrategy_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbStrategy.CloseUp
        For lnIndex As Integer = tbbStrategy.ItemLinks.Count - 1 To 2 Step -1
            tbbStrategy.ItemLinks.RemoveAt(lnIndex)
        Next
    End Sub

    ''' <summary>
    ''' An empty name, including a cancelled prompt, creates nothing. Otherwise the current strategy
    ''' is cloned under a new key, given the typed name, and selected.
    ''' </summary>
    Private Sub tbbStrategyNew_ItemClick(ByVal e As Object, ByVal args As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbStrategyNew.ItemClick
        Utils.AddTrace("ucSAMMain", TraceMessages.sa_07_AddGrindingStrategy)
        Dim lsNewStrategyName As String = InputBox(My.Resources.Strings.NewStrategyNameHint)
        If lsNewStrategyName.Length > 0 Then
            ' Commits pending grid edits first, so the clone copies the strategy as it now appears
            ' on screen.
            moGrindingView.FinishEditing()
            Dim lsStrategyKey As String = moAnalysis.GrindingStrategies.Clone(moAnalysis.GrindingStrategyKey.GetValue)
            moAnalysis.GrindingStrategies(lsStrategyKey).Name.SetValue(lsNewStrategyName)
            moAnalysis.GrindingStrategyKey.SetValue(lsStrategyKey)
            moGrindingView.UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the strategy menu each time it opens. CloseUp must strip it again, or folders would
    ''' pile up. The fixed entries get their keys here, and the entry for the selected strategy is
    ''' shown in bold.
    ''' </summary>
    Private Sub tbbStrategy_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbStrategy.Popup
        tbbStrategyDefault.Description = moAnalysis.GrindingStrategies.DefaultStrategy.Key
        If moAnalysis.SelectedGrindingStrategy.Key = moAnalysis.GrindingStrategies.DefaultStrategy.Key Then
            tbbStrategyDefault.Appearance.Font = New Drawing.Font(tbbStrategyDefault.Font, FontStyle.Bold)
        Else
            tbbStrategyDefault.Appearance.Font = New Drawing.Font(tbbStrategyDefault.Font, FontStyle.Regular)
        End If

        tbbStrategyOneGrind.Description = moAnalysis.GrindingStrategies.OneGrindStrategy.Key
        If moAnalysis.SelectedGrindingStrategy.Key = moAnalysis.GrindingStrategies.OneGrindStrategy.Key Then
            tbbStrategyOneGrind.Appearance.Font = New Drawing.Font(tbbStrategyOneGrind.Font, FontStyle.Bold)
        Else
            tbbStrategyOneGrind.Appearance.Font = New Drawing.Font(tbbStrategyOneGrind.Font, FontStyle.Regular)
        End If

        Dim lsFolder As BarSubItem
        Dim lBarItem As BarButtonItem
        ' Lists only editable strategies with a non-empty name that belong to the same file as the
        ' first selected profile. This needs at least one selected profile.
        For Each loStrategy As GrindingStrategy In moAnalysis.GrindingStrategies
            If loStrategy.AllowEdit.GetValue AndAlso loStrategy.FileKey.GetValue = moAnalysis.SelectedProfiles(0).FileKey.GetValue AndAlso loStrategy.Name.Length Then
                lsFolder = New BarSubItem
                lsFolder.Caption = loStrategy.Name.GetValue
                lsFolder.Description = loStrategy.Key
                ' The second argument begins a new group only for the first folder, which is added
                ' while just the two fixed links exist. That puts a separator between the fixed
                ' entries and the user strategies.
                tbbStrategy.ItemLinks.Add(lsFolder, tbbStrategy.ItemLinks.Count = 2)

                lBarItem = New BarButtonItem
                lBarItem.Caption = My.Resources.Strings.Apply
                lBarItem.Description = loStrategy.Key
                AddHandler lBarItem.ItemClick, AddressOf StrategyItemApply_ItemClick
                lsFolder.ItemLinks.Add(lBarItem)
                ' The selected strategy is shown by a bold folder, and its Apply item is disabled
                ' because applying it again would do nothing.
                If loStrategy.Key = moAnalysis.SelectedGrindingStrategy.Key Then
                    lsFolder.Appearance.Font = New Drawing.Font(lsFolder.Font, FontStyle.Bold)
                    'Disabling the command as label with boldface font should be instead of command
                    lBarItem.Enabled = False
                End If

                lBarItem = New BarButtonItem
                lBarItem.Caption = My.Resources.Strings.Rename
                lBarItem.Description = loStrategy.Key
                AddHandler lBarItem.ItemClick, AddressOf tbbStrategyManageRename_ItemClick
                lsFolder.ItemLinks.Add(lBarItem)

                lBarItem = New BarButtonItem
                lBarItem.Caption = My.Resources.Strings.Delete
                lBarItem.Description = loStrategy.Key
                AddHandler lBarItem.ItemClick, AddressOf StrategyItemDelete_ItemClick
                lsFolder.ItemLinks.Add(lBarItem)
            End If
        Next
        ' New strategy always ends the menu, and its link begins a group so it is set apart from
        ' the folders above.
        tbbStrategy.ItemLinks.Add(tbbStrategyNew)
        tbbStrategyNew.Links.Item(0).BeginGroup = True
    End Sub

    ''' <summary>
    ''' When the analysis becomes unanalyzed on any view other than Inputs, the screen is sent back
    ''' to Inputs. SetView already ends with EnableControls, so the method exits early in that case.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        If Not moAnalysis.Analyzed Then
            If moAnalysis.SelectedView2 <> ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs Then
                moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs
                Me.SetView()
                Exit Sub
            Else
                Me.EnableControls()
            End If
        End If
        Me.EnableControls()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so only analysis calls belong here, with no control access. The
    ''' argument is echoed into Result even when no case matches, so the completion handler always
    ''' gets an action back.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        Select Case CType(e.Argument, eAction)
            Case eAction.AnalyzeBG
                moAnalysis.AnalyzeBG(Common.Application.Project.Files)
            Case eAction.Grind
                moAnalysis.Grind()
        End Select
        e.Result = e.Argument
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork. An exception from the work is checked first, because
    ''' reading e.Result on a failed run throws.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            frmStatus.HideDialog()
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Success is judged by the analysis flags rather than by the absence of an exception. A
        ' run that ends without setting Analyzed or Grinded still hides the status dialog and
        ' shows the failure message.
        Select Case CType(e.Result, eAction)
            Case eAction.AnalyzeBG
                If moAnalysis.Analyzed Then
                    moGrindingView.UpdateData()
                    Me.EnableControls()
                    frmStatus.HideDialog()
                Else
                    frmStatus.HideDialog()
                    LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Case eAction.Grind
                If moAnalysis.Grinded Then
                    moGrindingView.UpdateData()
                    Me.EnableControls()
                    frmStatus.HideDialog()
                Else
                    frmStatus.HideDialog()
                    LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The worker starts before the status dialog appears. The dialog is only hidden by
    ''' RunWorkerCompleted, which later sees eAction.AnalyzeBG as the result.
    ''' </summary>
    Private Sub btnAnalyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Utils.AddTrace("ucSAMMain", btnAnalyze.Name, String.Empty)
        moBackgroundWorker.RunWorkerAsync(eAction.AnalyzeBG)
        frmStatus.ShowDialog(Me.ParentForm, My.Resources.Strings.ZaldaTix, My.Resources.Strings.Analyze)
    End Sub

    ''' <summary>
    ''' Same pattern as Analyze, but the worker runs moAnalysis.Grind. The button is only enabled on
    ''' the Grinding view, before any grinding results exist.
    ''' </summary>
    Private Sub btnGrind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrind.Click
        Utils.AddTrace("ucSAMMain", TraceMessages.sa_06_Grind, String.Empty)
        moBackgroundWorker.RunWorkerAsync(eAction.Grind)
        frmStatus.ShowDialog(Me.ParentForm, My.Resources.Strings.ZaldaTix, My.Resources.Strings.Grinding)
    End Sub

    ''' <summary>
    ''' Every navigation handler follows this pattern. It checks CanNavigate, logs a trace, stores
    ''' the target in SelectedView2, and lets SetView load the data, mark the menu entry and swap
    ''' the visible view.
    ''' </summary>
    Private Sub mnuNavigateContinousShortResults_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavContinuousShortResults.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_49_ShowContinuousShortResults)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Shows the fixed-interval results of the first result set, Item1.
    ''' </summary>
    Private Sub mnuNavigateFixedResults_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavFixedResults.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_42_ShowFixedResults)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Returns to the inputs view. Unlike the result views, SetView loads no data for it.
    ''' </summary>
    Private Sub mnuNavigateInputs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_46_ShowInputs)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' First result set, long continuous type.
    ''' </summary>
    Private Sub mnuNavContinuousLongResults_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavContinuousLongResults.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_40_ShowContinuousLongResults)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Shows the grinding view. EnableControls ties the Grind button, the strategy menu and the
    ''' locations menu to this view.
    ''' </summary>
    Private Sub mnuNavGrinding_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavGrinding.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_47_ShowGrinding)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Grinding
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' First result set, short continuous histogram.
    ''' </summary>
    Private Sub mnuNavHistogramShort_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavHistogramShort.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_41_ShowHistogramShort)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' First result set, long continuous histogram.
    ''' </summary>
    Private Sub mnuNavHistogramLong_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavHistogramLong.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_39_ShowHistogramLong)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Second result set, Item2. Its menu entries are only visible when EnableControls finds Item2
    ''' results.
    ''' </summary>
    Private Sub mnuNavSecondResultsContinuousLong_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSecondResultsContinuousLong.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_43_ShowSecondResultsContinuousLong)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousLong
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Second result set, short continuous type.
    ''' </summary>
    Private Sub mnuNavSecondResultsContinuousShort_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSecondResultsContinuousShort.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_44_ShowSecondResultsContinuousShort)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousShort
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Second result set, fixed-interval results.
    ''' </summary>
    Private Sub mnuNavSecondResultsFixedInterval_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSecondResultsFixedInterval.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_51_ShowSecondFixedResults)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsFixedInterval
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Second result set, long continuous histogram.
    ''' </summary>
    Private Sub mnuNavSecondResultsHistogramLong_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSecondResultsHistogramLong.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_45_ShowSecondResultsHistogramLong)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramLong
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Second result set, short continuous histogram.
    ''' </summary>
    Private Sub mnuNavSecondResultsHistogramShort_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSecondResultsHistogramShort.ItemClick
        If CanNavigate() Then
            Utils.AddTrace("ucSAMMain", TraceMessages.sa_50_ShowSecondFixedResults)
            moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramShort
            Me.SetView()
        End If
    End Sub

    ''' <summary>
    ''' Turns off every location of the selected strategy, then only refreshes the location list
    ''' instead of reloading the whole grinding view.
    ''' </summary>
    Private Sub tbbLocationsDisable_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbLocationsDisable.ItemClick
        Utils.AddTrace("ucSAMMain", TraceMessages.sa_19_DisableAllGrindingLocations)
        For Each lLoc As GrindingLocation In moAnalysis.SelectedGrindingStrategy.GrindingLocations
            lLoc.Enabled.SetValue(False)
        Next
        moGrindingView.RefreshLocations()
    End Sub

    ''' <summary>
    ''' The reverse of the disable command: every location of the selected strategy is turned on,
    ''' and the location list is refreshed.
    ''' </summary>
    Private Sub tbbLocationsEnable_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbLocationsEnable.ItemClick
        Utils.AddTrace("ucSAMMain", TraceMessages.sa_17_EnableAllGrindingLocations)
        For Each lLoc As GrindingLocation In moAnalysis.SelectedGrindingStrategy.GrindingLocations
            lLoc.Enabled.SetValue(True)
        Next
        moGrindingView.RefreshLocations()
    End Sub

    ''' <summary>
    ''' Reloads the analysis from a template built from the project's unit info, then runs
    ''' UpdateData to refresh every view from it.
    ''' </summary>
    Private Sub ucSAMMain_TemplateSelected(ByVal e As String) Handles MyBase.TemplateSelected
        moAnalysis.LoadFromTemplate(Common.Application.Project.CreateUnitInfo)
        Me.UpdateData()
    End Sub

    ''' <summary>
    ''' Commits pending edits in the two editable views, inputs and grinding, when the base control
    ''' asks for edits to be finished.
    ''' </summary>
    Private Sub FinishEditingHandler() Handles MyBase.FinishEditing
        moInputsView.FinishEditing()
        moGrindingView.FinishEditing()
    End Sub

    ''' <summary>
    ''' Recomputes every command state from the analysis, and runs after each view change, state
    ''' change and background completion. lbContinuous is true only on the Grinding view, and the
    ''' grinding commands depend on it.
    ''' </summary>
    Private Sub EnableControls()
        Dim lnNoResultsMain As BarItemVisibility
        Dim lbContinuous As Boolean = (moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Grinding)
        ' The left and right profile menus appear only when short continuous results exist for the
        ' second result set, Item2. Without them both groups are hidden.
        If moAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item2, False) Then
            lnNoResultsMain = BarItemVisibility.Always
        Else
            lnNoResultsMain = BarItemVisibility.Never
        End If

        ' The ribbon's Analyze item is only touched while this control is visible, since other
        ' analysis screens share the ribbon.
        If Me.Visible Then ribbonTab.Ribbon.Items(ucAnalysis.NameAnalyze).Enabled = moAnalysis.Analyzed
        btnAnalyze.Enabled = (Not moAnalysis.Analyzed AndAlso moAnalysis.Validate AndAlso moAnalysis.SelectedView2 = ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs)
        ' Grind is enabled only when the analysis is analyzed, not yet grinded, and the Grinding
        ' view is showing. For example, Analyzed True, Grinded False and the Grinding view give
        ' If(False, False, True), which is True.
        btnGrind.Enabled = If(Not moAnalysis.Analyzed OrElse moAnalysis.Grinded, False, lbContinuous)
        btnNavigate.Enabled = moAnalysis.Analyzed

        mnuNavFixedResults.Enabled = moAnalysis.Analyzed
        mnuNavContinuousShortResults.Enabled = moAnalysis.Analyzed
        mnuNavContinuousLongResults.Enabled = moAnalysis.Analyzed
        mnuNavGrinding.Enabled = moAnalysis.Analyzed

        mnuNavFirstResults.Visibility = lnNoResultsMain
        mnuNavSecondResults.Visibility = lnNoResultsMain

        mnuNavSecondResultsContinuousLong.Visibility = lnNoResultsMain
        mnuNavSecondResultsContinuousShort.Visibility = lnNoResultsMain
        mnuNavSecondResultsFixedInterval.Visibility = lnNoResultsMain
        mnuNavSecondResultsHistogramLong.Visibility = lnNoResultsMain
        mnuNavSecondResultsHistogramShort.Visibility = lnNoResultsMain
        ' The strategy menu needs both an analyzed state and the Grinding view. The locations menu
        ' needs only the Grinding view.
        tbbStrategy.Enabled = If(moAnalysis.Analyzed, lbContinuous, False)
        tbbLocations.Enabled = lbContinuous

        UpdateValidation()
    End Sub

    ''' <summary>
    ''' Hides the control, every content view in the panel, and its ribbon group. Every control in
    ''' pnlMain must implement IContentControl, or the loop's cast fails.
    ''' </summary>
    Friend Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
        For Each loView As IContentControl In Me.pnlMain.Controls
            loView.Hide()
        Next
        ribbonTab.Visible = False
    End Sub

    ''' <summary>
    ''' Adds an auto-sized column for the navigation button at the far right, and puts the grind
    ''' button in column 2 of row 0 beside the analyze button.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal e As RibbonControl)
        frmStatus = New frmStatus

        Me.UpdateLanguage()
        Me.ucAnalysisMain_TableLayoutPanel.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.AutoSize))
        Me.ucAnalysisMain_TableLayoutPanel.ColumnCount += 1
        Me.ucAnalysisMain_TableLayoutPanel.SetColumn(btnNavigate, Me.ucAnalysisMain_TableLayoutPanel.ColumnCount - 1)

        Me.ucAnalysisMain_TableLayoutPanel.Controls.Add(btnGrind, 2, 0)
        btnNavigate.Visible = True
        btnNavigate.DropDownControl = mnuNav

        SetMainPageVisible(True)

        moInputsView.Dock = DockStyle.Fill
        moFixedResultsView.Dock = DockStyle.Fill
        moContinuousResultsView.Dock = DockStyle.Fill
        moGrindingView.Dock = DockStyle.Fill
        moHistogramView.Dock = DockStyle.Fill

        ' Every view is added to the same panel. Switching views only toggles their visibility, so
        ' each view keeps its state between switches.
        Me.pnlMain.Controls.Add(moInputsView)
        Me.pnlMain.Controls.Add(moFixedResultsView)
        Me.pnlMain.Controls.Add(moContinuousResultsView)
        Me.pnlMain.Controls.Add(moGrindingView)
        Me.pnlMain.Controls.Add(moHistogramView)

        moInputsView.Initialize(Nothing)

        ribbonTab.AllowMinimize = False
        ribbonTab.ShowCaptionButton = False
        ribbonTab.Visible = False
        ' The group starts hidden on the first ribbon page, and Show makes it visible.
        e.Pages(0).Groups.Add(ribbonTab)

        MyBase.Initialize(e)

        tbbStrategy.LargeGlyph = My.Resources.ribGrindingLocation32
        tbbStrategy.MenuDrawMode = MenuDrawMode.LargeImagesText
        tbbStrategy.RibbonStyle = Ribbon.RibbonItemStyles.Large
        ribbonTab.ItemLinks.Add(tbbStrategy)

        ' One Grind is added first and begins a group, followed by Default. These are the two
        ' links at indexes 0 and 1 that CloseUp keeps. Both go to the Apply handler, which reads
        ' the key that Popup writes into their Description.
        tbbStrategy.ItemLinks.Add(tbbStrategyOneGrind, True)
        tbbStrategy.ItemLinks.Add(tbbStrategyDefault)
        AddHandler tbbStrategyOneGrind.ItemClick, AddressOf StrategyItemApply_ItemClick
        AddHandler tbbStrategyDefault.ItemClick, AddressOf StrategyItemApply_ItemClick

        tbbLocations.Caption = My.Resources.Strings.Locations
        tbbLocations.LargeGlyph = My.Resources.ridGrindingLocation32
        tbbLocations.RibbonStyle = Ribbon.RibbonItemStyles.Large
        tbbLocationsEnable.Caption = My.Resources.Strings.GrindingLocationsEnable
        tbbLocationsDisable.Caption = My.Resources.Strings.GrindingLocationsDisable

        ribbonTab.ItemLinks.Add(tbbLocations)
        tbbLocations.ItemLinks.Add(tbbLocationsEnable)
        tbbLocations.ItemLinks.Add(tbbLocationsDisable)

    End Sub

    ''' <summary>
    ''' Switches to the view named by SelectedView2. Navigation is hidden during the switch, the
    ''' matching menu entry is marked, and result views load Item1 or Item2 data before the others
    ''' are hidden. SelectedView2 must match one of the cases, or loNewView is still Nothing when
    ''' Show is called.
    ''' </summary>
    Private Sub SetView()
        System.Diagnostics.Trace.WriteLine("ucSAMMain.SetView")

        SetNavigationVisible(False)

        Dim loNewView As IContentControl
        Select Case moAnalysis.SelectedView2
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults
                mnuNavFixedResults.Down = True
                moFixedResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                loNewView = moFixedResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsFixedInterval
                mnuNavSecondResultsFixedInterval.Down = True
                moFixedResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                loNewView = moFixedResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Grinding
                mnuNavGrinding.Down = True
                loNewView = moGrindingView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs
                mnuNavInputs.Down = True
                loNewView = moInputsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults
                mnuNavContinuousLongResults.Down = True
                moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1, eContinuousType.LongContinuous)
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousLong
                mnuNavSecondResultsContinuousLong.Down = True
                moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2, eContinuousType.LongContinuous)
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults
                mnuNavContinuousShortResults.Down = True
                moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1, eContinuousType.ShortContinuous)
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousShort
                mnuNavSecondResultsContinuousShort.Down = True
                moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2, eContinuousType.ShortContinuous)
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong
                mnuNavHistogramLong.Down = True
                moHistogramView.UpdateData(eContinuousType.LongContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramLong
                mnuNavSecondResultsHistogramLong.Down = True
                moHistogramView.UpdateData(eContinuousType.LongContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort
                mnuNavHistogramShort.Down = True
                moHistogramView.UpdateData(eContinuousType.ShortContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramShort
                mnuNavSecondResultsHistogramShort.Down = True
                moHistogramView.UpdateData(eContinuousType.ShortContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                loNewView = moHistogramView
        End Select

        SetNavigationVisible(True)

        For Each loView As IContentControl In Me.pnlMain.Controls
            If loView Is loNewView Then
            Else
                loView.Hide()
            End If
        Next
        loNewView.Show()

        'Update labeling
        lblAnalysis.Text = My.Resources.Strings.AnalysisSA & " - " & ViewType.ToString(moAnalysis.SelectedView2)
        ' For IRI analyses whose first selected profile's file holds other than exactly one
        ' profile, the label names the profile side. First-set views say left and second-set views
        ' say right. For example, HistogramShort on a two-profile file gets the left-profile
        ' suffix, while Inputs and Grinding get no suffix.
        If moAnalysis.RQIndex.GetValue = Analyses.RQ.RQIndexType.eRQType.IRI AndAlso moAnalysis.SelectedProfiles.Count Then
            If moAnalysis.SelectedProfiles(0).Expand(moAnalysis.FilesReadOnly).File.Profiles.Count <> 1 Then
                Select Case moAnalysis.SelectedView2
                    Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults, ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults, _
                            ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults, ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort, _
                            ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong
                        lblAnalysis.Text &= " - " & My.Resources.Strings.LeftProfile
                    Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousShort, ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramShort, _
                            ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousLong, ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramLong, _
                            ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsFixedInterval
                        lblAnalysis.Text &= " - " & My.Resources.Strings.RightProfile
                End Select
            End If
        End If

        Me.EnableControls()

    End Sub

    ''' <summary>
    ''' Makes the screen active and disables main ribbon items, looked up by name, that do not apply
    ''' to this analysis. Unlike SetView, it picks the view without reloading data or changing which
    ''' menu entries are marked.
    ''' </summary>
    Friend Overrides Sub Show(ByVal e As RibbonControl)
        Me.Enabled = True
        Me.Visible = True
        ribbonTab.Visible = True

        e.Items("tbbActions").Enabled = False
        e.Items("btnDeleteAll").Enabled = False
        e.Items("btnDeleteSelected").Enabled = False
        e.Items("barLocations").Enabled = False
        e.Items("tbbWizard").Enabled = False

        e.Items(ucAnalysis.NameAnalyze).Enabled = True

        Dim loNewView As IContentControl
        Select Case moAnalysis.SelectedView2
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults
                loNewView = moFixedResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsFixedInterval
                loNewView = moFixedResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Grinding
                loNewView = moGrindingView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs
                loNewView = moInputsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousLong
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousShort
                loNewView = moContinuousResultsView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramLong
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort
                loNewView = moHistogramView
            Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramShort
                loNewView = moHistogramView
        End Select

        For Each loView As IContentControl In Me.pnlMain.Controls
            If loView Is loNewView Then
            Else
                loView.Hide()
            End If
        Next
        loNewView.Show()
        EnableControls()
    End Sub

    ''' <summary>
    ''' Setting the WithEvents field to Nothing also stops StateChanged from reaching this control.
    ''' The result views and the grinding view drop their data, but the inputs view is left as it
    ''' is.
    ''' </summary>
    Friend Overrides Sub ClearData()
        Me.moAnalysis = Nothing
        MyBase.Analysis = Nothing
        moFixedResultsView.ClearData()
        moContinuousResultsView.ClearData()
        moHistogramView.ClearData()
        moGrindingView.ClearData()
    End Sub

    ''' <summary>
    ''' Takes the project's smoothness assurance analysis as the current one. On the first call, or
    ''' after ClearData, a full SetView builds the screen. Later calls only reload the result view
    ''' that is showing.
    ''' </summary>
    Friend Overrides Sub UpdateData()
        SetNavigationVisible(False)

        MyBase.Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.SmoothnessAssurance)
        If moAnalysis Is Nothing Then
            moAnalysis = Analysis
            SetView()
        Else
            moAnalysis = Analysis
            Select Case moAnalysis.SelectedView2
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults
                    moFixedResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsFixedInterval
                    moFixedResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults
                    moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1, eContinuousType.LongContinuous)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousLong
                    moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2, eContinuousType.LongContinuous)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults
                    moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item1, eContinuousType.ShortContinuous)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsContinuousShort
                    moContinuousResultsView.UpdateData(Common.Analyses.SAM.eSAMResultItemNumber.Item2, eContinuousType.ShortContinuous)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong
                    moHistogramView.UpdateData(eContinuousType.LongContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramLong
                    moHistogramView.UpdateData(eContinuousType.LongContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort
                    moHistogramView.UpdateData(eContinuousType.ShortContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item1)
                Case ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.SecondResultsHistogramShort
                    moHistogramView.UpdateData(eContinuousType.ShortContinuous, Common.Analyses.SAM.eSAMResultItemNumber.Item2)
                ' The Inputs and Grinding views fall through here, because both are refreshed
                ' unconditionally below.
                Case Else
            End Select
        End If
        moInputsView.UpdateData()
        moGrindingView.UpdateData()

        SetNavigationVisible(True)
    End Sub

    ''' <summary>
    ''' Captions come from the resource strings, so this runs again whenever the language changes.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()

        ribbonTab.Text = My.Resources.Strings.Analysis
        lblAnalysis.Text = My.Resources.Strings.AnalysisSA
        btnAnalyze.Text = My.Resources.Strings.Analyze
        btnNavigate.Text = My.Resources.Strings.Navigate
        btnGrind.Text = My.Resources.Strings.Grind

        tbbStrategy.Caption = My.Resources.Strings.GrindingStrategy
        tbbStrategyDefault.Caption = My.Resources.Strings.GrindingStrategyDefault
        tbbStrategyOneGrind.Caption = My.Resources.Strings.OneGrind
        tbbStrategyNew.Caption = My.Resources.Strings.NewGrindingStrategy

        mnuNavInputs.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Inputs)
        mnuNavGrinding.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.Grinding)
        mnuNavContinuousShortResults.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults)
        mnuNavContinuousLongResults.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults)
        mnuNavFixedResults.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults)
        mnuNavHistogramShort.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort)
        mnuNavHistogramLong.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong)

        ' Second-set entries reuse the first-set view names. The left and right difference is
        ' carried only by the captions of their parent groups, set just below.
        mnuNavSecondResultsContinuousShort.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousShortResults)
        mnuNavSecondResultsContinuousLong.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.ContinuousLongResults)
        mnuNavSecondResultsFixedInterval.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.FixedResults)
        mnuNavSecondResultsHistogramShort.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramShort)
        mnuNavSecondResultsHistogramLong.Caption = ZaldaTix.Common.Analyses.SAM.ViewType.ToString(ZaldaTix.Common.Analyses.SAM.ViewType.eViewType.HistogramLong)

        mnuNavFirstResults.Caption = My.Resources.Strings.LeftProfile
        mnuNavSecondResults.Caption = My.Resources.Strings.RightProfile

        moInputsView.UpdateLanguage()
        moContinuousResultsView.UpdateLanguage()
        moGrindingView.UpdateLanguage()
        moHistogramView.UpdateLanguage()

    End Sub

#End Region ' Private Functions

End Class

End Namespace

' A user control for the automated faulting analysis that hosts three child views (inputs, joints,
' results) docked in one panel and switched through navigation menu items. UpdateData loads the
' project's analysis, refreshes the children, enables the buttons and restores the stored view.
' The Analyze button starts a background worker that finds joints and/or analyzes while a progress
' dialog shows; the completion handler then refreshes the affected child and switches to its view.
' Initialize must run once before any view is shown, since it builds the ribbon group and adds the
' children. CanUpdate is cleared during programmatic view changes so the menu handlers do not
' re-enter SetView.
Imports DevExpress.XtraBars.Ribbon

Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Common.Analyses.AFM.Globals
Imports ZaldaTix.WinForms
Imports LORDATIX.UI.Win.Utils
Imports DevExpress.XtraBars

Imports My.Resources

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAFMMain
    Inherits IAnalysisControl

#Region " Enums "
    ''' <summary>
    ''' Tells the worker which job to run; the same value is passed back as the result so the
    ''' completion handler knows which path ran.
    ''' </summary>
    Private Enum eAnalysis
        None
        FindJointsAndAnalyze
        AnalyzeFaulting
    End Enum
#End Region

#Region " Declarations "
    ''' <summary>
    ''' Declared WithEvents so StateChanged is wired to this field; reassigning it in UpdateData or
    ''' setting it to Nothing in ClearData moves or drops the handler with it.
    ''' </summary>
    Private WithEvents moAnalysis As Analysis
    ''' <summary>
    ''' Created with the control but only docked into pnlMain by Initialize, so they stay invisible
    ''' until then.
    ''' </summary>
    Private moInputs As New ucAFMInputs
    Private moJoints As New ucAFMJoints
    Private moResults As New ucAFMResults
#End Region

#Region " Properties "
#End Region

#Region " Constructors and Destructor "
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region " Methods "
#Region " Analysis Methods "
    ''' <summary>
    ''' The event can arrive on a thread other than the UI thread, for example while the worker is
    ''' analyzing, so it re-posts itself with BeginInvoke and touches controls only on the UI
    ''' thread.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        If InvokeRequired = True Then
            BeginInvoke(New Action(AddressOf moAnalysis_StateChanged))
        Else
            EnableControls()
            SetView(moAnalysis.SelectedView.GetValue)
        End If
    End Sub
#End Region
#Region " Background Worker "
    ''' <summary>
    ''' Runs on the worker thread and must not touch controls. For FindJointsAndAnalyze, Analyze
    ''' runs only if FindJoints returned True. Echoing the argument as Result hands the mode to
    ''' RunWorkerCompleted.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        Select Case CType(e.Argument, eAnalysis)
            Case eAnalysis.FindJointsAndAnalyze
                If moAnalysis.FindJoints = True Then
                    moAnalysis.Analyze()
                End If
            Case eAnalysis.AnalyzeFaulting
                moAnalysis.Analyze()
        End Select

        e.Result = e.Argument
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Every path hides the progress dialog opened by btnAnalyze_Click.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        ' When DoWork threw, reading e.Result would raise again, so the handler returns before the
        ' Select.
        If e.Error IsNot Nothing Then
            ProgressDialog.HideDialog()
            ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If

        Select Case CType(e.Result, eAnalysis)
            Case eAnalysis.FindJointsAndAnalyze
                ' If joints were found but the analysis did not finish, the joints view is still
                ' shown instead of an error.
                If moAnalysis.JointsFound = True Then
                    moJoints.UpdateData()

                    If moAnalysis.Analyzed = True Then
                        moResults.UpdateData()

                        SetView(ViewType.eViewType.Results)
                        mnuNavResults.Down = True
                    Else
                        SetView(ViewType.eViewType.Joints)
                    End If
                    ProgressDialog.HideDialog()
                Else
                    ProgressDialog.HideDialog()
                    ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                End If
            Case eAnalysis.AnalyzeFaulting
                If moAnalysis.Analyzed = True Then
                    moResults.UpdateData()

                    SetView(ViewType.eViewType.Results)

                    ProgressDialog.HideDialog()
                Else
                    ProgressDialog.HideDialog()
                    ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                End If
        End Select
    End Sub
#End Region
#Region " Control Methods "
#Region " ucAnalysisPGMain Method "
    Private Sub ucAnalysisPGMain_TemplateSelected(ByVal template As String) Handles MyBase.TemplateSelected
        ' The template argument is not read; the analysis reloads using the project's unit info
        ' and then the whole control refreshes.
        moAnalysis.LoadFromTemplate(Application.Project.CreateUnitInfo)
        Me.UpdateData()
    End Sub
#End Region
#Region " btnAnalyze Methods "
    ''' <summary>
    ''' Chooses the job from the current state: with joints already found only the faulting analysis
    ''' is rerun, otherwise joints are found first. The dialog is opened after the worker starts and
    ''' is closed in RunWorkerCompleted.
    ''' </summary>
    Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If moAnalysis.JointsFound = True Then
            ZaldaTix.WinForms.Utils.AddTrace("ucAFMMain", System.Reflection.MethodInfo.GetCurrentMethod.Name, "Find Joints")

            moBackgroundWorker.RunWorkerAsync(eAnalysis.AnalyzeFaulting)
        Else
            ZaldaTix.WinForms.Utils.AddTrace("ucAFMMain", System.Reflection.MethodInfo.GetCurrentMethod.Name, "Analyze")

            moBackgroundWorker.RunWorkerAsync(eAnalysis.FindJointsAndAnalyze)
        End If
        ProgressDialog.ShowDialog(ParentForm, Strings.ZaldaTix, Strings.Analyze)
    End Sub
#End Region
#Region " mnuNavigation Methods "
    ''' <summary>
    ''' DownChanged also fires when SetView sets Down itself; the CanUpdate check stops that from
    ''' recursing into SetView.
    ''' </summary>
    Private Sub mnuNavInputs_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInputs.DownChanged
        If CanUpdate = True Then
            ZaldaTix.WinForms.Utils.AddTrace("ucAFMMain", mnuNavInputs.Name, mnuNavInputs.Down.ToString)
            SetView(ViewType.eViewType.Inputs)
        End If
    End Sub
    Private Sub mnuNavJoints_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavJoints.DownChanged
        If CanUpdate = True Then
            ZaldaTix.WinForms.Utils.AddTrace("ucAFMMain", mnuNavJoints.Name, mnuNavJoints.Down.ToString)

            SetView(ViewType.eViewType.Joints)
        End If
    End Sub
    Private Sub mnuNavResults_DownChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavResults.DownChanged
        If CanUpdate = True Then
            ZaldaTix.WinForms.Utils.AddTrace("ucAFMMain", mnuNavResults.Name, mnuNavResults.Down.ToString)
            SetView(ViewType.eViewType.Results)
        End If
    End Sub
#End Region
#End Region
#Region " General Methods "
    ''' <summary>
    ''' CanInit makes this run only once. The ribbon group is added to the owner's first page before
    ''' the base Initialize runs, and each child is docked and hidden until SetView shows one.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal owner As RibbonControl)
        If CanInit = False Then
            Me.UpdateLanguage()

            ProgressDialog = New frmStatus

            AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click

            btnView.Visible = True
            btnView.DropDownControl = mnuNav

            RibbonGroup.AllowMinimize = False
            RibbonGroup.ShowCaptionButton = False
            RibbonGroup.Visible = False

            owner.Pages(0).Groups.Add(RibbonGroup)

            Call MyBase.Initialize(owner)

            'Inputs
            moInputs.Initialize(owner)
            moInputs.Dock = System.Windows.Forms.DockStyle.Fill

            pnlMain.Controls.Add(moInputs)
            moInputs.Visible = False

            'Joints
            moJoints.Initialize(RibbonGroup)
            moJoints.Dock = System.Windows.Forms.DockStyle.Fill

            pnlMain.Controls.Add(moJoints)
            moJoints.Visible = False

            'Results
            moResults.Dock = System.Windows.Forms.DockStyle.Fill

            pnlMain.Controls.Add(moResults)
            moResults.Visible = False

            CanInit = True
        End If
    End Sub
#Region " Enable Controls "
    Private Sub EnableControls()
        If Me.Visible = True Then
            ' The ribbon item named by ucAnalysisPGMain.msName is only changed while this control
            ' is visible.
            RibbonGroup.Ribbon.Items(ucAnalysisPGMain.msName).Enabled = moAnalysis.Analyzed
        End If

        ' Analyze is enabled while work remains and the inputs validate; e.g. JointsFound True,
        ' Analyzed False, Validate True gives enabled, and a click then runs only AnalyzeFaulting.
        Me.btnAnalyze.Enabled = ((moAnalysis.JointsFound = False) OrElse (moAnalysis.Analyzed = False)) AndAlso (moAnalysis.Validate = True)
        ' Navigation is offered once either stage has output; each menu item requires its own
        ' stage.
        Me.btnView.Enabled = (moAnalysis.JointsFound = True) OrElse (moAnalysis.Analyzed = True)
        Me.mnuNavJoints.Enabled = (moAnalysis.JointsFound = True)
        Me.mnuNavResults.Enabled = (moAnalysis.Analyzed = True)

        UpdateValidation()
    End Sub
#End Region
    ''' <summary>
    ''' Hides the ribbon group together with the control so its buttons do not stay on the ribbon.
    ''' </summary>
    Friend Overrides Sub Hide()
        RibbonGroup.Visible = False

        Visible = False

        Enabled = False
    End Sub
    ''' <summary>
    ''' Canvas editing, creating and selecting modes are turned off while this view is active; zoom
    ''' and pan stay usable.
    ''' </summary>
    Friend Overrides Sub Show(ByVal owner As RibbonControl)
        Enabled = True

        RibbonGroup.Visible = True

        Visible = True

        owner.Items(ribbonCanvasModes).Enabled = False

        owner.Items(ribbonCreateMode).Enabled = False

        owner.Items(ribbonSelectMode).Enabled = False

        owner.Items(ribbonZoomMode).Enabled = True

        owner.Items(ribbonPanMode).Enabled = True

        owner.Items(ucAnalysisPGMain.msName).Enabled = moAnalysis.Analyzed
    End Sub
    ''' <summary>
    ''' After the profile selection changes, the faulting and joint results are cleared.
    ''' </summary>
    Friend Overrides Sub PerformAction(ByVal action As ZaldaTix.Common.eAction)
        Select Case action
            Case eAction.SelectAll
                moAnalysis.AddSelectionAll(Application.Project.Files)
                moAnalysis.ClearFaultingAnalysis()
                moAnalysis.ClearJointsAnalysis()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                moAnalysis.ClearFaultingAnalysis()
                moAnalysis.ClearJointsAnalysis()
        End Select
    End Sub
#Region " SetView Method "
    ''' <summary>
    ''' CanUpdate stays False until the end so that setting Down on the menu items does not
    ''' re-trigger the DownChanged handlers.
    ''' </summary>
    Private Sub SetView(ByVal view As ViewType.eViewType)
        CanUpdate = False

        ' The stored view is written only when it differs, so restoring the current view leaves it
        ' untouched.
        If moAnalysis.SelectedView.GetValue <> view Then
            moAnalysis.SelectedView.SetValue(view)
        End If

        Select Case view
            Case ViewType.eViewType.Inputs
                If mnuNavInputs.Down = False Then
                    mnuNavInputs.Down = True
                End If
                ' Only a hidden target is shown; the other two children are then hidden, so
                ' exactly one child is visible afterwards.
                If moInputs.Visible = False Then
                    moInputs.Show()

                    moJoints.Hide()
                    moResults.Hide()
                End If
            Case ViewType.eViewType.Joints
                If mnuNavJoints.Down = False Then
                    mnuNavJoints.Down = True
                End If
                If moJoints.Visible = False Then
                    moJoints.Show(RibbonGroup.Ribbon)

                    moResults.Hide()
                    moInputs.Hide()
                End If
            Case ViewType.eViewType.Results
                If mnuNavResults.Down = False Then
                    mnuNavResults.Down = True
                End If
                If moResults.Visible = False Then
                    moResults.Show()

                    moInputs.Hide()
                    moJoints.Hide()
                End If
        End Select

        ' The title is built from the stored view, which now equals the view argument.
        lblTitle.Text = Strings.AnalysisFaulting & ": " & moAnalysis.SelectedView.ToString

        CanUpdate = True
    End Sub
#End Region
    Friend Overrides Sub ClearData()
        ' Setting the WithEvents field to Nothing also detaches the StateChanged handler.
        moAnalysis = Nothing
        Analysis = Nothing
        moInputs.ClearData()
        moJoints.ClearData()
        moResults.ClearData()
    End Sub
    Friend Overrides Sub UpdateData()
        ' Analysis and moAnalysis are assigned first because EnableControls and SetView read
        ' moAnalysis. SetView sets CanUpdate back to True itself, and the final line confirms it.
        CanUpdate = False

        Analysis = Application.Project.Analyses(AnalysisType.eAnalysisType.AutomatedFaulting)
        moAnalysis = Analysis

        moInputs.UpdateData()
        moJoints.UpdateData()
        moResults.UpdateData()

        EnableControls()

        UpdateView()

        SetView(moAnalysis.SelectedView.GetValue)

        CanUpdate = True
    End Sub
    ''' <summary>
    ''' Refreshes the ribbon, the menu captions from the view names and then each child's text.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()

        'Ribbon
        btnAnalyze.Text = Strings.Analyze
        btnView.Text = Strings.Navigate

        'Nav
        mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)
        mnuNavJoints.Caption = ViewType.ToString(ViewType.eViewType.Joints)
        mnuNavResults.Caption = ViewType.ToString(ViewType.eViewType.Results)

        'Inputs
        moInputs.UpdateLanguage()

        'Joints
        moJoints.UpdateLanguage()

        'Results
        moResults.UpdateLanguage()
    End Sub
#End Region
#End Region
End Class
End Namespace

' Hosts three child views (inputs, grinding, results) in one content panel and shows whichever the
' analysis's selected view names, keeping buttons and the navigation menu in step with the
' analysis state. UpdateData fetches the OWL analysis from the workspace project, and that
' object's PropertyChanged and StateChanged events then drive view refreshes, using Invoke when
' they are raised off the UI thread. The Analyze and Grind buttons run their work on a background
' task behind a status window, then switch to Results on success or show a warning. Initialize
' must run before Show or SetView, because it puts the child views into the panel and the ribbon
' group onto the ribbon.
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports LORDATIX.UI.Win

Friend NotInheritable Class ucOWLMain
    Inherits IAnalysisControl

    ''' <summary>
    ''' Prefix for telemetry activity names, giving for example "ucOWLMain.btnAnalyze_Click".
    ''' </summary>
    Private Const csName As String = NameOf(ucOWLMain)

    ''' <summary>
    ''' The three child views are created once with the control and added to pnlContent in
    ''' Initialize; SetView shows one and hides the rest.
    ''' </summary>
    Private ReadOnly moFormInputs As New ucOWLInputs
    Private ReadOnly moFormGrinding As New OwlGrindingV
    Private ReadOnly moFormResults As New ucOWLResults
    ''' <summary>
    ''' WithEvents lets the Handles clauses follow whichever analysis is assigned: UpdateData moves
    ''' them to the project's current analysis and ClearData detaches them by assigning Nothing.
    ''' </summary>
    Private WithEvents moAnalysis As Common.Analyses.OWL.Analysis
    ''' <summary>
    ''' Created in code rather than the designer; Initialize sizes it like btnAnalyze and places it
    ''' in tblNavigation.
    ''' </summary>
    Private WithEvents btnGrind As New DevExpress.XtraEditors.SimpleButton
#Region " Initialization "

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

#Region " Analysis Events "

        ' Both handlers are Async Sub, so each click returns at its Await while the analysis work
        ' is still running.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler btnGrind.Click, AddressOf btnGrind_Click

#End Region
    End Sub
#End Region
#Region " Analysis Event Handlers "

    ''' <summary>
    ''' Each recognised property triggers a UI refresh, marshalled with Invoke when raised from
    ''' another thread, such as during the Task.Run in the button handlers; other property names are
    ''' ignored.
    ''' </summary>
    Private Sub moAnalysis_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles moAnalysis.PropertyChanged
        Select Case e.PropertyName
            Case "CanGrind"
                If InvokeRequired Then
                    Invoke(New Action(AddressOf EnableControls))
                Else
                    EnableControls()
                End If

            ' Results are refreshed before EnableControls so the button states are computed after
            ' the new data is in place.
            Case "Ground"
                If InvokeRequired Then
                    Invoke(New Action(AddressOf moFormResults.UpdateData))
                    Invoke(New Action(AddressOf EnableControls))
                Else
                    moFormResults.UpdateData()
                    EnableControls()
                End If

            ' When the analysis becomes unanalyzed, the view is forced back to Inputs, because
            ' EnableControls disables the Results and Grinding menu entries while Analyzed is
            ' false.
            Case "Analyzed"
                If InvokeRequired Then
                    If moAnalysis.Analyzed Then
                        Invoke(New Action(AddressOf moFormGrinding.UpdateData))
                        Invoke(New Action(AddressOf moFormResults.UpdateData))
                        Invoke(New Action(AddressOf EnableControls))
                    Else
                        ' SelectedView is changed before SetView runs, since SetView reads it to
                        ' choose the view to show.
                        If moAnalysis.SelectedView.GetValue <> Common.Analyses.OWL.OwlViewType.Inputs Then
                            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Inputs)
                            Invoke(New Action(AddressOf SetView))
                        End If
                    End If
                    Invoke(New Action(AddressOf EnableControls))
                Else
                    If moAnalysis.Analyzed Then
                        moFormGrinding.UpdateData()
                        moFormResults.UpdateData()
                    Else
                        If moAnalysis.SelectedView.GetValue <> Common.Analyses.OWL.OwlViewType.Inputs Then
                            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Inputs)
                            SetView()
                        End If
                    End If
                    EnableControls()
                End If
            Case "CanAnalyze"
                If InvokeRequired Then
                    Invoke(New Action(AddressOf EnableControls))
                Else
                    EnableControls()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' If the analysis is unanalyzed and not on Inputs, it switches to Inputs through SetView,
    ''' which calls EnableControls itself; otherwise it refreshes the data views when analyzed and
    ''' then the controls.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        If (Not moAnalysis.Analyzed) AndAlso moAnalysis.SelectedView.GetValue <> Common.Analyses.OWL.OwlViewType.Inputs Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Inputs)
            SetView()
        Else
            If moAnalysis.Analyzed Then
                moFormResults.UpdateData()
                moFormGrinding.UpdateData()
            End If
            EnableControls()
        End If
    End Sub
    ''' <summary>
    ''' Each navigation handler acts only while Ready is true, so clicks are ignored while SetView
    ''' or UpdateData is changing state.
    ''' </summary>
    Private Sub mnuNavigateContinousShortResults_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavResults.ItemClick
        If Ready Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Results)
            SetView()
        End If
    End Sub
    Private Sub mnuNavigateInputs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        If Ready Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Inputs)
            SetView()
        End If
    End Sub

    Private Sub mnuNavGrinding_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavGrinding.ItemClick
        If Ready Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Grinding)
            SetView()
        End If
    End Sub
#End Region

#Region " Subs "

    ''' <summary>
    ''' Keys not present in AnalysisTemplates are ignored; after a load, UpdateData fetches the
    ''' analysis again and redraws every view.
    ''' </summary>
    Private Sub TemplateSelectedHandler(ByVal asKey As String) Handles MyBase.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing

        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) Then
            moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Example: unanalyzed, valid inputs, Inputs view gives Analyze enabled, Grind disabled and
    ''' Navigate, Results and Grinding disabled; once analyzed, Analyze turns off and navigation
    ''' turns on.
    ''' </summary>
    Private Sub EnableControls()

        Dim lbGrindView As Boolean = moAnalysis.SelectedView.GetValue = Common.Analyses.OWL.OwlViewType.Grinding

        If Me.Visible Then
            ' The report item is updated only while this control is visible.
            moRibbonPageGroup.Ribbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
        End If

        ' Analyze needs all three conditions, so after a successful run it stays disabled until
        ' the analysis is reset to unanalyzed.
        btnAnalyze.Enabled = (Not moAnalysis.Analyzed AndAlso moAnalysis.Validate AndAlso moAnalysis.SelectedView.GetValue = Common.Analyses.OWL.OwlViewType.Inputs)
        If lbGrindView Then
            ' ValidateGrinding runs first so CanGrind reflects the current grinding inputs; it is
            ' called only on the Grinding view, and Grind is disabled everywhere else.
            moAnalysis.ValidateGrinding()
            btnGrind.Enabled = moAnalysis.CanGrind
        Else
            btnGrind.Enabled = False
        End If

        btnNavigate.Enabled = moAnalysis.Analyzed
        mnuNavResults.Enabled = moAnalysis.Analyzed
        mnuNavGrinding.Enabled = moAnalysis.Analyzed

        UpdateValidation()
    End Sub

#End Region

#Region " Form Functions "

    ''' <summary>
    ''' The ribbon group is added to the first ribbon page before MyBase.Initialize, and the
    ''' grinding view is initialized after it with that same group.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        UpdateLanguage()

        btnGrind.Height = btnAnalyze.Height
        btnGrind.Margin = btnAnalyze.Margin
        ' Example: with three columns the table grows to four, btnNavigate moves to index 3 and
        ' column 2 is free for btnGrind.
        tblNavigation.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        With tblNavigation
            .ColumnCount += 1
        End With
        tblNavigation.SetColumn(btnNavigate, tblNavigation.ColumnCount - 1)
        tblNavigation.Controls.Add(btnGrind, 2, 0)
        btnNavigate.Visible = True

        btnNavigate.DropDownControl = mnuNav

        moFormInputs.Dock = DockStyle.Fill
        moFormResults.Dock = DockStyle.Fill
        moFormGrinding.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormInputs)
        pnlContent.Controls.Add(moFormResults)
        pnlContent.Controls.Add(moFormGrinding)

        ' All child views start hidden; SetView decides which one appears.
        moFormInputs.Visible = False
        moFormResults.Visible = False
        moFormGrinding.Visible = False

        moFormInputs.Initialize(Nothing)

        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False

        ' Stays hidden until Show makes it visible.
        moRibbonPageGroup.Visible = False
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        MyBase.Initialize(aoRibbon)

        moFormGrinding.Initialize(moRibbonPageGroup)

    End Sub
    Public Overrides Sub Hide()
        moRibbonPageGroup.Visible = False
        Visible = False
        Enabled = False
    End Sub
    ''' <summary>
    ''' Disables five shared ribbon items, looked up by key, while this view is shown; Show does not
    ''' call SetView, so the current content view stays as it was.
    ''' </summary>
    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        Enabled = True
        Visible = True
        moRibbonPageGroup.Visible = True

        aoRibbon.Items.Item("btnLeft").Enabled = False
        aoRibbon.Items.Item("btnCenter").Enabled = False
        aoRibbon.Items.Item("btnRight").Enabled = False
        aoRibbon.Items.Item("btnAll").Enabled = False
        aoRibbon.Items.Item("btnClear").Enabled = False

        EnableControls()

    End Sub

    Private Sub SetView()

        Dim loFormToShow As IContentControl = Nothing
        ' Ready is false while the menu Down states change, so the Ready-guarded menu handlers
        ' ignore any click raised meanwhile.
        Ready = False
        Select Case moAnalysis.SelectedView.GetValue
            Case Common.Analyses.OWL.OwlViewType.Results
                mnuNavResults.Down = True
                loFormToShow = moFormResults
            Case Common.Analyses.OWL.OwlViewType.Grinding
                mnuNavGrinding.Down = True
                loFormToShow = moFormGrinding
            Case Common.Analyses.OWL.OwlViewType.Inputs
                mnuNavInputs.Down = True
                loFormToShow = moFormInputs
        End Select
        Ready = True

        ' Every control in pnlContent is treated as an IContentControl; all except the chosen view
        ' are hidden.
        For Each loControl As IContentControl In pnlContent.Controls
            If loControl IsNot loFormToShow Then loControl.Hide()
        Next

        ' SelectedView must hold one of the three view values for there to be a form to show here.
        loFormToShow.Show()
        lblTitle.Text = Languages.Strings.AnalysisOWL & ": " & moAnalysis.SelectedView.ToString
        EnableControls()
    End Sub
    ''' <summary>
    ''' After this, the analysis-based methods need UpdateData to assign an analysis again.
    ''' </summary>
    Public Overrides Sub ClearData()
        moAnalysis = Nothing
        IAnalysis = Nothing
        moFormInputs.ClearData()
        moFormResults.ClearData()
        moFormGrinding.ClearData()
    End Sub
    ''' <summary>
    ''' SetView already sets Ready back to True, so Ready is true while the child views refresh.
    ''' </summary>
    Public Overrides Sub UpdateData()

        Ready = False
        ' The analysis is looked up by type each time; DirectCast throws if that entry is not an
        ' OWL Analysis.
        IAnalysis = Workspace.Project.Analyses.Item(Common.eAnalysisType.OWL)
        moAnalysis = DirectCast(IAnalysis, Common.Analyses.OWL.Analysis)

        SetView()
        moFormInputs.UpdateData()
        moFormResults.UpdateData()
        moFormGrinding.UpdateData()

        Ready = True

    End Sub
    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()

        moRibbonPageGroup.Text = Languages.Strings.Analysis

        ' Before any analysis is loaded, the title has no view name.
        If moAnalysis Is Nothing Then
            lblTitle.Text = Languages.Strings.AnalysisOWL
        Else
            lblTitle.Text = Languages.Strings.AnalysisOWL & ": " & moAnalysis.SelectedView.ToString
        End If
        btnAnalyze.Text = Languages.Strings.Analyze
        btnNavigate.Text = Languages.Strings.Navigate
        btnGrind.Text = Languages.Strings.Grind

        mnuNavInputs.Caption = Common.Analyses.OWL.ViewType.ToString(Common.Analyses.OWL.OwlViewType.Inputs)
        mnuNavResults.Caption = Common.Analyses.OWL.ViewType.ToString(Common.Analyses.OWL.OwlViewType.Results)
        mnuNavGrinding.Caption = Common.Analyses.OWL.ViewType.ToString(Common.Analyses.OWL.OwlViewType.Grinding)

        moFormInputs.UpdateLanguage()
        moFormResults.UpdateLanguage()
        moFormGrinding.UpdateLanguage()
    End Sub

#End Region


    ''' <summary>
    ''' Shows a status window, runs AnalyzeBeforeGrinding on a background thread and switches to
    ''' Results if it returns True; otherwise it shows a warning.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        ' Nothing for a Boolean is False, so a run that throws leaves the failure path.
        Dim lbCanGrind As Boolean = Nothing
        Dim loStatusVM As Wpf.StatusVM = Nothing
        Dim loStatusWin As Object = Nothing

        loStatusVM = New Wpf.StatusVM
        loStatusVM.Message = Languages.Strings.Analyze
        loStatusWin = Wpf.WpfHost.CreateStatusWindow(loStatusVM, ParentForm)
        loStatusWin.Show()

        Using loActivity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(btnAnalyze_Click)}")
            Try
                ' The work runs on the thread pool, so analysis events raised during it reach
                ' moAnalysis_PropertyChanged off the UI thread.
                lbCanGrind = Await Threading.Tasks.Task.Run(Function() moAnalysis.AnalyzeBeforeGrinding())
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using

        If lbCanGrind Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Results)
            SetView()
            loStatusWin.Hide()
        Else
            ' The status window is hidden before the message box so the warning is not shown
            ' behind it.
            loStatusWin.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as Analyze but runs Grind with the project files, and the call is not
    ''' wrapped in Try.
    ''' </summary>
    Private Async Sub btnGrind_Click(sender As Object, e As EventArgs)

        Dim lbGrind As Boolean = Nothing

        Dim loStatusVM As Wpf.StatusVM = Nothing
        Dim loStatusWin As Object = Nothing

        loStatusVM = New Wpf.StatusVM With {.Message = Languages.Strings.Grinding}
        loStatusWin = Wpf.WpfHost.CreateStatusWindow(loStatusVM, ParentForm)
        loStatusWin.Show()

        Using loActivity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(btnGrind_Click)}")
            lbGrind = Await Threading.Tasks.Task.Run(Function() moAnalysis.Grind(Workspace.Project.Files))
        End Using

        If lbGrind Then
            moAnalysis.SelectedView.SetValue(Common.Analyses.OWL.OwlViewType.Results)
            SetView()
            loStatusWin.Hide()
        Else
            loStatusWin.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

End Class

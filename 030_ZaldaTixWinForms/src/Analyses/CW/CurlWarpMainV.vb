' Hosts the inputs, gradients and ride quality views in one content panel, showing only the one
' that matches the view model's selected content. Pressing a check item in the navigation popup
' runs a view model command. The resulting SelectedContent change returns through PropertyChanged
' to SetView, which updates the panel and the pressed item. Assigning ViewModel rewires its events
' and refreshes everything through UpdateData. Initialize adds the child views to the panel, and
' analysis runs the view model's command on a worker thread behind a status window.
Imports System.ComponentModel
Imports LORDATIX.UI.Win
Imports System.Windows

Namespace Analyses.CW
Partial Friend NotInheritable Class CurlWarpMainV
    Inherits IAnalysisControl

    ''' <summary>
    ''' Owns the navigation popup and its items. It is bound to this control through Form in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly Property BarManager As DevExpress.XtraBars.BarManager
    Private ReadOnly Property NavigationMenu As DevExpress.XtraBars.PopupMenu
    Private ReadOnly Property NavItemInputs As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly Property NavItemGradients As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly Property NavItemRideQuality As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' The child views are created once and then reused. Only their view models are swapped, never
    ''' the controls.
    ''' </summary>
    Private ReadOnly Property InputsView As CurlWarpInputsV
    Private ReadOnly Property GradientsView As PseudeoGradientsV
    Private ReadOnly Property RideQualityView As RideQualityComparisonV

    Private _viewModel As CurlWarpMainVM
    Public Property ViewModel As CurlWarpMainVM
        Get
            Return _viewModel
        End Get
        Set(value As CurlWarpMainVM)
            ' Assigning the same instance again skips the rewiring and the refresh. The old
            ' model's handlers are removed first so it can no longer drive this control.
            If _viewModel IsNot value Then
                If _viewModel IsNot Nothing Then
                    RemoveHandler _viewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
                    RemoveHandler _viewModel.AnalyzeCommand.CanExecuteChanged, AddressOf AnalyzeCommand_CanExecuteChanged
                    RemoveHandler _viewModel.Validated, AddressOf ViewModel_Validated
                End If
                _viewModel = value
                ' Only the inputs view is cleared here. The other views keep their models until
                ' ClearData clears them. UpdateData and EnableControls are skipped because both
                ' read ViewModel.
                If value Is Nothing Then
                    InputsView.ViewModel = Nothing
                    Return
                End If
                InputsView.ViewModel = value.InputsVM
                AddHandler _viewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
                AddHandler _viewModel.AnalyzeCommand.CanExecuteChanged, AddressOf AnalyzeCommand_CanExecuteChanged
                AddHandler _viewModel.Validated, AddressOf ViewModel_Validated
                ' Refreshes the view from the new model before setting the button states.
                UpdateData()
                EnableControls()
            End If
        End Set
    End Property

    Private Sub NavItemInputs_DownChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' DownChanged fires for both presses and releases. Checking Down ignores the release of
        ' the item being unpressed, so only the newly pressed item runs its command.
        If e.Item Is NavItemInputs AndAlso NavItemInputs.Down Then ViewModel.SelectNavInputsCommand.Execute(Nothing)
    End Sub

    Private Sub NavItemGradients_DownChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        If e.Item Is NavItemGradients AndAlso NavItemGradients.Down Then ViewModel.SelectNavGradientsCommand.Execute(Nothing)
    End Sub

    Private Sub NavItemRideQuality_DownChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        If e.Item Is NavItemRideQuality AndAlso NavItemRideQuality.Down Then ViewModel.SelectNavRideQualityCommand.Execute(Nothing)
    End Sub

    ''' <summary>
    ''' Navigation relies on this handler. A navigation command changes SelectedContent, and that
    ''' change reaches SetView only through here.
    ''' </summary>
    Private Sub ViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case NameOf(ViewModel.HasResults)
                btnNavigate.Enabled = ViewModel.HasResults
            Case NameOf(CurlWarpMainVM.SelectedContent)
                SetView()
            Case NameOf(CurlWarpMainVM.Title)
                lblTitle.Text = ViewModel.Title
        End Select
    End Sub

    Private Sub ViewModel_Validated(sender As Object, e As EventArgs)
        EnableControls()
    End Sub

    Private Sub AnalyzeCommand_CanExecuteChanged(sender As Object, e As EventArgs)
        ' Re-queries the command whenever it reports that its executability changed.
        btnAnalyze.Enabled = ViewModel.AnalyzeCommand.CanExecute(Nothing)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The three items share GroupIndex 1 with Check style, so they act as a radio group inside
        ' the popup. The Id values 0, 1 and 2 tell them apart within the BarManager.
        _BarManager = New DevExpress.XtraBars.BarManager() With {.Form = Me}
        _NavigationMenu = New DevExpress.XtraBars.PopupMenu(BarManager)
        _NavItemInputs = New DevExpress.XtraBars.BarButtonItem() With {.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check, .GroupIndex = 1, .Id = 0}
        NavigationMenu.AddItem(NavItemInputs)
        _NavItemGradients = New DevExpress.XtraBars.BarButtonItem() With {.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check, .GroupIndex = 1, .Id = 1}
        NavigationMenu.AddItem(NavItemGradients)
        _NavItemRideQuality = New DevExpress.XtraBars.BarButtonItem() With {.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check, .GroupIndex = 1, .Id = 2}
        NavigationMenu.AddItem(NavItemRideQuality)

        _InputsView = New CurlWarpInputsV() With {.Dock = DockStyle.Fill}

        _GradientsView = New PseudeoGradientsV() With {.Dock = DockStyle.Fill}
        _RideQualityView = New RideQualityComparisonV() With {.Dock = DockStyle.Fill}

        btnNavigate.Visible = True
        btnNavigate.DropDownControl = NavigationMenu

        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler NavItemInputs.DownChanged, AddressOf NavItemInputs_DownChanged
        AddHandler NavItemGradients.DownChanged, AddressOf NavItemGradients_DownChanged
        AddHandler NavItemRideQuality.DownChanged, AddressOf NavItemRideQuality_DownChanged
    End Sub

    ''' <summary>
    ''' The child views are cleared before ViewModel is set to Nothing, which unhooks this control
    ''' from the old model.
    ''' </summary>
    Public Overrides Sub ClearData()
        MyBase.ClearData()
        InputsView.ClearData()
        GradientsView.ViewModel = Nothing
        RideQualityView.ViewModel = Nothing
        ViewModel = Nothing
    End Sub

    ''' <summary>
    ''' Disabling the control as well as hiding its ribbon group stops it from reacting while
    ''' another analysis is active.
    ''' </summary>
    Public Overrides Sub Hide()
        MyBase.Hide()
        moRibbonPageGroup.Visible = False
        Enabled = False
    End Sub

    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' The Initialized guard means the ribbon group and child views are added once; later calls
        ' do nothing. Each child view starts hidden until SetView picks one.
        If Not Initialized Then
            moRibbonPageGroup.AllowMinimize = False
            moRibbonPageGroup.ShowCaptionButton = False
            moRibbonPageGroup.Visible = False
            aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)
            MyBase.Initialize(aoRibbon)

            InputsView.Initialize(aoRibbon)
            pnlContent.Controls.Add(InputsView)
            InputsView.Visible = False

            pnlContent.Controls.Add(GradientsView)
            GradientsView.Visible = False

            pnlContent.Controls.Add(RideQualityView)
            RideQualityView.Visible = False

            Initialized = True
        End If
    End Sub

    ''' <summary>
    ''' After a selection command, the inputs view is refreshed so its profile list shows the new
    ''' selection. Other actions are ignored.
    ''' </summary>
    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                ViewModel.SelectAllProfilesCommand.Execute(Nothing)
                InputsView.UpdateData()
            Case eAction.ClearSelection
                ViewModel.ClearSelectedProfilesCommand.Execute(Nothing)
                InputsView.UpdateData()
        End Select
    End Sub

    ''' <summary>
    ''' Adjusts the shared ribbon for this analysis: alignment buttons off, select all and clear on,
    ''' report only when results exist. ViewModel must be set before this is called.
    ''' </summary>
    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Enabled = True
        moRibbonPageGroup.Visible = True
        aoRibbon.Items("btnLeft").Enabled = False
        aoRibbon.Items("btnCenter").Enabled = False
        aoRibbon.Items("btnRight").Enabled = False
        aoRibbon.Items("btnAll").Enabled = True
        aoRibbon.Items("btnClear").Enabled = True
        aoRibbon.Items("tbbReport").Enabled = ViewModel.HasResults
        Visible = True
    End Sub

    ''' <summary>
    ''' Refresh runs first so that the title, model, child view models and labels below are read
    ''' from updated state.
    ''' </summary>
    Public Overrides Sub UpdateData()
        UpdateLanguage()
        ViewModel.Refresh()
        lblTitle.Text = ViewModel.Title
        ' Exposes the current model to the base class.
        IAnalysis = ViewModel.Model

        InputsView.UpdateData()
        GradientsView.ViewModel = ViewModel.GradientsVM
        RideQualityView.ViewModel = ViewModel.RideQualityVM
        SetView()

        ' The same enablement checks as EnableControls are repeated here, minus the report button.
        UpdateValidation()
        btnAnalyze.Enabled = ViewModel.AnalyzeCommand.CanExecute(Nothing)
        btnNavigate.Enabled = ViewModel.HasResults
        btnAnalyze.Text = ViewModel.AnalyzeLabel
        btnNavigate.Text = ViewModel.NavigateLabel
        NavItemInputs.Caption = Languages.Strings.Inputs
        ' Unlike the inputs caption, these two captions are fixed text and not localized.
        NavItemGradients.Caption = "PSG"
        NavItemRideQuality.Caption = "Ride Quality"
        InputsView.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Matches the exact runtime type of SelectedContent, so a subclass or any other type matches
    ''' no case and leaves the current view shown. SelectedContent must not be Nothing, because
    ''' GetType is called on it.
    ''' </summary>
    Private Sub SetView()
        Select Case ViewModel.SelectedContent.GetType
            Case GetType(CurlWarpInputsVM)
                NavItemInputs.Down = True
                NavItemGradients.Down = False
                NavItemRideQuality.Down = False

                GradientsView.Visible = False
                InputsView.Visible = True
                RideQualityView.Visible = False
            Case GetType(GradientsVM)
                NavItemInputs.Down = False
                NavItemGradients.Down = True
                NavItemRideQuality.Down = False

                InputsView.Visible = False
                GradientsView.Visible = True
                RideQualityView.Visible = False
            Case GetType(RideQualityVM)
                NavItemInputs.Down = False
                NavItemGradients.Down = False
                NavItemRideQuality.Down = True

                InputsView.Visible = False
                GradientsView.Visible = False
                RideQualityView.Visible = True
        End Select
    End Sub

    Private Sub EnableControls()
        ' The shared report button is touched only while this control is visible, so a hidden
        ' analysis cannot change it for the active one.
        If Visible Then moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = ViewModel.HasResults
        UpdateValidation()
        btnAnalyze.Enabled = ViewModel.AnalyzeCommand.CanExecute(Nothing)
        btnNavigate.Enabled = ViewModel.HasResults
    End Sub

    ''' <summary>
    ''' This is an Async Sub because it is an event handler. The status window stays open until the
    ''' command finishes.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        Dim statusViewModel As New Wpf.StatusVM() With {.Message = Languages.Strings.Analyze}
        Dim statusView = Wpf.WpfHost.CreateStatusWindow(statusViewModel, ParentForm)
        statusView.Show()

        ' The activity spans only the analysis call, because it is disposed right after the
        ' awaited command completes.
        Using activity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(CurlWarpMainV)}.{NameOf(btnAnalyze_Click)}")

            ' Running the command on the thread pool keeps the UI responsive. The Await resumes on
            ' the UI thread, so the control updates below are safe to make there.
            Await Task.Run(Sub() ViewModel.AnalyzeCommand.Execute(Nothing))

        End Using

        ' Rebinds the result views to whatever GradientsVM and RideQualityVM hold after the run.
        GradientsView.ViewModel = ViewModel.GradientsVM
        RideQualityView.ViewModel = ViewModel.RideQualityVM
        EnableControls()
        statusView.Hide()

        ' If the analyze command can still execute after the run, the run is treated as failed and
        ' a warning is shown.
        If ViewModel.AnalyzeCommand.CanExecute(Nothing) Then
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
End Namespace

Imports System.ComponentModel
Imports LORDATIX.UI.Win

Namespace Analyses.Screener
''' <summary>
''' Main view of the screener: the inputs and the results views under one analysis screen, as
''' CurlWarpMainV joins curl and warp.
''' </summary>
Partial Friend NotInheritable Class MainV
    Inherits IAnalysisControl

    Private ReadOnly Property BarManager As DevExpress.XtraBars.BarManager
    Private ReadOnly Property NavigationMenu As DevExpress.XtraBars.PopupMenu
    Private ReadOnly Property NavItemInputs As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly Property NavItemResults As DevExpress.XtraBars.BarButtonItem

    Private ReadOnly Property InputsView As InputsV
    Private ReadOnly Property ResultsView As ResultsV

    ''' <summary>
    ''' The ribbon given to Show; the screener has no templates, so no ribbon group of its own.
    ''' </summary>
    Private moRibbon As DevExpress.XtraBars.Ribbon.RibbonControl
    ''' <summary>
    ''' True while the results view is the one shown.
    ''' </summary>
    Private mbShowResults As Boolean

    Private _viewModel As MainVM
    Public Property ViewModel As MainVM
        Get
            Return _viewModel
        End Get
        Set(value As MainVM)
            If _viewModel IsNot value Then
                If _viewModel IsNot Nothing Then
                    RemoveHandler _viewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
                    RemoveHandler _viewModel.Validated, AddressOf ViewModel_Validated
                End If
                _viewModel = value
                ' Nothing clears the child views and returns early, because UpdateData and
                ' EnableControls read ViewModel.
                If value Is Nothing Then
                    InputsView.ViewModel = Nothing
                    ResultsView.DataContext = Nothing
                    Return
                End If
                InputsView.ViewModel = value.InputsVM
                ResultsView.DataContext = value.ResultsVM
                AddHandler _viewModel.PropertyChanged, AddressOf ViewModel_PropertyChanged
                AddHandler _viewModel.Validated, AddressOf ViewModel_Validated
                UpdateData()
                EnableControls()
            End If
        End Set
    End Property

    Private Sub NavItemInputs_DownChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' DownChanged fires on both check and uncheck; only the item that became Down switches.
        If Ready AndAlso NavItemInputs.Down Then SetView(False)
    End Sub

    Private Sub NavItemResults_DownChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        If Ready AndAlso NavItemResults.Down Then SetView(True)
    End Sub

    Private Sub ViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = NameOf(MainVM.Title) Then lblTitle.Text = ViewModel.Title
    End Sub

    ''' <summary>
    ''' The model validates again whenever its selections or files change, which may be off the UI
    ''' thread.
    ''' </summary>
    Private Sub ViewModel_Validated(sender As Object, e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf EnableControls))
        Else
            EnableControls()
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The popup menu needs this BarManager, so the manager is created first. GroupIndex 1 makes
        ' the two check items exclusive.
        _BarManager = New DevExpress.XtraBars.BarManager() With {.Form = Me}
        _NavigationMenu = New DevExpress.XtraBars.PopupMenu(BarManager)
        _NavItemInputs = New DevExpress.XtraBars.BarButtonItem() With {.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check, .GroupIndex = 1, .Id = 0}
        NavigationMenu.AddItem(NavItemInputs)
        _NavItemResults = New DevExpress.XtraBars.BarButtonItem() With {.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check, .GroupIndex = 1, .Id = 1}
        NavigationMenu.AddItem(NavItemResults)

        _InputsView = New InputsV() With {.Dock = DockStyle.Fill}
        _ResultsView = New ResultsV() With {.Dock = DockStyle.Fill}

        btnNavigate.Visible = True
        btnNavigate.DropDownControl = NavigationMenu

        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler NavItemInputs.DownChanged, AddressOf NavItemInputs_DownChanged
        AddHandler NavItemResults.DownChanged, AddressOf NavItemResults_DownChanged
    End Sub

    Public Overrides Sub ClearData()
        MyBase.ClearData()
        InputsView.ClearData()
        ResultsView.ClearData()
        ' Setting Nothing unhooks the handlers and skips UpdateData.
        ViewModel = Nothing
    End Sub

    Public Overrides Sub Hide()
        MyBase.Hide()
        Enabled = False
    End Sub

    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' The screener keeps no template key, so the templates menu of the base is not added.
        If Not Initialized Then
            InputsView.Initialize(aoRibbon)
            pnlContent.Controls.Add(InputsView)
            pnlContent.Controls.Add(ResultsView)
            ResultsView.Visible = False
            Initialized = True
        End If
    End Sub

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

    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        moRibbon = aoRibbon
        Enabled = True
        ' Left, center and right are disabled. All and Clear stay enabled because PerformAction
        ' handles SelectAllProfiles and ClearSelectedProfiles.
        aoRibbon.Items("btnLeft").Enabled = False
        aoRibbon.Items("btnCenter").Enabled = False
        aoRibbon.Items("btnRight").Enabled = False
        aoRibbon.Items("btnAll").Enabled = True
        aoRibbon.Items("btnClear").Enabled = True
        aoRibbon.Items("tbbReport").Enabled = ViewModel.HasResults
        Visible = True
    End Sub

    Public Overrides Sub UpdateData()
        UpdateLanguage()
        ViewModel.Refresh()
        lblTitle.Text = ViewModel.Title
        IAnalysis = ViewModel.Model

        InputsView.UpdateData()
        ResultsView.UpdateData()
        SetView(mbShowResults)

        btnAnalyze.Text = ViewModel.AnalyzeLabel
        btnNavigate.Text = ViewModel.NavigateLabel
        NavItemInputs.Caption = Languages.Strings.Inputs
        NavItemResults.Caption = Languages.Strings.Results
        EnableControls()
    End Sub

    ''' <summary>
    ''' Shows the results view, or the inputs view; the results view only while there are results.
    ''' </summary>
    Private Sub SetView(ByVal abResults As Boolean)
        abResults = abResults AndAlso ViewModel.HasResults
        mbShowResults = abResults
        Ready = False
        NavItemInputs.Down = Not abResults
        NavItemResults.Down = abResults
        Ready = True
        InputsView.Visible = Not abResults
        ResultsView.Visible = abResults
    End Sub

    Private Sub EnableControls()
        ' Results are cleared when a selected file changes, so the results view gives way to the
        ' inputs.
        If ViewModel Is Nothing Then Exit Sub
        If mbShowResults AndAlso Not ViewModel.HasResults Then SetView(False)
        ' The ribbon item is changed only while this screen is visible. Show sets tbbReport again
        ' when the screen is displayed.
        If Visible AndAlso moRibbon IsNot Nothing Then moRibbon.Items("tbbReport").Enabled = ViewModel.HasResults
        UpdateValidation()
        btnAnalyze.Enabled = ViewModel.AnalyzeCommand.CanExecute(Nothing)
        btnNavigate.Enabled = ViewModel.HasResults
    End Sub

    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        Dim statusViewModel As New Wpf.StatusVM() With {.Message = Languages.Strings.Analyze}
        Dim statusView = Wpf.WpfHost.CreateStatusWindow(statusViewModel, ParentForm)
        statusView.Show()

        Using activity = Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(MainV)}.{NameOf(btnAnalyze_Click)}")

            ' Runs the analysis on a thread-pool thread so the form stays responsive. The code
            ' after the Await resumes on the UI thread, so it can touch controls.
            Await Task.Run(Sub() ViewModel.AnalyzeCommand.Execute(Nothing))

        End Using

        ResultsView.UpdateData()
        SetView(True)
        EnableControls()
        statusView.Hide()

        ' The analysis counts as failed when the analyze command can still run once it has
        ' finished; the message shows only after the status window is hidden.
        If ViewModel.AnalyzeCommand.CanExecute(Nothing) Then
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
End Namespace

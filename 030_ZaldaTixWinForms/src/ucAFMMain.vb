' Hosts the automated faulting analysis panel: it adds a ribbon group with analyze and navigate
' buttons and swaps two child panels, inputs and results, inside pnlContent. UpdateData fetches
' the analysis from the workspace project, refreshes both children and restores the view stored on
' the analysis. The analysis's StateChanged event re-enables controls and reapplies that view. The
' Ready flag mutes the navigation menu handlers while SetView itself toggles those menu items.
' Analyze runs off the UI thread and, on success, switches to the results view.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports System.Windows.Forms
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Friend NotInheritable Class ucAFMMain
    Inherits IAnalysisControl

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region ' Constructors

#Region "Members"

    ''' <summary>
    ''' Declared WithEvents, so each assignment in UpdateData rebinds the StateChanged handler to
    ''' the new object, and setting it to Nothing in ClearData detaches it.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis
    ''' <summary>
    ''' Both child panels live as long as this control; later calls only change their data and
    ''' visibility.
    ''' </summary>
    Private ReadOnly moFormInputs As New ucAFMInputs
    Private ReadOnly moFormResults As New ucAFMResults

#End Region ' Members

#Region "Methods"

    ''' <summary>
    ''' StateChanged may arrive on a non-UI thread (the analysis runs under Task.Run), so
    ''' EnableControls and SetView are marshalled to the UI thread when needed.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        If InvokeRequired Then
            ' BeginInvoke queues the call and returns at once, so the thread raising the event
            ' does not wait for the UI.
            BeginInvoke(New Action(AddressOf moAnalysis_StateChanged))
        Else
            EnableControls()
            SetView(moAnalysis.SelectedView.GetValue)
        End If
    End Sub

    Private Sub mnuNavInputs_DownChanged(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
    Handles mnuNavInputs.DownChanged
        ' SetView sets Down on these items, which raises DownChanged; without this guard the
        ' handler would re-enter SetView.
        If Ready = False Then Return
        SetView(ViewType.eViewType.Inputs)
    End Sub

    Private Sub mnuNavResults_DownChanged(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
    Handles mnuNavResults.DownChanged
        If Ready = False Then Return
        SetView(ViewType.eViewType.Results)
    End Sub

    Private Sub TemplateSelectedHandler(ByVal asKey As String) Handles MyBase.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing
        ' An unknown key is ignored without any message.
        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) = True Then
            ' The template is applied with the project's unit info, then UpdateData reloads the
            ' analysis and both panels.
            Me.moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            Me.UpdateData()
        End If
    End Sub

    Public Overrides Sub Initialize(ByVal aoRibbon As RibbonControl)
        ' The Initialized flag makes repeated calls do nothing, so the group and panels are added
        ' only once.
        If Not Initialized Then
            UpdateLanguage()
            AddHandler btnAnalyze.Click, AddressOf Me.btnAnalyze_Click
            btnNavigate.Visible = True
            btnNavigate.DropDownControl = mnuNav
            moRibbonPageGroup.AllowMinimize = False
            moRibbonPageGroup.ShowCaptionButton = False
            ' The group stays hidden until Show makes this control the active one.
            moRibbonPageGroup.Visible = False
            aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)
            MyBase.Initialize(aoRibbon)
            moFormInputs.Initialize(aoRibbon)
            moFormInputs.Dock = DockStyle.Fill
            pnlContent.Controls.Add(moFormInputs)
            moFormInputs.Visible = False
            moFormResults.Dock = DockStyle.Fill
            pnlContent.Controls.Add(moFormResults)
            moFormResults.Visible = False

            Initialized = True
        End If
    End Sub

    Private Sub EnableControls()
        If Visible Then
            ' The report button is changed only while this panel is visible, so a hidden panel
            ' leaves that ribbon item alone.
            moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = moAnalysis.Analyzed
        End If
        ' Analyze is enabled only when the analysis is not yet analyzed and its inputs validate.
        btnAnalyze.Enabled = (moAnalysis.Analyzed = False) AndAlso moAnalysis.Validate
        btnNavigate.Enabled = moAnalysis.Analyzed
        mnuNavResults.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub

    Public Overrides Sub Hide()
        moRibbonPageGroup.Visible = False
        Visible = False
        Enabled = False
    End Sub

    Public Overrides Sub Show(ByVal aoRibbon As RibbonControl)
        Enabled = True
        moRibbonPageGroup.Visible = True
        Visible = True
        ' Left, center and right are disabled here, while select all and clear stay enabled for
        ' this analysis.
        aoRibbon.Items.Item("btnLeft").Enabled = False
        aoRibbon.Items.Item("btnCenter").Enabled = False
        aoRibbon.Items.Item("btnRight").Enabled = False
        aoRibbon.Items.Item("btnAll").Enabled = True
        aoRibbon.Items.Item("btnClear").Enabled = True
        aoRibbon.Items.Item("tbbReport").Enabled = moAnalysis.Analyzed
    End Sub

    Public Overrides Sub PerformAction(ByVal aiAction As eAction)
        ' After either change to the selection, ClearFaultingAnalysis runs and only the inputs
        ' panel is refreshed; other actions do nothing.
        Select Case aiAction
            Case eAction.SelectAll
                moAnalysis.AddSelectionAll(Workspace.Project.Files)
                moAnalysis.ClearFaultingAnalysis()
                moFormInputs.UpdateData()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                moAnalysis.ClearFaultingAnalysis()
                moFormInputs.UpdateData()
        End Select
    End Sub


    Private Sub SetView(ByVal aiView As ViewType.eViewType)
        ' Ready stays False until the end, so menu events raised below are ignored.
        Ready = False
        ' The stored view is written only when it differs from the requested one.
        If moAnalysis.SelectedView.GetValue <> aiView Then
            moAnalysis.SelectedView.SetValue(aiView)
        End If
        ' A view other than Inputs or Results, such as Joints, changes no panel, but the title is
        ' still updated.
        Select Case aiView
            Case ViewType.eViewType.Inputs
                If Not mnuNavInputs.Down Then mnuNavInputs.Down = True
                If moFormInputs.Visible = False Then
                    moFormInputs.Show()
                    moFormResults.Hide()
                End If
            Case ViewType.eViewType.Results
                If Not mnuNavResults.Down Then mnuNavResults.Down = True
                If moFormResults.Visible = False Then
                    moFormResults.Show()
                    moFormInputs.Hide()
                End If
        End Select
        lblTitle.Text = Strings.AnalysisFaulting & ": " & moAnalysis.SelectedView.ToString
        Ready = True
    End Sub

#End Region ' Methods

#Region "Methods: IAnalysisControl"

    Public Overrides Sub ClearData()
        ' Clearing the WithEvents field also removes the StateChanged handler.
        moAnalysis = Nothing
        IAnalysis = Nothing
        moFormInputs.ClearData()
        moFormResults.ClearData()
    End Sub


    Public Overrides Sub UpdateData()
        Ready = False
        ' The base IAnalysis property and the typed field hold the same object.
        IAnalysis = Workspace.Project.Analyses.Item(eAnalysisType.AutomatedFaulting)
        moAnalysis = IAnalysis
        moFormInputs.UpdateData()
        moFormResults.UpdateData()
        EnableControls()
        ' The view is restored from the analysis, so it returns to the screen that was last shown.
        SetView(moAnalysis.SelectedView.GetValue)
        Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        btnAnalyze.Text = Strings.Analyze
        btnNavigate.Text = Strings.Navigate
        mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)
        mnuNavJoints.Caption = ViewType.ToString(ViewType.eViewType.Joints)
        mnuNavResults.Caption = ViewType.ToString(ViewType.eViewType.Results)
        moFormInputs.UpdateLanguage()
        moFormResults.UpdateLanguage()
    End Sub


    ''' <summary>
    ''' An Async Sub handler, so the UI stays responsive while Await waits for the analysis.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim loVM = New StatusVM With {.Message = Strings.Analyze}
        Dim loView = Wpf.WpfHost.CreateStatusWindow(loVM, Me.ParentForm)
        loView.Show()
        Dim lbSuccess As Boolean
        Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAFMMain)}.{NameOf(btnAnalyze_Click)}")
            Try
                ' Analyze runs on a thread-pool thread, so StateChanged raised during the run
                ' arrives off the UI thread.
                lbSuccess = Await Task.Run(Function() moAnalysis.Analyze)
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using
        ' Results are refreshed before the switch to that view; the status window is hidden in
        ' both branches, and in the failure branch before the message box opens.
        If lbSuccess = True Then
            moFormResults.UpdateData()
            SetView(ViewType.eViewType.Results)
            loView.Hide()
        Else
            loView.Hide()
            WindowsUtils.ShowMessageBox(Me,
                                        Strings.AnalysisFailed,
                                        Strings.ZaldaTix,
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning)
        End If
    End Sub

#End Region ' Methods: IAnalysisControl

End Class

' Hosts the precision-bias analysis view by binding a profile selector and a results grid to the
' project's PB analysis object, enabling controls according to whether that analysis has results.
' UpdateData attaches the analysis and its selection list while Ready is held False. Selection
' edits, ribbon selection actions and selector events all discard stale results. The analysis's
' StateChanged event drives LoadResults, which refreshes the grid and enabled states. Analyze runs
' off the UI thread behind a status window.
Imports DevExpress.XtraBars

Partial Friend NotInheritable Class ucAnalysisPB
    Inherits IAnalysisControl

#Region "Declarations"

    ''' <summary>
    ''' Declared WithEvents so that each assignment in UpdateData or ClearData moves or drops the
    ''' StateChanged handler along with the object.
    ''' </summary>
    Private WithEvents moAnalysis As Common.Analyses.PB.Analysis

#End Region

#Region "Private Methods"

    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        LoadResults()
    End Sub

#End Region


#Region "Control Events"

    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        ' Ready is False throughout UpdateData, so events raised while the selector loads neither
        ' edit the selection nor clear results.
        If Me.Ready Then
            ' A checked record is added by its file and profile key and an unchecked one is
            ' removed; either way the previous results no longer match the selection.
            If aoRecord.ProfileSelected Then
                moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)
            Else
                moAnalysis.SelectedProfiles.Remove(aoRecord.FileKey, aoRecord.ProfileKey)
            End If
            moAnalysis.ClearResults()
        End If
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Me.Ready Then
            moAnalysis.ClearResults()
        End If
    End Sub


    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Me.Ready Then
            moAnalysis.ClearResults()
        End If
    End Sub

    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        Dim loStatusVM As New Wpf.StatusVM() With {.Message = Languages.Strings.Analyze}
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(loStatusVM, Me.ParentForm)
        loStatus.Show()

        ' The activity is named "ucAnalysisPB.btnAnalyze_Click" via NameOf, and disposing it ends
        ' the span once the analysis finishes.
        Using loActivity As System.Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity(String.Format("{0}.{1}", NameOf(ucAnalysisPB), NameOf(btnAnalyze_Click)))
            Try
                ' Task.Run keeps the form responsive, and Await resumes in the UI context so the
                ' code below can update controls.
                Await Task.Run(Function() moAnalysis.Analyze())
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using

        ' Success is judged by the Analyzed flag rather than by the absence of an exception, so a
        ' run that returns without results also shows the failure message.
        If moAnalysis.Analyzed Then
            LoadResults()
            loStatus.Hide()
        Else
            loStatus.Hide()
            LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

#End Region

#Region "Constructors"

    Friend Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click

    End Sub

#End Region

#Region "Public Methods"


    Private Sub EnableControls()
        ' When hidden, the ribbon's report item is left as it is. Analyze is enabled only while no
        ' results exist and the analysis validates.
        If Visible Then moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = moAnalysis.Analyzed
        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate()
        grdResults.Enabled = moAnalysis.Analyzed
        UpdateValidation()
    End Sub

    Public Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
    End Sub


    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        UpdateLanguage()

        ' The group is added hidden to the first ribbon page.
        moRibbonPageGroup.Visible = False
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        MyBase.Initialize(aoRibbon)
    End Sub


    Private Sub LoadResults()
        EnableControls()
        grdResults.DataSource = Reports.Analyses.PB.PBGenerator.CreateSummaryTable(moAnalysis)
        ' Column index 1 is right-aligned, so the summary table must have at least two columns.
        grdResultsView.Columns(1).AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        grdResultsView.BestFitColumns()
    End Sub

    Public Overrides Sub PerformAction(ByVal aiAction As eAction)

        ' Each action changes the analysis's selection, reloads the selector with its third flag
        ' True (UpdateData passes False), then clears results.
        Select Case aiAction
            Case eAction.SelectAll
                moAnalysis.AddSelectionAll(Common.Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
            Case eAction.SelectLeft
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Left, Common.Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
            Case eAction.SelectCenter
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Center, Common.Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
            Case eAction.SelectRight
                moAnalysis.AddSelection(LORDATIX.Profiles.eChannelType.Right, Common.Workspace.Project.Files)
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
            Case eAction.ClearSelection
                moAnalysis.SelectedProfiles.Clear()
                ucProfiles.LoadProfiles(True, True, True, False, False)
                moAnalysis.ClearResults()
        End Select

    End Sub

    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Me.Enabled = True
        Me.Visible = True
        aoRibbon.Items("btnLeft").Enabled = True
        aoRibbon.Items("btnCenter").Enabled = True
        aoRibbon.Items("btnRight").Enabled = True
        aoRibbon.Items("btnAll").Enabled = True
        aoRibbon.Items("btnClear").Enabled = True
        EnableControls()
    End Sub

    Public Overrides Sub ClearData()
        ucProfiles.ClearData()
        ' After this, UpdateData must run before Show or LoadResults, because both dereference
        ' moAnalysis.
        moAnalysis = Nothing
        IAnalysis = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        Me.Ready = False
        ucProfiles.CurrentProject = Common.Workspace.Project
        IAnalysis = Common.Workspace.Project.Analyses(Common.eAnalysisType.PrecisionBias)
        ' The cast throws if the project's precision-bias entry is not a PB Analysis.
        moAnalysis = CType(IAnalysis, Common.Analyses.PB.Analysis)
        ' The selector shares the analysis's own SelectedProfiles collection, so Remove and Clear
        ' act on the list the selector displays.
        ucProfiles.Selections = moAnalysis.SelectedProfiles
        ucProfiles.LoadProfiles(True, True, False, False, False)
        ucProfiles.ShowInterval = True
        LoadResults()
        Me.Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        ucProfiles.UpdateLanguage()
        lblTitle.Text = Languages.Strings.AnalysisPB
        btnAnalyze.Text = Languages.Strings.Analyze
    End Sub
#End Region
End Class

' Edits, runs and displays a rolling-straightedge analysis taken from the current project.
' UpdateData binds the control to the project's RollingStraightedge analysis, fills the input
' boxes and profile selector, and loads any existing results. Edits to the inputs or the profile
' selection are written back into the analysis and clear its results. The Analyze button runs the
' analysis on a background worker while a status dialog is shown; on completion the results
' dropdown, chart and grid are rebuilt, or a warning is shown. The EventsEnabled flag mutes the
' handlers while the code fills controls itself, and Initialize must run before Show because it
' creates the status dialog and adds the output ribbon group.
Imports LORDATIX
Imports LORDATIX.ControlChars
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RSE
Imports ZaldaTix.Common.Application
Imports My.Resources
Imports ZaldaTix.Win.Analyses.RSE

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAnalysisRSEMain
    Inherits IAnalysisControl

#Region " PRIVATE VARIABLES "

    ''' <summary>
    ''' Declared WithEvents so the StateChanged handler follows whichever analysis is assigned;
    ''' assigning Nothing in ClearData detaches it.
    ''' </summary>
    Private WithEvents moAnalysis As Analysis

#End Region

#Region " CONSTRUCTOR "

    Friend Sub New()
        Me.InitializeComponent()
        AddHandler Me.btnAnalyze.Click, AddressOf Me.btnAnalyze_Click
    End Sub

#End Region

#Region " EVENT HANDLERS "

    ''' <summary>
    ''' Loads the template into the current analysis, then refreshes every control from it through
    ''' UpdateData.
    ''' </summary>
    Private Sub ucAnalysisRSEMain_TemplateSelected(ByVal inFileName As String) Handles Me.TemplateSelected
        Me.moAnalysis.LoadFromTemplate(Project.CreateUnitInfo)
        Me.UpdateData()
    End Sub

    ''' <summary>
    ''' Any state change of the analysis rebuilds the whole results area and the enabled states
    ''' through LoadResults.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        Me.LoadResults()
    End Sub

#Region " BACKGROUND WORKER "

    ''' <summary>
    ''' Runs on the worker thread and touches no controls; all UI updates wait for
    ''' RunWorkerCompleted.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        Me.moAnalysis.Analyze()
    End Sub

    ''' <summary>
    ''' Success is judged by the analysis's Analyzed flag, not by the worker's event arguments. On
    ''' success the results are loaded before the status dialog is hidden.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        If Me.moAnalysis.Analyzed Then
            Me.LoadResults()
            frmStatus.HideDialog()
        Else
            frmStatus.HideDialog()
            ' Processes pending window messages from hiding the status dialog before the modal
            ' warning opens.
            System.Windows.Forms.Application.DoEvents()
            ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

#End Region

#Region " CONTROLS "

    Private Sub btnAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Utils.AddTrace("ucAnalysisRSEMain", btnAnalyze.Name)
        ' The worker is started first, then the status dialog is shown over the parent form; the
        ' completion handler hides it.
        Me.moBackgroundWorker.RunWorkerAsync(eAction.Analyze)
        frmStatus.ShowDialog(Me.ParentForm, Strings.ZaldaTix, Strings.Analyze)
    End Sub

    ''' <summary>
    ''' Printing redraws the chart with the flag set to True, whereas LoadResults draws the
    ''' on-screen chart with False.
    ''' </summary>
    Private Sub chartResults_DrawChartForPrinting(ByVal inChart As ChartEx) Handles chartResults.DrawChartForPrinting
        Charts.DrawChart(inChart, True)
    End Sub

    ''' <summary>
    ''' Stores the chosen profile key in the analysis so LoadResults can restore it later, and
    ''' rebuilds only the grid; the chart is left as drawn.
    ''' </summary>
    Private Sub ddResultsProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddResultsProfile.SelectedIndexChanged
        If Me.EventsEnabled Then
            Utils.AddTrace("ucAnalysisRSEMain", ddResultsProfile.Name, ddResultsProfile.SelectedStringItem.Text)
            Me.moAnalysis.SelectedResultsKey.SetValue(ddResultsProfile.SelectedStringItem.Value)
            Me.LoadResultsTable()
        End If
    End Sub

    Private Sub txtStraightedgeLength_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStraightedgeLength.EditValueChanged
        If Me.EventsEnabled Then
            Utils.AddTrace("ucAnalysisRSEMain", txtStraightedgeLength.Name, txtStraightedgeLength.Text)
            Dim sLength As Single
            ' Text that does not parse as a Single in the current culture, such as an empty box
            ' while typing, leaves the stored length unchanged.
            If Single.TryParse(txtStraightedgeLength.Text, sLength) Then Me.moAnalysis.StraightedgeLength.SetValue(sLength)
        End If
    End Sub

    Private Sub txtThreshold_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtThreshold.EditValueChanged
        If Me.EventsEnabled Then
            Utils.AddTrace("ucAnalysisRSEMain", txtThreshold.Name, txtThreshold.Text)
            Dim sThreshold As Single
            ' As with the length, unparsable text keeps the previous threshold.
            If Single.TryParse(txtThreshold.Text, sThreshold) Then Me.moAnalysis.DeviationThreshold.SetValue(sThreshold)
        End If
    End Sub

#Region " PROFILE SELECTOR "

    ''' <summary>
    ''' A record whose profile is now selected is added and an unselected one is removed, keyed by
    ''' file and profile. In either case the results are cleared because they no longer match the
    ''' selection.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(ByVal inSelection As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Me.EventsEnabled Then
            If inSelection.ProfileSelected Then
                Me.moAnalysis.AddSelection(inSelection.FileKey, inSelection.ProfileKey)
            Else
                Me.moAnalysis.SelectedProfiles.Remove(inSelection.FileKey, inSelection.ProfileKey)
            End If
            Me.moAnalysis.ClearResults()
        End If
    End Sub

    ''' <summary>
    ''' Any selection or filter change makes the current results stale, so they are cleared.
    ''' </summary>
    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Me.EventsEnabled Then
            Me.moAnalysis.ClearResults()
        End If
    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Me.EventsEnabled Then
            Me.moAnalysis.ClearResults()
        End If
    End Sub

#End Region

#End Region

#End Region

#Region " PRIVATE METHODS "

    ''' <summary>
    ''' Analyze is enabled only when there are no results and the inputs validate, so a new run
    ''' needs a change that clears results first. For example, Analyzed=False with Validate=True
    ''' enables Analyze but disables Navigate and the results group. The ribbon Reports item is
    ''' touched only while the control is visible.
    ''' </summary>
    Private Sub EnableControls()
        If Me.Visible Then
            Me.tabOutput.Ribbon.Items(ZaldaTix.TagNames.Reports).Enabled = Me.moAnalysis.Analyzed
        End If
        Me.btnAnalyze.Enabled = Not Me.moAnalysis.Analyzed AndAlso Me.moAnalysis.Validate
        Me.btnNavigate.Enabled = Me.moAnalysis.Analyzed
        Me.grpResults.Enabled = Me.moAnalysis.Analyzed
        Me.UpdateValidation()
    End Sub

    ''' <summary>
    ''' Disables as well as hides, and hides the ribbon group that Initialize added.
    ''' </summary>
    Friend Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
        Me.tabOutput.Visible = False
    End Sub

    ''' <summary>
    ''' Only these three filter types are offered, and the same array is given to the profile
    ''' selector.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal inRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Me.WavelengthFilters = New LORDATIX.WavelengthFilterType.eWavelengthFilterType() {LORDATIX.WavelengthFilterType.eWavelengthFilterType.None, LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass}
        Me.ucProfiles.WavelengthFilters = Me.WavelengthFilters
        Me.frmStatus = New frmStatus()

        Me.UpdateLanguage()
        Me.btnNavigate.Visible = False
        Me.tabOutput.AllowMinimize = False
        Me.tabOutput.ShowCaptionButton = False
        Me.tabOutput.Visible = False
        ' The output group goes on the first ribbon page but stays hidden until Show.
        inRibbon.Pages(0).Groups.Add(Me.tabOutput)
        MyBase.Initialize(inRibbon)
    End Sub

    ''' <summary>
    ''' Every result view is emptied first, so stale results never remain; without results they stay
    ''' empty. Events are muted while the dropdown is filled, so its SelectedIndexChanged handler
    ''' cannot overwrite SelectedResultsKey.
    ''' </summary>
    Private Sub LoadResults()
        Me.ddResultsProfile.Properties.Items.Clear()
        Me.grdResults.DataSource = Nothing
        Me.gvResults.Columns.Clear()
        Me.chartResults.Clear()
        If Me.moAnalysis.Analyzed Then
            Me.EventsEnabled = False
            For Each sProfile As SelectedProfile In Me.moAnalysis.SelectedProfiles
                Dim oExpanded As ExpandedSelection = sProfile.Expand(Me.moAnalysis.FilesReadOnly)
                Me.ddResultsProfile.AddItem(oExpanded.Title, sProfile.Key)
            Next
            ' The stored key is restored only if that profile is still among the selected ones.
            If Me.ddResultsProfile.ContainsListItem(Me.moAnalysis.SelectedResultsKey.GetValue) Then
                Me.ddResultsProfile.SetCurrentItem(Me.moAnalysis.SelectedResultsKey.GetValue)
            End If
            ' Painting is suspended while the chart is drawn and its axis ranges are reset, so it
            ' repaints once.
            Me.chartResults.ChartEx.SuspendPainting()
            Charts.DrawChart(Me.chartResults.ChartEx, False)
            Me.chartResults.UpdateDefaultAxisRanges(True)
            Me.chartResults.ChartEx.ResumePainting()
            Me.LoadResultsTable()
            Me.EventsEnabled = True
        End If
        ' Runs on both paths, so the enabled states follow the analysis whether results exist or
        ' not.
        Me.EnableControls()
    End Sub

    Private Sub LoadResultsTable()
        Me.gvResults.BeginUpdate()
        ' The grid table is built by the report generator for the currently selected results key,
        ' with CrLf passed as the line separator.
        Me.grdResults.DataSource = ZaldaTix.Reports.Analyses.RSEGenerator.CreateResultsTable(Me.moAnalysis, Me.moAnalysis.SelectedResultsKey.GetValue, CrLf)
        Me.grdResults.UpdateColumnFormats()
        Me.gvResults.EndUpdate()
        ' Column widths are fitted after EndUpdate so they reflect the new data.
        Me.gvResults.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Selection actions apply to all project files. Afterwards the profile selector is reloaded
    ''' from the analysis's list and the results are cleared; any other action only reloads and
    ''' clears.
    ''' </summary>
    Friend Overrides Sub PerformAction(ByVal inAction As eAction)
        Select Case inAction
            Case eAction.SelectAll
                Me.moAnalysis.AddSelectionAll(Project.Files)
            Case eAction.SelectCenter
                Me.moAnalysis.AddSelection(eChannelType.Center, Project.Files)
            Case eAction.SelectLeft
                Me.moAnalysis.AddSelection(eChannelType.Left, Project.Files)
            Case eAction.SelectRight
                Me.moAnalysis.AddSelection(eChannelType.Right, Project.Files)
            Case eAction.ClearSelection
                Me.moAnalysis.SelectedProfiles.Clear()
        End Select
        Me.ucProfiles.LoadProfiles(True, False, True, False, True)
        Me.moAnalysis.ClearResults()
    End Sub

    Friend Overrides Sub Show(ByVal inRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        Me.Enabled = True
        Me.tabOutput.Visible = True
        Me.Visible = True
        ' Reports is enabled here, but EnableControls below resets it to the Analyzed state,
        ' because Visible is already True.
        inRibbon.Items(ZaldaTix.TagNames.FitMenu).Enabled = True
        inRibbon.Items(ZaldaTix.TagNames.FilterMenu).Enabled = True
        inRibbon.Items(ZaldaTix.TagNames.MeasureMenu).Enabled = True
        inRibbon.Items(ZaldaTix.TagNames.ZoomMenu).Enabled = True
        inRibbon.Items(ZaldaTix.TagNames.Home).Enabled = True
        inRibbon.Items(ZaldaTix.TagNames.Reports).Enabled = True
        Me.EnableControls()
    End Sub

    ''' <summary>
    ''' After this call moAnalysis is Nothing, so UpdateData must run before any member that reads
    ''' it.
    ''' </summary>
    Friend Overrides Sub ClearData()
        Me.moAnalysis = Nothing
        MyBase.Analysis = Nothing
        Me.ucProfiles.ClearData()
        Me.chartResults.Clear()
        Me.grdResults.DataSource = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        ' Muted so that setting EditValue and loading profiles below do not write back into the
        ' analysis or clear its results.
        Me.EventsEnabled = False
        MyBase.Analysis = Project.Analyses.Item(AnalysisType.eAnalysisType.RollingStraightedge)
        Me.moAnalysis = DirectCast(MyBase.Analysis, Analysis)
        ' Builds a regex mask from the setting's precision. For example, DecimalPrecision 3 and
        ' NumberDecimalDigits 2 give \d{0,3}(\.\d{0,2})?, which accepts 120.55. Invariant culture
        ' keeps the digits plain.
        Me.txtStraightedgeLength.Properties.Mask.EditMask = "\d{0," & String.Concat(Me.moAnalysis.StraightedgeLength.DecimalPrecision.ToString(Utils.InvariantCulture), "}(\.\d{0,", Me.moAnalysis.StraightedgeLength.DisplayFormat.NumberDecimalDigits.ToString(Utils.InvariantCulture), "})?")
        Me.txtStraightedgeLength.EditValue = Me.moAnalysis.StraightedgeLength.ToString
        Me.txtThreshold.Properties.Mask.EditMask = "\d{0," & String.Concat(Me.moAnalysis.DeviationThreshold.DecimalPrecision.ToString(Utils.InvariantCulture), "}(\.\d{0,", Me.moAnalysis.DeviationThreshold.DisplayFormat.NumberDecimalDigits.ToString(Utils.InvariantCulture), "})?")
        Me.txtThreshold.EditValue = Me.moAnalysis.DeviationThreshold.ToString
        Me.ucProfiles.ProfileSetting = Me.moAnalysis.SelectedProfiles
        Me.ucProfiles.LoadProfiles(True, False, True, False, True)
        ' Load the results.
        Me.LoadResults()
        Me.UpdateLanguage()
        Me.EventsEnabled = True
    End Sub

    Friend Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()
        Me.ucProfiles.UpdateLanguage()
        Me.grpAnalysis.Text = Strings.AnalysisStraightedge
        Me.btnAnalyze.Text = Strings.Analyze
        Me.btnNavigate.Text = Strings.Navigate
        Me.grpResults.Text = Strings.Results
        ' The deviation column's unit follows the metric option, not the analysis settings.
        If Application.Options.UseMetric Then
            Me.colDeviation.Caption = Strings.SurfaceDeviation & CrLf & UnitConversion.Unit(eUnit.Millimeters).ToString(eUnitFormat.ShortNameSpaceAndParantheses)
        Else
            Me.colDeviation.Caption = Strings.SurfaceDeviation & CrLf & UnitConversion.Unit(eUnit.Inches).ToString(eUnitFormat.ShortNameSpaceAndParantheses)
        End If
        Me.chartResults.UpdateStrings()
        ' Captions that depend on the analysis units or project location are set only once an
        ' analysis is bound.
        If Me.moAnalysis IsNot Nothing Then
            Me.lblStraightedgeLength.Text = Strings.StraightEdgeLength & Me.moAnalysis.StraightedgeLength.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.lblThreshold.Text = Strings.DeviationThreshold & Me.moAnalysis.DeviationThreshold.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            Me.colStart.Caption = Strings.LocationStart & CrLf & Project.LocationText
            Me.colStop.Caption = Strings.LocationStop & CrLf & Project.LocationText
        End If
        ' Accessibility names copy the label text, so they must be set after the labels are
        ' updated above.
        Me.txtStraightedgeLength.AccessibilityObject.Name = Me.lblStraightedgeLength.Text
        Me.txtThreshold.AccessibilityObject.Name = Me.lblThreshold.Text
        Me.ddResultsProfile.AccessibilityObject.Name = Strings.Result
    End Sub

#End Region

End Class
End Namespace

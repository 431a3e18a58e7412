' Hosts the settings, profile selection and results view for the rolling straightedge analysis
' that UpdateData takes from the project. Changes to the straightedge length, the threshold or the
' selected profiles are written to that analysis object, and every path that changes the selection
' then clears its results. Whenever the analysis raises StateChanged, LoadResults rebuilds the
' chart, the per-profile dropdown and the table, then EnableControls updates the buttons. The
' Ready flag keeps the edit and dropdown handlers from writing back to the analysis while the
' control is filling itself.
Imports DevExpress.XtraBars.Ribbon
Imports LORDATIX.Profiles
Imports ZaldaTix.Common
Imports LORDATIX.UI.Win
Imports ZaldaTix.Reports.Analyses.RSE
Imports ZaldaTix.Common.Analyses.RSE
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf

Partial Friend NotInheritable Class ucAnalysisRSEMain

    ''' <summary>
    ''' Set in UpdateData and set to Nothing in ClearData; because it is WithEvents, its
    ''' StateChanged event follows whichever object is assigned.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis

    ''private sub to handle the template selected event from the ribbon
    Private Sub TemplateSelectedHandler(asKey As String) Handles MyBase.TemplateSelected
        ' A key with no matching template leaves the analysis and the view unchanged.
        Dim oTemplate As AnalysisTemplate = Nothing

        If Workspace.AnalysisTemplates.TryGetValue(asKey, oTemplate) Then
            Me.moAnalysis.LoadFromTemplate(oTemplate, Workspace.Project.CreateUnitInfo())
            UpdateData()
        End If
    End Sub

    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        LoadResults()
    End Sub

    Private Shared Sub chartResults_DrawChartForPrinting(aoChart As ChartEx) Handles chartResults.DrawChartForPrinting
        Charts.DrawChart(aoChart, True)
    End Sub

    ''enable/disable the controls based on the analysis state
    Private Sub EnableControls()
        ' The report ribbon item is only changed while this control is visible, so a hidden
        ' control does not change its state. Analyze is offered only when there are no current
        ' results and Validate passes.
        If Me.Visible Then moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = Me.moAnalysis.Analyzed
        btnAnalyze.Enabled = Not Me.moAnalysis.Analyzed AndAlso Me.moAnalysis.Validate()
        btnNavigate.Enabled = Me.moAnalysis.Analyzed
        grpResults.Enabled = Me.moAnalysis.Analyzed

        UpdateValidation()
    End Sub

    Private Sub ddResultsProfile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddResultsProfile.SelectedIndexChanged
        If Ready Then
            ' The stored key is what LoadResultsTable reads, so it is set before the table is
            ' reloaded.
            Me.moAnalysis.SelectedResultsKey.SetValue(ddResultsProfile.SelectedStringItem().Value)
            LoadResultsTable()
        End If
    End Sub

    Private Sub txtStraightedgeLength_EditValueChanged(sender As Object, e As EventArgs) Handles txtStraightedgeLength.EditValueChanged
        Dim lfValue As Single
        ' Text that does not parse as a Single is ignored, and the analysis keeps its previous
        ' length.
        If Me.Ready AndAlso Single.TryParse(txtStraightedgeLength.Text, lfValue) Then
            Me.moAnalysis.StraightedgeLength.SetValue(lfValue)
        End If
    End Sub

    Private Sub txtThreshold_EditValueChanged(sender As Object, e As EventArgs) Handles txtThreshold.EditValueChanged
        Dim lfValue As Single
        ' Same rule as the length: text that does not parse leaves the stored threshold unchanged.
        If Me.Ready AndAlso Single.TryParse(txtThreshold.Text, lfValue) Then
            Me.moAnalysis.DeviationThreshold.SetValue(lfValue)
        End If
    End Sub

    ' handles the selection change event from the profile selector control
    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        ' ProfileSelected decides whether this record is added to the analysis or removed from it.
        If Me.Ready Then
            If aoRecord.ProfileSelected Then
                Me.moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)
            Else
                Me.moAnalysis.SelectedProfiles.Remove(aoRecord.FileKey, aoRecord.ProfileKey)
            End If

            ' Results from the old selection no longer match the profiles, so they are cleared.
            Me.moAnalysis.ClearResults()
        End If
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Me.Ready Then Me.moAnalysis.ClearResults()
    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Me.Ready Then Me.moAnalysis.ClearResults()
    End Sub

    ''sub new
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' add any initialization after the InitializeComponent() call.
        AddHandler btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

    End Sub

    ''' <summary>
    ''' Also hides the ribbon group, so its buttons do not stay on the shared ribbon after the view
    ''' is hidden.
    ''' </summary>
    Public Overrides Sub Hide()
        Me.Visible = False
        Me.Enabled = False
        Me.moRibbonPageGroup.Visible = False
    End Sub

    Public Overrides Sub Initialize(ByVal aoRibbon As RibbonControl)
        ' Only these three filter types are offered to the profile selector.
        miAvailableFilters = {eWavelengthFilterType.None, eWavelengthFilterType.Butterworth3Lowpass, eWavelengthFilterType.MovingAverageLowpass}

        ucProfiles.AvailableFilterTypes = miAvailableFilters

        'updates strings on control
        UpdateLanguage()

        btnNavigate.Visible = False

        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False

        ' The group is added to the first ribbon page but stays hidden until Show makes it
        ' visible.
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        MyBase.Initialize(aoRibbon)
    End Sub

    Private Sub LoadResults()
        Dim oProfile As ExpandedSelection

        ' The view is emptied first, so an analysis without results shows blank results.
        Me.ddResultsProfile.Properties.Items.Clear()
        grdResults.DataSource = Nothing
        gvResults.Columns.Clear()
        chartResults.Clear()
        txtPercentOutOfSpec.Text = ""

        If Me.moAnalysis.Analyzed Then
            ' Ready is off while the dropdown is filled, so SelectedIndexChanged does not
            ' overwrite the stored key.
            Me.Ready = False

            For Each item In Me.moAnalysis.SelectedProfiles
                oProfile = item.Expand(Me.moAnalysis.FilesReadOnly)
                Me.ddResultsProfile.AddItem(oProfile.Title, item.Key)
            Next

            ' The stored key is restored only if it names one of the listed profiles; otherwise
            ' the dropdown keeps its default.
            If Me.ddResultsProfile.ContainsListItem(Me.moAnalysis.SelectedResultsKey.GetValue()) Then
                Me.ddResultsProfile.SetCurrentItem(Me.moAnalysis.SelectedResultsKey.GetValue())
            End If

            ' Painting is paused so the chart is drawn and rescaled in one pass. False selects
            ' screen drawing; the printing handler passes True.
            chartResults.Chart.SuspendPainting()
            Charts.DrawChart(chartResults.Chart, False)
            chartResults.UpdateDefaultAxisRanges(True)
            chartResults.Chart.ResumePainting()

            LoadResultsTable()

            Me.Ready = True
        End If

        EnableControls()
    End Sub

    Private Sub LoadResultsTable()
        Dim key As String = Me.moAnalysis.SelectedResultsKey.GetValue()

        ' Expects Results to hold an entry for the selected key.
        txtPercentOutOfSpec.Text = moAnalysis.Results(key).DeviationPercent.ToString()
        gvResults.BeginUpdate()

        grdResults.DataSource = RSEGenerator.CreateResultsTable(Me.moAnalysis, key, vbNewLine)
        grdResults.UpdateColumnFormats()

        gvResults.EndUpdate()
        gvResults.BestFitColumns()
    End Sub

    Public Overrides Sub PerformAction(aiAction As eAction)
        Select Case aiAction
            Case eAction.SelectAll
                Me.moAnalysis.AddSelectionAll(Workspace.Project.Files)
            Case eAction.SelectLeft
                Me.moAnalysis.AddSelection(eChannelType.Left, Workspace.Project.Files)
            Case eAction.SelectCenter
                Me.moAnalysis.AddSelection(eChannelType.Center, Workspace.Project.Files)
            Case eAction.SelectRight
                Me.moAnalysis.AddSelection(eChannelType.Right, Workspace.Project.Files)
            Case eAction.ClearSelection
                Me.moAnalysis.SelectedProfiles.Clear()
        End Select

        ' This runs after every action, including values not listed above. It reloads the selector
        ' from the analysis's updated selection and then drops the old results.
        ucProfiles.LoadProfiles(True, False, True, False, True)
        Me.moAnalysis.ClearResults()
    End Sub

    Public Overrides Sub Show(aoRibbon As RibbonControl)
        MyBase.Enabled = True
        moRibbonPageGroup.Visible = True
        Me.Visible = True

        ' Show turns the report item on, then EnableControls sets it to match the analysis state,
        ' because Visible is already True at that point.
        aoRibbon.Items("btnLeft").Enabled = True
        aoRibbon.Items("btnCenter").Enabled = True
        aoRibbon.Items("btnRight").Enabled = True
        aoRibbon.Items("btnAll").Enabled = True
        aoRibbon.Items("btnClear").Enabled = True

        aoRibbon.Items("tbbReport").Enabled = True

        EnableControls()
    End Sub

    Public Overrides Sub ClearData()
        ' UpdateLanguage checks moAnalysis for Nothing because of this reset.
        Me.moAnalysis = Nothing
        Me.IAnalysis = Nothing
        ucProfiles.ClearData()
        chartResults.Clear()
        grdResults.DataSource = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        ' Setting the edit values below raises EditValueChanged; with Ready off, those handlers do
        ' not write back to the analysis.
        Me.Ready = False
        Me.IAnalysis = Workspace.Project.Analyses.Item(eAnalysisType.RollingStraightedge)
        Me.moAnalysis = DirectCast(Me.IAnalysis, ZaldaTix.Common.Analyses.RSE.Analysis)

        ' The mask is set before EditValue so the value is shown with two decimals; the threshold
        ' uses three.
        txtStraightedgeLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtStraightedgeLength.Properties.Mask.EditMask = "f2"
        txtStraightedgeLength.EditValue = Me.moAnalysis.StraightedgeLength.GetValue()

        txtThreshold.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txtThreshold.Properties.Mask.EditMask = "f3"
        txtThreshold.EditValue = Me.moAnalysis.DeviationThreshold.ToString()

        ucProfiles.CurrentProject = Workspace.Project
        ' The selector edits the analysis's own SelectedProfiles collection.
        ucProfiles.Selections = Me.moAnalysis.SelectedProfiles
        ucProfiles.LoadProfiles(True, False, True, False, True)

        LoadResults()
        UpdateLanguage()
        Me.Ready = True
    End Sub

    Public Overrides Sub UpdateLanguage()
        MyBase.UpdateLanguage()

        ucProfiles.UpdateLanguage()

        lblPercentOutOfSpec.Text = Strings.RSEPercentOutOfSpec
        lblTitle.Text = Strings.AnalysisStraightedge
        btnAnalyze.Text = Strings.Analyze
        btnNavigate.Text = Strings.Navigate
        grpResults.Text = Strings.Results

        ' The deviation column shows millimetres when the metric option is set, and mils
        ' otherwise.
        If Workspace.Options.UseMetric Then
            colDeviation.Caption = Strings.SurfaceDeviation & vbNewLine & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameSpaceAndParantheses)

        Else
            colDeviation.Caption = Strings.SurfaceDeviation & vbNewLine & UnitConversion.Units(eUnit.Mils).ToString(UnitFormat.ShortNameSpaceAndParantheses)
        End If

        chartResults.UpdateStrings()

        If Me.moAnalysis IsNot Nothing Then
            ' The unit text comes from each property's own unit, so the labels follow the analysis
            ' and not the metric option.
            lblStraightedgeLength.Text = Strings.StraightEdgeLength & Me.moAnalysis.StraightedgeLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            lblThreshold.Text = Strings.DeviationThreshold & Me.moAnalysis.DeviationThreshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)

            colStart.Caption = Strings.LocationStart & vbNewLine & Workspace.Project.LocationText
            colStop.Caption = Strings.LocationStop & vbNewLine & Workspace.Project.LocationText
        End If

        ' Accessibility names copy the label text, so they are set after the labels.
        txtStraightedgeLength.AccessibilityObject.Name = lblStraightedgeLength.Text
        txtThreshold.AccessibilityObject.Name = lblThreshold.Text

        ddResultsProfile.AccessibilityObject.Name = Strings.Result
    End Sub

    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)
        ' The status window is shown before the run starts, so the user sees progress while the
        ' analysis runs.
        Dim vm = New StatusVM With {.Message = Strings.Analyze}
        Dim status = Wpf.WpfHost.CreateStatusWindow(vm, Me.ParentForm)
        status.Show()

        Using activity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucAnalysisRSEMain)}.{NameOf(btnAnalyze_Click)}")
            ' Task.Run moves the analysis off the UI thread. Await brings control back here to
            ' read the result.
            Dim analyzer = New Analyzer
            Try
                Dim success As Boolean = Await Task.Run(Function() analyzer.Analyze(moAnalysis, Workspace.Project.Files))
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try
        End Using

        ' Success is judged by Analyzed, so a run that threw and a run that finished without
        ' results take the same path.
        If Me.moAnalysis.Analyzed Then
            Me.LoadResults()
            status.Hide()
        Else
            ' The status window is hidden before the message box, so it does not sit over the
            ' failure message.
            status.Hide()
            WindowsUtils.ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class

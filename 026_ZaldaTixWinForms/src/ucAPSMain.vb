' A user control that runs the APS analysis screen. It switches between an inputs view and one
' shared results view, and it starts the analysis and the offset step. UpdateData reads the
' analysis from the project and syncs the navigation menu. It then refreshes both child views, the
' captions, the visible view and the button states, and every StateChanged from the analysis runs
' this same path. Analyze runs on a background worker: the action enum goes in as the argument,
' comes back as the result, and the completion handler closes the status dialog on every path.
' Initialize creates that dialog and places both child views, so the other calls expect it to have
' run first.
Imports DevExpress.XtraBars.Ribbon

Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.APS
Imports ZaldaTix.WinForms

Imports Analysis = ZaldaTix.Common.Analyses.APS.Analysis

Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAPSMain

    ''' <summary>
    ''' Created with the control but docked into the tab and hidden only in Initialize; SetView
    ''' makes it visible.
    ''' </summary>
    Private moInputs As ucAPSInputs = New ucAPSInputs

    Private moResults As ucAPSResults = New ucAPSResults

#Region "Variables used for those set of objects that potentially take a long time to run"

    ''' <summary>
    ''' Analyze starts at 1, so ApplyOffsets is 2; the value is the worker argument and is read back
    ''' from the worker result.
    ''' </summary>
    Private Enum eBackgroundAction
        Analyze = 1
        ApplyOffsets
    End Enum

#End Region
    ''' <summary>
    ''' Built in code, not in the designer: New copies the Analyze button's height and margin,
    ''' Initialize places it in the measure-data panel, and UpdateLanguage sizes its width to its
    ''' caption.
    ''' </summary>
    Private WithEvents btnApplyOffsets As DevExpress.XtraEditors.SimpleButton = New DevExpress.XtraEditors.SimpleButton

#Region "Routines used to access Common Analysis object"

    Private WithEvents moAnalysis As Analysis
    ''' <summary>
    ''' Any change in the analysis state rebuilds the whole screen through UpdateData.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged

        UpdateData()

    End Sub

#End Region

#Region "Event procedures used to handle asynchronous processes"

    Private Sub moBackgroundWorker_DoWork(ByVal e As System.Object, ByVal pas As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        Dim leBackgroundAction As eBackgroundAction

        ' RunWorkerCompletedEventArgs has no Argument, so copying it into Result is the only way
        ' the completion handler learns which action ran.
        pas.Result = pas.Argument

        leBackgroundAction = CType(pas.Argument, eBackgroundAction)
        Select Case leBackgroundAction
            Case eBackgroundAction.Analyze
                Me.moAnalysis.Analyze()
            Case eBackgroundAction.ApplyOffsets
                Me.moAnalysis.ApplyOffsets()
        End Select
    End Sub
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal e As System.Object, ByVal pas As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        Dim leBackgroundAction As eBackgroundAction

        ' Reading Result while Error is set throws, so a failure must exit here before the action
        ' is read.
        If pas.Error IsNot Nothing Then
            moStatus.HideDialog()
            Utils.AddTrace("Analysis-APS", "moBackgroundWorker_RunWorkerCompleted", pas.Error.Message)
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        leBackgroundAction = CType(pas.Result, eBackgroundAction)
        Select Case leBackgroundAction
            Case eBackgroundAction.Analyze
                ' An analysis can finish without an exception and still not be marked Analyzed;
                ' that case shows the same failure message. On success the Correlation view is
                ' selected and the screen is refreshed before the dialog closes.
                If Me.moAnalysis.Analyzed Then
                    Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Correlation)
                    UpdateData()
                    moStatus.HideDialog()
                Else
                    moStatus.HideDialog()
                    LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.AnalysisFailed, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Case eBackgroundAction.ApplyOffsets
                moStatus.HideDialog()
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' The Analyze click is wired here with AddHandler, not with Handles.
    ''' </summary>
    Friend Sub New()

        InitializeComponent()

        AddHandler Me.btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

        Me.btnApplyOffsets.Height = Me.btnAnalyze.Height
        Me.btnApplyOffsets.Margin = Me.btnAnalyze.Margin

    End Sub

    Private Sub btnAnalyze_Click(ByVal e As System.Object, ByVal pas As System.EventArgs)
        Utils.AddTrace("Analysis-APS", "btnAnalyze_Click", String.Empty)

        ' The worker starts before the status dialog is shown. Every branch of RunWorkerCompleted
        ' hides that dialog.
        Me.moBackgroundWorker.RunWorkerAsync(eBackgroundAction.Analyze)
        moStatus.ShowDialog(Me.ParentForm, My.Resources.Strings.ZaldaTix, My.Resources.Strings.Analyze)
    End Sub

    ''' <summary>
    ''' Unlike Analyze, this calls ApplyOffsets on the UI thread. DoEvents lets the disabled button
    ''' and the wait cursor paint before the call blocks. The button is enabled again only by
    ''' EnableControls, according to Analyzed.
    ''' </summary>
    Private Sub btnApplyOffsets_Click(ByVal e As System.Object, ByVal pas As System.EventArgs) Handles btnApplyOffsets.Click

        Me.btnApplyOffsets.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        Utils.AddTrace("Analysis-APS", "btnApplyOffsets_Click", String.Empty)

        Me.moAnalysis.ApplyOffsets()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub mnuNavInputs_ItemClick(ByVal e As System.Object, ByVal pas As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInputs.ItemClick
        ' UpdateData turns RoutineAccessAllowed off while it sets the menu's Down states, and this
        ' guard keeps the handler from acting during that time.
        If MyBase.RoutineAccessAllowed Then

            Utils.AddTrace("Analysis-APS", "mnuNavInputs_ItemClick")
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Inputs)

            Me.SetView()

        End If
    End Sub
    Private Sub mnuNavCorrelation_ItemClick(ByVal e As System.Object, ByVal pas As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavCorrelation.ItemClick
        If MyBase.RoutineAccessAllowed Then

            Utils.AddTrace("Analysis-APS", "mnuNavCorrelation_ItemClick")
            ' Correlation, Elevation and Slope all share the one results control, so it is
            ' refreshed for the new view before SetView shows it.
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Correlation)

            moResults.UpdateData()

            Me.SetView()

        End If
    End Sub

    Private Sub mnuNavElevation_ItemClick(ByVal e As System.Object, ByVal pas As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavElevation.ItemClick
        If MyBase.RoutineAccessAllowed Then

            Utils.AddTrace("Analysis-APS", "mnuNavElevation_ItemClick")
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Elevation)

            moResults.UpdateData()

            Me.SetView()

        End If
    End Sub
    Private Sub mnuNavSlope_ItemClick(ByVal e As System.Object, ByVal pas As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSlope.ItemClick
        If MyBase.RoutineAccessAllowed Then

            Utils.AddTrace("Analysis-APS", "mnuNavSlope_ItemClick")
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Slope)

            moResults.UpdateData()

            Me.SetView()

        End If
    End Sub

    ''' <summary>
    ''' The selected template name is not used; the analysis reloads from the project's unit info,
    ''' then the whole screen refreshes.
    ''' </summary>
    Private Sub ucAnalysisPCMain_TemplateSelected(ByVal lsTemplate As String) Handles MyBase.TemplateSelected
        Me.moAnalysis.LoadFromTemplate(Application.Project.CreateUnitInfo())
        UpdateData()
    End Sub

    ''' <summary>
    ''' Analyze is on only while the analysis is not yet analyzed and its inputs validate. Apply
    ''' offsets, Navigate and the APS ribbon group are on only after analysis. The ribbon item is
    ''' touched only while the control is visible.
    ''' </summary>
    Private Sub EnableControls()

        If Me.Visible Then
            Me.Ribbon.Ribbon.Items("rpsAPS").Enabled = Me.moAnalysis.Analyzed
        End If

        Me.btnAnalyze.Enabled = Me.moAnalysis.Analyzed = False AndAlso Me.moAnalysis.Validate()
        Me.btnApplyOffsets.Enabled = Me.moAnalysis.Analyzed

        Me.btnNavigate.Enabled = Me.moAnalysis.Analyzed

        UpdateValidation()

    End Sub

    Friend Overrides Sub Hide()
        Me.Ribbon.Visible = False
        Me.Visible = False
        Me.Enabled = False

    End Sub

    ''' <summary>
    ''' Print, PCP launch and project merge are switched off on the shared ribbon, and columns and
    ''' station editing are switched on. The local buttons are then recomputed.
    ''' </summary>
    Friend Overrides Sub Show(ByVal e As DevExpress.XtraBars.Ribbon.RibbonControl)

        Me.Enabled = True
        Me.Ribbon.Visible = True

        Me.Visible = True

        e.Items("btnPrint").Enabled = False
        e.Items("btnLaunchPCP").Enabled = False
        e.Items("btnMergeProject").Enabled = False
        e.Items("btnColumns").Enabled = True
        e.Items("btnEditStationAndDirection").Enabled = True

        Me.EnableControls()

    End Sub

    Friend Overrides Sub Initialize(ByVal e As RibbonControl)

        ' btnAnalyze_Click and the worker completion use this status dialog, so it must exist
        ' before any analysis starts.
        moStatus = New frmStatus()

        'this must come first!
        UpdateLanguage()

        Me.Ribbon.AllowMinimize = False
        Me.Ribbon.ShowCaptionButton = False

        Me.Ribbon.Visible = False
        ' The control's ribbon group is added to the first page hidden; Show and Hide toggle its
        ' visibility.
        e.Pages(0).Groups.Add(Me.Ribbon)

        'setup MeasureDataPanel
        MyBase.TLPMeasureData.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.AutoSize))
        ' The panel grows to four columns: Apply offsets goes into column 2 of row 0 and Navigate
        ' moves to column 3.
        MyBase.TLPMeasureData.ColumnCount = 4
        MyBase.TLPMeasureData.SetColumn(Me.btnNavigate, 3)
        MyBase.TLPMeasureData.Controls.Add(Me.btnApplyOffsets, 2, 0)
        Me.btnNavigate.Visible = True

        Me.btnNavigate.DropDownControl = Me.mnuNav

        'add inputs view
        Me.moInputs.Initialize(e)
        Me.moInputs.Dock = DockStyle.Fill
        Me.C1DockingTab.Controls.Add(Me.moInputs)
        Me.moInputs.Visible = False

        'add results view
        Me.moResults.Dock = DockStyle.Fill
        Me.C1DockingTab.Controls.Add(Me.moResults)
        Me.moResults.Visible = False

        MyBase.Initialize(e)

    End Sub

    ''' <summary>
    ''' The three chart views all map to the results control. The title then becomes the analysis
    ''' name plus the selected view.
    ''' </summary>
    Private Sub SetView()
        Select Case Me.moAnalysis.SelectedView.GetValue
            Case ViewType.eViewType.Inputs
                Me.moResults.Visible = False
                Me.moInputs.Visible = True
            Case ViewType.eViewType.Correlation
                Me.moInputs.Visible = False
                Me.moResults.Visible = True
            Case ViewType.eViewType.Elevation
                Me.moInputs.Visible = False
                Me.moResults.Visible = True
            Case ViewType.eViewType.Slope
                Me.moInputs.Visible = False
                Me.moResults.Visible = True
        End Select

        ' Update analysis name
        Me.lblTitle.Text = My.Resources.Strings.AnalysisAPS & ": " & Me.moAnalysis.SelectedView.ToString
    End Sub

    ''' <summary>
    ''' Setting the WithEvents field to Nothing also unhooks StateChanged. UpdateData must run again
    ''' before any handler that uses moAnalysis.
    ''' </summary>
    Friend Overrides Sub ClearData()

        Me.moInputs.ClearData()
        Me.moResults.ClearData()

        Me.moAnalysis = Nothing

        MyBase.moAnalysis = Nothing

    End Sub


    Friend Overrides Sub UpdateData()

        Dim lbSavedState As Boolean

        ' The saved value is restored at the end, so a nested call, for example through
        ' StateChanged, does not turn access back on early.
        lbSavedState = MyBase.RoutineAccessAllowed

        MyBase.RoutineAccessAllowed = False
        MyBase.moAnalysis = Application.Project.Analyses.Item(AnalysisType.eAnalysisType.APS)
        moAnalysis = CType(MyBase.moAnalysis, Analysis)

        Select Case moAnalysis.SelectedView.GetValue
            Case ViewType.eViewType.Correlation
                Me.mnuNavCorrelation.Down = True
            Case ViewType.eViewType.Slope
                Me.mnuNavSlope.Down = True
            Case ViewType.eViewType.Elevation
                Me.mnuNavElevation.Down = True
            Case ViewType.eViewType.Inputs
                Me.mnuNavInputs.Down = True
        End Select

        Me.moInputs.UpdateData()
        Me.moResults.UpdateData()

        ' UpdateLanguage resets the title to the bare analysis name, so SetView has to run after
        ' it to add the view name.
        UpdateLanguage()

        Me.SetView()

        Me.EnableControls()


        MyBase.RoutineAccessAllowed = lbSavedState

    End Sub

    ''' <summary>
    ''' Update language
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()

        MyBase.UpdateLanguage()

        Me.lblTitle.Text = My.Resources.Strings.AnalysisAPS
        Me.btnAnalyze.Text = My.Resources.Strings.Analyze

        Me.btnApplyOffsets.Text = My.Resources.Strings.ApplyOffsets
        ' The width is recalculated after the text is set, because the caption's length differs
        ' between languages.
        Me.btnApplyOffsets.Width = Me.btnApplyOffsets.CalcBestSize().Width
        Me.btnNavigate.Text = My.Resources.Strings.Navigate
        Me.mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)
        ' The Elevation and Slope menu captions come from the Shifted and Filtered chart types,
        ' not from the view names.
        Me.mnuNavCorrelation.Caption = ChartType.ToString(ChartType.eChartType.Correlation)
        Me.mnuNavElevation.Caption = ChartType.ToString(ChartType.eChartType.Shifted)
        Me.mnuNavSlope.Caption = ChartType.ToString(ChartType.eChartType.Filtered)

        Me.moInputs.UpdateLanguage()
        Me.moResults.UpdateLanguage()

    End Sub

End Class
End Namespace

' Hosts the smoothness-assurance analysis screen: one analysis object drives five child panels
' stacked in pnlContent, a ribbon group, an Analyze and a Grind button, and a navigation dropdown.
' UpdateData fetches the analysis from the project, UpdateView feeds the selected view's data to a
' child panel, SetView shows that panel and sets the title, and EnableControls recomputes button
' states and menu captions from the analysis results. Analyze and Grind run on a worker thread, so
' analysis events can arrive off the UI thread and are marshalled back with Invoke. The Ready flag
' is cleared while views are rebuilt so that navigation clicks in that window are ignored.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Common.Analyses.SAM.ViewType
Imports ZaldaTix.Languages
Imports LORDATIX.UI.Win
Imports ZaldaTix.Wpf

Friend Class ucSAMMain

    ''' <summary>
    ''' Prefix for telemetry activity names, giving for example "ucSAMMain.btnAnalyze_Click".
    ''' </summary>
    Private Const csName As String = NameOf(ucSAMMain)

    ''' <summary>
    ''' Child panels created once in the constructor and docked into pnlContent by Initialize;
    ''' several view types share one panel and differ only in the data UpdateView passes to it.
    ''' </summary>
    Private ReadOnly moFormInputs As ucSAMInputs
    Private ReadOnly moFormGrinding As ucSAMGrinding
    Private ReadOnly moFormFixedResults As ucSAMFixedResults
    Private ReadOnly moFormContinuousResults As ucSAMContinuousResults
    Private ReadOnly moFormHistogramResults As ucSAMHistogram

    ''' <summary>
    ''' WithEvents, so the Handles clauses below follow whatever object is assigned here; assigning
    ''' Nothing in ClearData detaches them from the old analysis.
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis
    ''' <summary>
    ''' Built in code rather than by the designer, and placed into tblNavigation by Initialize.
    ''' </summary>
    Private WithEvents btnGrind As New DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Raised by the analysis, possibly from the worker thread that Task.Run uses in
    ''' btnAnalyze_Click and btnGrind_Click, so each branch checks InvokeRequired before touching
    ''' controls.
    ''' </summary>
    Private Sub moAnalysis_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles moAnalysis.PropertyChanged
        Select Case e.PropertyName
            Case "CanGrind", "Grinded"
                If Me.InvokeRequired Then
                    Invoke(Sub() EnableControls())
                Else
                    EnableControls()
                End If
            Case "Analyzed"
                If Me.InvokeRequired Then
                    ' This branch runs on the worker thread: the reads of moAnalysis and the
                    ' assignment to SelectedView happen there, and only the control updates are
                    ' marshalled with Invoke.
                    If moAnalysis.Analyzed Then
                        Invoke(Sub() moFormGrinding.UpdateData())
                        Invoke(Sub() EnableControls())
                    Else
                        ' Avoid a scenario in which EnableControls is called directly from SetView
                        ' and then again when Analyzed becomes False.
                        If moAnalysis.SelectedView <> ViewType.eViewType.Inputs Then
                            moAnalysis.SelectedView = ViewType.eViewType.Inputs
                            Invoke(Sub() SetView())
                        End If
                    End If
                    ' Runs for both outcomes, so when Analyzed is True EnableControls executes a
                    ' second time after the call inside the If.
                    Invoke(Sub() EnableControls())
                Else
                    If moAnalysis.Analyzed Then
                        moFormGrinding.UpdateData()
                    Else
                        ' Avoid a scenario in which EnableControls is called directly from SetView
                        ' and then again when Analyzed becomes False.
                        If moAnalysis.SelectedView <> ViewType.eViewType.Inputs Then
                            moAnalysis.SelectedView = ViewType.eViewType.Inputs
                            SetView()
                        End If
                    End If
                    EnableControls()
                End If
            Case "CanAnalyze"
                If Me.InvokeRequired Then
                    Invoke(Sub() EnableControls())
                Else
                    EnableControls()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' When the analysis becomes unanalyzed while a result view is showing, the screen falls back
    ''' to Inputs, because result views need results; SetView already ends with EnableControls.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged
        If Not moAnalysis.Analyzed AndAlso moAnalysis.SelectedView <> ViewType.eViewType.Inputs Then
            moAnalysis.SelectedView = ViewType.eViewType.Inputs
            SetView()
        ElseIf Not moAnalysis.Analyzed Then
            EnableControls()
        End If
        ' Always runs, so on the unanalyzed paths EnableControls executes more than once; the
        ' calls are repeatable because it only recomputes states from the analysis.
        EnableControls()
    End Sub

#Region "Menu Nav Handlers"

    Private Sub mnuNavigateContinousShortResults_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavShortContinuous1.ItemClick
        ' Ready is False while SetView or UpdateData rebuild the screen, so a click raised during
        ' that window is dropped instead of re-entering SetView.
        If Not Me.Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.ContinuousShortResults
        SetView()
    End Sub

    Private Sub mnuNavigateFixedResults_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavFixedInterval1.ItemClick
        If Not Me.Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.FixedResults
        SetView()
    End Sub

    Private Sub mnuNavigateInputs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavInputs.ItemClick
        If Not Me.Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.Inputs
        SetView()
    End Sub

    Private Sub mnuNavContinuousLongResults_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavLongContinuous1.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.ContinuousLongResults
        SetView()
    End Sub

    Private Sub mnuNavGrinding_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavGrinding.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.Grinding
        SetView()
    End Sub

    Private Sub mnuNavHistogramShort_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavShortContinuousHistogram1.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.HistogramShort
        SetView()
    End Sub

    Private Sub mnuNavHistogramLong_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavLongContinuousHistogram1.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.HistogramLong
        SetView()
    End Sub
    Private Sub mnuNavSecondResultsContinuousLong_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavLongContinuous2.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.SecondResultsContinuousLong
        SetView()
    End Sub

    Private Sub mnuNavSecondResultsContinuousShort_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavShortContinuous2.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.SecondResultsContinuousShort
        SetView()
    End Sub

    Private Sub mnuNavSecondResultsFixedInterval_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavFixedInterval2.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.SecondResultsFixedInterval
        SetView()
    End Sub

    Private Sub mnuNavSecondResultsHistogramLong_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavLongContinuousHistogram2.ItemClick

        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.SecondResultsHistogramLong
        SetView()
    End Sub

    Private Sub mnuNavSecondResultsHistogramShort_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles mnuNavShortContinuousHistogram2.ItemClick
        If Not Ready Then Return
        moAnalysis.SelectedView = ViewType.eViewType.SecondResultsHistogramShort
        SetView()
    End Sub
#End Region
    ''' <summary>
    ''' An unknown key is ignored; on a match the template is loaded into the current analysis and
    ''' UpdateData rebinds the panels to the reloaded state.
    ''' </summary>
    Private Sub TemplateSelectedHandler(asKey As String) Handles MyBase.TemplateSelected
        Dim loTemplate As AnalysisTemplate = Nothing
        If Workspace.AnalysisTemplates.TryGetValue(asKey, loTemplate) Then
            Me.moAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo)
            UpdateData()
        End If
    End Sub


    ''' <summary>
    ''' Only creates the children and wires the button clicks; docking, layout and ribbon setup wait
    ''' for Initialize, which needs the ribbon control.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        moFormInputs = New ucSAMInputs
        moFormGrinding = New ucSAMGrinding
        moFormFixedResults = New ucSAMFixedResults
        moFormContinuousResults = New ucSAMContinuousResults
        moFormHistogramResults = New ucSAMHistogram

        ' btnAnalyze comes from the designer and btnGrind from a field initializer, and neither
        ' has a Handles clause on its click handler, so both are attached here.
        AddHandler btnAnalyze.Click, AddressOf btnAnalyze_Click
        AddHandler btnGrind.Click, AddressOf btnGrind_Click

    End Sub

    ''' <summary>
    ''' Recomputes every button and menu state from moAnalysis, so it can be called after any
    ''' change. Example: Analyzed False, Validate True, view Inputs gives Analyze enabled and
    ''' Navigate disabled; once Analyzed is True, Analyze turns off and Navigate turns on.
    ''' </summary>
    Private Sub EnableControls()

        Dim llGrindingSelected = (moAnalysis.SelectedView = ViewType.eViewType.Grinding)
        ' The report item belongs to the shared ribbon, so it is only changed while this screen is
        ' visible.
        If Visible Then
            moRibbonPageGroup.Ribbon.Items("tbbReport").Enabled = moAnalysis.Analyzed
        End If

        'Verify Can Calculate
        btnAnalyze.Enabled = Not moAnalysis.Analyzed AndAlso moAnalysis.Validate AndAlso moAnalysis.SelectedView = ViewType.eViewType.Inputs

        ' Verify can grind.
        If llGrindingSelected Then
            moAnalysis.ValidateGrinding()
            btnGrind.Enabled = moAnalysis.CanGrind
        Else
            btnGrind.Enabled = False
        End If

        ' Navigate dropdown

        btnNavigate.Enabled = moAnalysis.Analyzed
        mnuNavFixedInterval1.Enabled = moAnalysis.Analyzed
        mnuNavShortContinuous1.Enabled = moAnalysis.Analyzed
        mnuNavLongContinuous1.Enabled = moAnalysis.Analyzed
        mnuNavGrinding.Enabled = moAnalysis.Analyzed

        'Short Continuous 
        If moAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item2, False) Then
            'two profiles
            mnuNavShortContinuous1.Caption = ViewType.ToString(ViewType.eViewType.ContinuousShortResults) + " - " + Languages.Strings.LeftProfile
            mnuNavShortContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavShortContinuousHistogram1.Caption = ViewType.ToString(ViewType.eViewType.HistogramShort) + " - " + Languages.Strings.LeftProfile
            mnuNavShortContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always

            mnuNavShortContinuous2.Caption = ViewType.ToString(ViewType.eViewType.ContinuousShortResults) + " - " + Languages.Strings.RightProfile
            mnuNavShortContinuous2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavShortContinuousHistogram2.Caption = ViewType.ToString(ViewType.eViewType.HistogramShort) + " - " + Languages.Strings.RightProfile
            mnuNavShortContinuousHistogram2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            ' Single-profile or empty case; the second-profile items are hidden after this inner
            ' If in both sub-cases.
            If moAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item1, False) Then
                'single profile
                mnuNavShortContinuous1.Caption = ViewType.ToString(ViewType.eViewType.ContinuousShortResults)
                mnuNavShortContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                mnuNavShortContinuousHistogram1.Caption = ViewType.ToString(ViewType.eViewType.HistogramShort)
                mnuNavShortContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always

            Else
                'no short continuous results
                mnuNavShortContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                mnuNavShortContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

            End If

            mnuNavShortContinuous2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            mnuNavShortContinuousHistogram2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If

        'Long Continuous 
        If moAnalysis.Results.ContainsKey(eSAMResultType.ContinuousLong, eSAMResultItemNumber.Item2, False) Then
            'two profiles
            mnuNavLongContinuous1.Caption = ViewType.ToString(ViewType.eViewType.ContinuousLongResults) + " - " + Languages.Strings.LeftProfile
            mnuNavLongContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavLongContinuousHistogram1.Caption = ViewType.ToString(ViewType.eViewType.HistogramLong) + " - " + Languages.Strings.LeftProfile
            mnuNavLongContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavLongContinuous2.Caption = ViewType.ToString(ViewType.eViewType.ContinuousLongResults) + " - " + Languages.Strings.RightProfile
            mnuNavLongContinuous2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavLongContinuousHistogram2.Caption = ViewType.ToString(ViewType.eViewType.HistogramLong) + " - " + Languages.Strings.RightProfile
            mnuNavLongContinuousHistogram2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            If moAnalysis.Results.ContainsKey(eSAMResultType.ContinuousLong, eSAMResultItemNumber.Item1, False) Then
                'single profile
                mnuNavLongContinuous1.Caption = ViewType.ToString(ViewType.eViewType.ContinuousLongResults)
                mnuNavLongContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                mnuNavLongContinuousHistogram1.Caption = ViewType.ToString(ViewType.eViewType.HistogramLong)
                mnuNavLongContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Else
                'no long continuous results
                mnuNavLongContinuous1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                mnuNavLongContinuousHistogram1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If

            mnuNavLongContinuous2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            mnuNavLongContinuousHistogram2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If


        'Fixed 
        If moAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item2, False) Then
            'two profiles
            mnuNavFixedInterval1.Caption = ViewType.ToString(ViewType.eViewType.FixedResults) + " - " + Languages.Strings.LeftProfile
            mnuNavFixedInterval1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            mnuNavFixedInterval2.Caption = ViewType.ToString(ViewType.eViewType.FixedResults) + " - " + Languages.Strings.RightProfile
            mnuNavFixedInterval2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            If moAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item1, False) Then
                'single profile
                mnuNavFixedInterval1.Caption = ViewType.ToString(ViewType.eViewType.FixedResults)
                mnuNavFixedInterval1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            Else
                mnuNavFixedInterval1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If

            mnuNavFixedInterval2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If

        UpdateValidation()

    End Sub

    ''' <summary>
    ''' Every control in pnlContent is cast to IContentControl by the For Each, so each child added
    ''' there must implement it or the loop throws InvalidCastException.
    ''' </summary>
    Public Overrides Sub Hide()

        Me.Visible = False
        Me.Enabled = False

        For Each item As IContentControl In pnlContent.Controls
            item.Hide()
        Next

        ' The ribbon group is shared with the host ribbon, so it is hidden together with the
        ' screen and shown again in Show.
        moRibbonPageGroup.Visible = False
    End Sub

    ''' <summary>
    ''' Captions are set first so the buttons carry their text before layout; the grinding child is
    ''' initialized last because it takes moRibbonPageGroup, which MyBase.Initialize is handed
    ''' first.
    ''' </summary>
    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        UpdateLanguage()

        ' Add grinding button
        btnGrind.Height = btnAnalyze.Height
        btnGrind.Margin = btnAnalyze.Margin
        ' Adds one AutoSize column, moves btnNavigate into the new last column and puts btnGrind
        ' at column 2, row 0. For example, with three columns the count becomes four, btnNavigate
        ' lands in column 3 and btnGrind in column 2.
        Me.tblNavigation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNavigation.ColumnCount += 1
        Me.tblNavigation.SetColumn(Me.btnNavigate, tblNavigation.ColumnCount - 1)
        Me.tblNavigation.Controls.Add(Me.btnGrind, 2, 0)
        btnNavigate.Visible = True
        Me.btnNavigate.DropDownControl = Me.mnuNav
        Me.AllowStandalone250Filter = True

        'Use Add/New to populate the pnlContent collection.
        moFormInputs.Dock = DockStyle.Fill
        moFormFixedResults.Dock = DockStyle.Fill
        moFormContinuousResults.Dock = DockStyle.Fill
        moFormGrinding.Dock = DockStyle.Fill
        moFormHistogramResults.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moFormInputs)
        pnlContent.Controls.Add(moFormFixedResults)
        pnlContent.Controls.Add(moFormContinuousResults)
        pnlContent.Controls.Add(moFormGrinding)
        pnlContent.Controls.Add(moFormHistogramResults)
        moFormInputs.Initialize(Nothing)

        moRibbonPageGroup.AllowMinimize = False
        moRibbonPageGroup.ShowCaptionButton = False
        moRibbonPageGroup.Visible = False

        ' The group joins the first ribbon page but stays hidden until Show makes it visible.
        aoRibbon.Pages(0).Groups.Add(moRibbonPageGroup)

        MyBase.Initialize(aoRibbon)

        moFormGrinding.Initialize(moRibbonPageGroup)

    End Sub

    ''' <summary>
    ''' Loads the data for moAnalysis.SelectedView, presses the matching menu item, shows the
    ''' matching child and builds the title from that item's caption. The caption is the one set by
    ''' the last EnableControls call, since EnableControls runs only at the end here.
    ''' </summary>
    Private Sub SetView()

        Dim lsTitle = ""
        Dim loSelectedForm As IContentControl = Nothing

        Me.Ready = False

        ' Data is pushed into the child before it is shown, so the panel never appears with the
        ' previous view's data. Inputs and Grinding have no case in UpdateView and keep their own
        ' data.
        UpdateView(moAnalysis.SelectedView)

        Select Case moAnalysis.SelectedView
            Case ViewType.eViewType.FixedResults
                mnuNavFixedInterval1.Down = True
                lsTitle = mnuNavFixedInterval1.Caption
                loSelectedForm = moFormFixedResults
            ' Example: SecondResultsFixedInterval reuses moFormFixedResults, which UpdateView just
            ' filled with Item2 comparisons, and the title becomes the AnalysisSA text plus the
            ' right-profile caption.
            Case ViewType.eViewType.SecondResultsFixedInterval
                mnuNavFixedInterval2.Down = True
                lsTitle = mnuNavFixedInterval2.Caption
                loSelectedForm = moFormFixedResults
            Case ViewType.eViewType.Grinding
                mnuNavGrinding.Down = True
                lsTitle = mnuNavGrinding.Caption
                loSelectedForm = moFormGrinding
            Case ViewType.eViewType.Inputs
                mnuNavInputs.Down = True
                lsTitle = mnuNavInputs.Caption
                loSelectedForm = moFormInputs
            Case ViewType.eViewType.ContinuousLongResults
                mnuNavLongContinuous1.Down = True
                lsTitle = mnuNavLongContinuous1.Caption
                loSelectedForm = moFormContinuousResults
            Case ViewType.eViewType.SecondResultsContinuousLong
                mnuNavLongContinuous2.Down = True
                lsTitle = mnuNavLongContinuous2.Caption
                loSelectedForm = moFormContinuousResults
            Case ViewType.eViewType.ContinuousShortResults
                mnuNavShortContinuous1.Down = True
                lsTitle = mnuNavShortContinuous1.Caption
                loSelectedForm = moFormContinuousResults
            Case ViewType.eViewType.SecondResultsContinuousShort
                mnuNavShortContinuous2.Down = True
                lsTitle = mnuNavShortContinuous2.Caption
                loSelectedForm = moFormContinuousResults
            Case ViewType.eViewType.HistogramLong
                mnuNavLongContinuousHistogram1.Down = True
                lsTitle = mnuNavLongContinuousHistogram1.Caption
                loSelectedForm = moFormHistogramResults
            Case ViewType.eViewType.SecondResultsHistogramLong
                mnuNavLongContinuousHistogram2.Down = True
                lsTitle = mnuNavLongContinuousHistogram2.Caption
                loSelectedForm = moFormHistogramResults
            Case ViewType.eViewType.HistogramShort
                mnuNavShortContinuousHistogram1.Down = True
                lsTitle = mnuNavShortContinuousHistogram1.Caption
                loSelectedForm = moFormHistogramResults
            Case ViewType.eViewType.SecondResultsHistogramShort
                mnuNavShortContinuousHistogram2.Down = True
                lsTitle = mnuNavShortContinuousHistogram2.Caption
                loSelectedForm = moFormHistogramResults
        End Select

        ' Set back before the child is shown and EnableControls runs, so clicks raised by those
        ' steps are handled again.
        Me.Ready = True

        ' Hides every other child first, so at most one panel stays visible even when the selected
        ' one was already showing.
        For Each loForm As IContentControl In pnlContent.Controls
            If Not ReferenceEquals(loForm, loSelectedForm) Then
                loForm.Hide()
            End If
        Next
        ' SelectedView must match one of the cases above; otherwise loSelectedForm stays Nothing and this
        ' call throws NullReferenceException.
        loSelectedForm.Show()

        lblTitle.Text = Languages.Strings.AnalysisSA + ": " + lsTitle

        EnableControls()

    End Sub

    ''' <summary>
    ''' Makes the screen and its ribbon group visible and shows the child for the current view, but,
    ''' unlike SetView, loads no data and keeps the title; SelectedView must be one of the listed
    ''' values for loForm to be set.
    ''' </summary>
    Public Overrides Sub Show(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

        Dim loForm As IContentControl = Nothing

        Me.Enabled = True
        Me.Visible = True

        moRibbonPageGroup.Visible = True

        ' These shared ribbon buttons are disabled while this screen is active, and the report
        ' button is enabled here.
        aoRibbon.Items("btnLeft").Enabled = False
        aoRibbon.Items("btnCenter").Enabled = False
        aoRibbon.Items("btnRight").Enabled = False
        aoRibbon.Items("btnAll").Enabled = False
        aoRibbon.Items("btnClear").Enabled = False
        aoRibbon.Items("tbbReport").Enabled = True

        Select Case moAnalysis.SelectedView
            Case ViewType.eViewType.FixedResults, ViewType.eViewType.SecondResultsFixedInterval
                loForm = moFormFixedResults
            Case ViewType.eViewType.Grinding
                loForm = moFormGrinding
            Case ViewType.eViewType.Inputs
                loForm = moFormInputs
            Case ViewType.eViewType.ContinuousLongResults, ViewType.eViewType.SecondResultsContinuousLong
                loForm = moFormContinuousResults
            Case ViewType.eViewType.ContinuousShortResults, ViewType.eViewType.SecondResultsContinuousShort
                loForm = moFormContinuousResults
            Case ViewType.eViewType.HistogramShort, ViewType.eViewType.SecondResultsHistogramShort,
                ViewType.eViewType.HistogramLong, ViewType.eViewType.SecondResultsHistogramLong
                loForm = moFormHistogramResults
        End Select

        For Each loLoadedFor As IContentControl In pnlContent.Controls
            If Not ReferenceEquals(loLoadedFor, loForm) Then
                loLoadedFor.Hide()
            End If
        Next

        loForm.Show()

        ' Because Visible is already True, this call resets the report item to Analyzed, so it
        ' stays enabled only when results exist.
        EnableControls()

    End Sub

    ''' <summary>
    ''' After this, moAnalysis is Nothing, so the next UpdateData takes the full SetView path;
    ''' methods that read moAnalysis must not run before then.
    ''' </summary>
    Public Overrides Sub ClearData()

        moAnalysis = Nothing
        IAnalysis = Nothing

        moFormInputs.ClearData()
        moFormFixedResults.ClearData()
        moFormContinuousResults.ClearData()
        moFormHistogramResults.ClearData()
        moFormGrinding.ClearData()

    End Sub

    ''' <summary>
    ''' Fetches the analysis from the project each time. The first call, or the first after
    ''' ClearData, runs SetView to select the panel, press the menu item and set the title; later
    ''' calls only refresh the current view's data through UpdateView.
    ''' </summary>
    Public Overrides Sub UpdateData()

        Ready = False

        IAnalysis = Common.Workspace.Project.Analyses(Common.eAnalysisType.SmoothnessAssurance)

        If moAnalysis Is Nothing Then
            ' The WithEvents assignment hooks the Handles clauses to this object before SetView
            ' reads it.
            moAnalysis = DirectCast(IAnalysis, ZaldaTix.Common.Analyses.SAM.Analysis)
            SetView()
        Else
            moAnalysis = DirectCast(IAnalysis, ZaldaTix.Common.Analyses.SAM.Analysis)
            UpdateView(moAnalysis.SelectedView)
        End If

        moFormInputs.UpdateData()
        moFormGrinding.UpdateData()

        Ready = True

    End Sub

    ''' <summary>
    ''' Chooses the result family from the comparison type and passes the matching comparisons to
    ''' the child for aView; Inputs and Grinding have no case, so nothing is loaded for them here.
    ''' </summary>
    Private Sub UpdateView(ByVal aView As ViewType.eViewType)

        Dim leResultType As eSAMResultType
        Dim loResults As IReadOnlyDictionary(Of SAMResultKey, TGClass)

        ' For None, leResultType keeps the default value of eSAMResultType (zero).
        Select Case moAnalysis.ComparisonInputs.ComparisonType.GetValue
            Case ComparisonType.eComparisonType.RawProfile
                leResultType = eSAMResultType.FilteredProfile
            Case ComparisonType.eComparisonType.Profilograph
                leResultType = eSAMResultType.Profilograph
            Case ComparisonType.eComparisonType.RollingStraightedge
                leResultType = eSAMResultType.RollingStraightedge
            Case ComparisonType.eComparisonType.None
        End Select

        Select Case aView
            Case ViewType.eViewType.FixedResults
                ' With combined profiles the comparisons are fetched without an item number,
                ' otherwise only Item1's; the child is told Item1 either way.
                If moAnalysis.SelectedFixedInterval.IsCombinedProfiles Then
                    loResults = moAnalysis.Results.GetComparisons(leResultType)
                Else
                    loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item1)
                End If
                moFormFixedResults.UpdateData(eSAMResultItemNumber.Item1, loResults)
            Case ViewType.eViewType.SecondResultsFixedInterval
                ' Second-profile views always fetch Item2 comparisons, whatever the
                ' combined-profiles setting.
                loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item2)
                moFormFixedResults.UpdateData(eSAMResultItemNumber.Item2, loResults)
            Case ViewType.eViewType.ContinuousLongResults
                If moAnalysis.SelectedLongContinuous.IsCombinedProfiles Then
                    loResults = moAnalysis.Results.GetComparisons(leResultType)
                Else
                    loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item1)
                End If
                moFormContinuousResults.UpdateData(eSAMResultItemNumber.Item1, eContinuousType.LongContinuous, loResults)
            Case ViewType.eViewType.SecondResultsContinuousLong
                loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item2)
                moFormContinuousResults.UpdateData(eSAMResultItemNumber.Item2, eContinuousType.LongContinuous, loResults)
            Case ViewType.eViewType.ContinuousShortResults
                If moAnalysis.SelectedShortContinuous.IsCombinedProfiles Then
                    loResults = moAnalysis.Results.GetComparisons(leResultType)
                Else
                    loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item1)
                End If
                moFormContinuousResults.UpdateData(eSAMResultItemNumber.Item1, eContinuousType.ShortContinuous, loResults)
            Case ViewType.eViewType.SecondResultsContinuousShort
                loResults = moAnalysis.Results.GetComparisons(leResultType, eSAMResultItemNumber.Item2)
                moFormContinuousResults.UpdateData(eSAMResultItemNumber.Item2, eContinuousType.ShortContinuous, loResults)
            ' Histogram panels are given only the continuous type and item number and no
            ' comparison dictionary, so they read their data elsewhere.
            Case ViewType.eViewType.HistogramLong
                moFormHistogramResults.UpdateData(eContinuousType.LongContinuous, eSAMResultItemNumber.Item1)
            Case ViewType.eViewType.SecondResultsHistogramLong
                moFormHistogramResults.UpdateData(eContinuousType.LongContinuous, eSAMResultItemNumber.Item2)
            Case ViewType.eViewType.HistogramShort
                moFormHistogramResults.UpdateData(eContinuousType.ShortContinuous, eSAMResultItemNumber.Item1)
            Case ViewType.eViewType.SecondResultsHistogramShort
                moFormHistogramResults.UpdateData(eContinuousType.ShortContinuous, eSAMResultItemNumber.Item2)
        End Select

    End Sub

    ''' <summary>
    ''' Only fixed captions are set here; the result menu captions depend on how many profiles
    ''' exist, so EnableControls sets them.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()

        MyBase.UpdateLanguage()

        moRibbonPageGroup.Text = Languages.Strings.Analysis
        btnAnalyze.Text = Languages.Strings.Analyze
        btnNavigate.Text = Languages.Strings.Navigate
        btnGrind.Text = Languages.Strings.Grind

        mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)
        mnuNavGrinding.Caption = ViewType.ToString(ViewType.eViewType.Grinding)

        moFormInputs.UpdateLanguage()
        moFormContinuousResults.UpdateLanguage()
        moFormGrinding.UpdateLanguage()
        moFormHistogramResults.UpdateLanguage()

    End Sub

    ''' <summary>
    ''' Async Sub event handler: the status window stays up while AnalyzeBeforeGrinding runs on a
    ''' thread-pool thread, and the code after the Await resumes on the UI thread, so it can touch
    ''' controls directly.
    ''' </summary>
    Private Async Sub btnAnalyze_Click(sender As Object, e As EventArgs)

        Dim loStatusVM As StatusVM = New StatusVM() With {.Message = Languages.Strings.Analyze}
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(loStatusVM, Me.ParentForm)
        loStatus.Show()

        ' StartActivity can return Nothing, so the check uses ?.; a Nothing result counts as False
        ' in the If and skips the tags.
        Using lsTelemetry As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(btnAnalyze_Click)}")

            If lsTelemetry?.IsAllDataRequested Then
                If moAnalysis.SelectedShortContinuous IsNot Nothing Then
                    lsTelemetry.SetTag("Short continuous", moAnalysis.SelectedShortContinuous.RideQualityIndex.ToString)
                End If
                If moAnalysis.SelectedLongContinuous IsNot Nothing Then
                    lsTelemetry.SetTag("Long continuous", moAnalysis.SelectedLongContinuous.RideQualityIndex.ToString)
                End If
                If moAnalysis.SelectedFixedInterval IsNot Nothing Then
                    lsTelemetry.SetTag("Fixed interval", moAnalysis.SelectedFixedInterval.RideQualityIndex.ToString)
                End If
            End If

            Try
                Await Task.Run(Function() moAnalysis.AnalyzeBeforeGrinding(Workspace.Project.Files, Workspace.Project.CreateUnitInfo))
            Catch
                ' A run that throws counts as failed: the analysis stays unanalyzed.
            End Try

        End Using

        ' Success is read from Analyzed rather than from the call, and an exception caught above
        ' takes the same failure path.
        If moAnalysis.Analyzed Then
            moFormGrinding.UpdateData()
            EnableControls()
            loStatus.Hide()
        Else
            ' The status window is hidden before the message box so the box is not shown behind
            ' it.
            loStatus.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as btnAnalyze_Click, but runs Grind, records no tags and judges the outcome by
    ''' Grinded.
    ''' </summary>
    Private Async Sub btnGrind_Click(sender As Object, e As EventArgs)

        Dim loStatusVM As StatusVM = New StatusVM() With {.Message = Languages.Strings.Grinding}
        Dim loStatus = Wpf.WpfHost.CreateStatusWindow(loStatusVM, Me.ParentForm)
        loStatus.Show()

        Using lsTelemetry As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(btnGrind_Click)}")

            Await Task.Run(Function() moAnalysis.Grind(Workspace.Project.Files, Workspace.Project.CreateUnitInfo))

        End Using

        ' On success the grinding panel reloads before EnableControls, which rereads CanGrind
        ' through ValidateGrinding when the Grinding view is selected.
        If moAnalysis.Grinded Then
            moFormGrinding.UpdateData()
            EnableControls()
            loStatus.Hide()
        Else
            loStatus.Hide()
            WindowsUtils.ShowMessageBox(Me, Languages.Strings.AnalysisFailed, Languages.Strings.ZaldaTix, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If

    End Sub

End Class

Option Strict On
Option Explicit On 


#Region "IMPORTS"

' Microsoft
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon


' ZaldaTix
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.OWL
Imports My.Resources

#End Region

Namespace ZaldaTix.WinForms
  ''' <summary>
  ''' Operational Window Level (OWL) main user control
  ''' </summary>
  ''' <remarks>inherited from analysis control</remarks>
  Partial Friend NotInheritable Class ucOWLMain
    Inherits IAnalysisControl

#Region "Enums"

    ''' <summary>
    ''' Specifies the background action to perform
    ''' </summary>
    Private Enum eBackgroundAction As Integer
      ''' <summary>
      ''' These values are passed to RunWorkerAsync and echoed back through e.Result. This lets
      ''' RunWorkerCompleted tell which job finished. Any other value falls through both Case Else
      ''' branches and does nothing.
      ''' </summary>
      AnalyzeBG = 1
      Grind = 2
      CreateDefaultStrategy = 3
    End Enum

#End Region

#Region "Constructor"

    Friend Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' set grind button height to the analysis button height
      Me.btnGrind.Height = Me.btnAnalyze.Height
      ' The grind button copies the analyze button's height and margin so the two line up in the
      ' same row.
      Me.btnGrind.Margin = Me.btnAnalyze.Margin

      ' add the analyze click handler
      AddHandler Me.btnAnalyze.Click, AddressOf Me.btnAnalyze_Click

    End Sub


#End Region

#Region "Initialization"

    ''' <summary>
    ''' Initialization step 2, occurs when UI is about to get shown
    ''' </summary>
    ''' <param name="pRibbon">ribbon control that will contain the custom tabs and buttons
    ''' </param>
    Friend Overrides Sub Initialize(pRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)

      ' rearrange the table layout from base control
      Me.lrStatus = New frmStatus
      ' This runs before UpdateData, when moAnalysis is still Nothing, so the label shows only the
      ' analysis name.
      Me.UpdateLanguage()
      ' setup the panels and layout options
      Me.tlpAnalysis.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
      ' The column count is raised before SetColumn so the navigate button can move into the new
      ' last column. This frees column 2 for the grind button.
      Me.tlpAnalysis.ColumnCount += 1
      Me.tlpAnalysis.SetColumn(Me.btnNavigate, Me.tlpAnalysis.ColumnCount - 1)
      Me.tlpAnalysis.Controls.Add(Me.btnGrind, 2, 0)
      Me.btnNavigate.Visible = True
      Me.btnNavigate.DropDownControl = Me.mnuNav
      ' add existing user controls
      Me.ucOWLInputs.Dock = System.Windows.Forms.DockStyle.Fill
      Me.ucOWLResults.Dock = System.Windows.Forms.DockStyle.Fill
      Me.ucOWLGrinding.Dock = System.Windows.Forms.DockStyle.Fill

      Me.pnlControl.Controls.Add(Me.ucOWLInputs)
      Me.pnlControl.Controls.Add(Me.ucOWLResults)
      Me.pnlControl.Controls.Add(Me.ucOWLGrinding)
      ' All three views start hidden. SetView later shows exactly one.
      Me.ucOWLInputs.Visible = False
      Me.ucOWLResults.Visible = False
      Me.ucOWLGrinding.Visible = False
      Me.ucOWLInputs.Initialize(Nothing)

      ' take out the min/max button and header from the ribbon
      Me.rgAnalysis.AllowMinimize = False
      Me.rgAnalysis.ShowCaptionButton = False
      ' The group stays hidden until Show makes it visible.
      Me.rgAnalysis.Visible = False

      ' add the group to the ribbon
      pRibbon.Pages.Item(0).Groups.Add(Me.rgAnalysis)

      ' initialize base control
      MyBase.Initialize(pRibbon)

      ' add button texts and images
      Me.tbbAutoGrind.Caption = Strings.AutoGrind
      Me.tbbAutoGrind.LargeGlyph = My.Resources.Resources.sd
      Me.tbbAutoGrind.RibbonStyle = RibbonItemStyles.Large


      Me.tbbStrategy.LargeGlyph = My.Resources.Resources.se
      Me.tbbStrategy.MenuDrawMode = MenuDrawMode.LargeImagesText
      Me.tbbStrategy.RibbonStyle = RibbonItemStyles.Large

      Me.rgAnalysis.ItemLinks.Add(Me.tbbAutoGrind)
      Me.rgAnalysis.ItemLinks.Add(Me.tbbStrategy)

      ' Apply is added with a group break and Default right after it. These two become links 0 and
      ' 1, which CloseUp preserves.
      Me.tbbStrategy.ItemLinks.Add(Me.tbbStrategyApply, True)

      Me.tbbStrategy.ItemLinks.Add(Me.tbbStrategyDefault)

      ' Both fixed items share one handler. The strategy each applies depends only on the
      ' Description set during Popup.
      AddHandler Me.tbbStrategyApply.ItemClick, AddressOf Me.StrategyItemApply_ItemClick

      AddHandler Me.tbbStrategyDefault.ItemClick, AddressOf Me.StrategyItemApply_ItemClick


      Me.tbbLocations.Caption = Strings.Locations
      Me.tbbLocations.LargeGlyph = My.Resources.Resources.sc
      Me.tbbLocations.RibbonStyle = RibbonItemStyles.Large

      Me.tbbLocationsEnable.Caption = Strings.GrindingLocationsEnable

      Me.tbbLocationsDisable.Caption = Strings.GrindingLocationsDisable

      Me.rgAnalysis.ItemLinks.Add(Me.tbbLocations)

      Me.tbbLocations.ItemLinks.Add(Me.tbbLocationsEnable)
      Me.tbbLocations.ItemLinks.Add(Me.tbbLocationsDisable)
    End Sub


#End Region

#Region "User Interface Actions"

    ''' <summary>
    ''' Hides the analysis control and its components
    ''' </summary>
    Friend Overrides Sub Hide()
      ' The ribbon group is hidden together with the control so its buttons do not stay on the
      ' shared ribbon.
      Me.rgAnalysis.Visible = False
      MyBase.Visible = False
      MyBase.Enabled = False
    End Sub

    ''' <summary>
    ''' Sets the ribbon toolbar pages to disabled
    ''' </summary>
    Friend Overrides Sub Show(pRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
      MyBase.Enabled = True
      MyBase.Visible = True
      Me.rgAnalysis.Visible = True
      ' These shared ribbon items are disabled while this analysis is shown. EnableControls then
      ' sets this control's own buttons.
      pRibbon.Items.Item("tbbaAnalysisProfile").Enabled = False
      pRibbon.Items.Item("tbbaNavigate").Enabled = False
      pRibbon.Items.Item("tbbaOneGrind").Enabled = False
      pRibbon.Items.Item("tbbaGrindingSubmenu").Enabled = False
      pRibbon.Items.Item("tbbaProcessingStrategies").Enabled = False
      Me.EnableControls()
    End Sub


#End Region

#Region "Results Codes"

    ''' <summary>
    ''' Loads the results
    ''' </summary>
    ''' <remarks>used after analysis is run to refresh results and children user controls</remarks>
    Private Sub LoadResults()

      ' start with the results
      Me.ucOWLResults.UpdateData()

      'then refresh the grinding setup and results
      Me.ucOWLGrinding.UpdateData()

      Me.EnableControls()
    End Sub

#End Region

#Region "Analysis State"

    ''' <summary>
    ''' Sets the control visible based off the selected view
    ''' </summary>
    Private Sub SetView()

      'hide all analysis views
      Me.ucOWLInputs.Visible = False
      Me.ucOWLResults.Visible = False
      Me.ucOWLGrinding.Visible = False

      ' list of available views depending on the state
      Select Case Me.moAnalysis.SelectedView.GetValue()
        Case ViewType.eViewType.Inputs
          ' input panel
          Me.ucOWLInputs.Visible = True
        Case ViewType.eViewType.Results
          ' results
          Me.ucOWLResults.Visible = True
        Case ViewType.eViewType.Grinding
          ' grinding procedure
          Me.ucOWLGrinding.Visible = True
      End Select

      ' deselect all options
      Me.CanNavigate = False

      ' set selected option
      Select Case Me.moAnalysis.SelectedView.GetValue()
        ' The three navigation buttons share GroupIndex 1, so setting one Down releases the
        ' others. CanNavigate is False here, so the navigation handlers ignore any click raised
        ' meanwhile and do not re-enter SetView.
        Case ViewType.eViewType.Results
          Me.mnuNavResults.Down = True
        Case ViewType.eViewType.Grinding
          Me.mnuNavGrinding.Down = True
        Case ViewType.eViewType.Inputs
          Me.mnuNavInputs.Down = True

      End Select


      'turns the menus on again
      Me.CanNavigate = True

      ' update the analysis label
      Me.lblAnalysis.Text = String.Concat(Strings.AnalysisOWL, ucSAM.STR_COLON_DELIMITER, Me.moAnalysis.SelectedView.ToString)

      ' and its controls
      Me.EnableControls()


    End Sub


#End Region

#Region "Clear Data"

    ''' <summary>
    ''' Clears the data in the analysis control and its components
    ''' </summary>
    Friend Overrides Sub ClearData()
      ' clear data on this analysis control and its components
      Me.moAnalysis = Nothing
      ' The base class field is cleared too, since both fields refer to the same analysis.
      MyBase.moAnalaysis = Nothing
      Me.ucOWLInputs.ClearData()
      Me.ucOWLResults.ClearData()
      Me.ucOWLGrinding.ClearData()
    End Sub


#End Region

#Region "Update Data"

    ''' <summary>
    ''' Updates data from common object and its components
    ''' </summary>
    Friend Overrides Sub UpdateData()

      ' disable the tool selectors
      Me.CanNavigate = False

      ' track analysis changes
      Me.moAnalaysis = Application.Project.Analyses.Item(AnalysisType.eAnalysisType.OWL)
      ' Assigning the WithEvents field moves the StateChanged handler to the newly fetched
      ' analysis. The cast fails if the stored analysis is not an OWL analysis.
      Me.moAnalysis = CType(Me.moAnalaysis, ZaldaTix.Common.Analyses.OWL.Analysis)

      'update the views
      Me.SetView()

      Me.ucOWLInputs.UpdateData()

      ' then the results
      Me.LoadResults()

      ' enable the tool selectors
      Me.CanNavigate = True
    End Sub

#End Region

#Region "Update Language"

    ''' <summary>
    ''' Updates language in the analysis control and its components
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()

      MyBase.UpdateLanguage()

      ' update the analysis tab group
      Me.rgAnalysis.Text = Strings.Analysis
      If Me.moAnalysis Is Nothing Then
        Me.lblAnalysis.Text = Strings.AnalysisOWL
      Else
        Me.lblAnalysis.Text = String.Concat(Strings.AnalysisOWL, ucSAM.STR_COLON_DELIMITER, Me.moAnalysis.SelectedView.ToString)
      End If

      'update the analyze button
      Me.btnAnalyze.Text = Strings.Analyze

      ' update the inputs button
      Me.btnNavigate.Text = Strings.Navigate

      ' grind button
      Me.btnGrind.Text = Strings.Grind

      ' update the grinding strategy stuff
      Me.tbbStrategy.Caption = Strings.GrindingStrategy

      Me.tbbStrategyDefault.Caption = Strings.GrindingStrategyDefault

      Me.tbbStrategyApply.Caption = Strings.OneGrind

      Me.tbbStrategyNew.Caption = Strings.NewGrindingStrategy

      Me.mnuNavInputs.Caption = ViewType.ToString(ViewType.eViewType.Inputs)

      Me.mnuNavResults.Caption = ViewType.ToString(ViewType.eViewType.Results)

      Me.mnuNavGrinding.Caption = ViewType.ToString(ViewType.eViewType.Grinding)

      ' update the controls text
      Me.ucOWLInputs.UpdateLanguage()
      Me.ucOWLResults.UpdateLanguage()
      Me.ucOWLGrinding.UpdateLanguage()

    End Sub


#End Region

#Region "Privates"

    ''' <summary>
    ''' the container object for all OWL analysis controls
    ''' </summary>
    Private WithEvents moAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis

#End Region

#Region "Controls"

    ''' <summary>
    ''' the child shared inputs control, inherited from Analysis
    ''' </summary>
    Private ucOWLInputs As New ucOWLInputs


    ''' <summary>
    ''' the child OWL grinding control
    ''' </summary>
    Private ucOWLGrinding As New ucOWLGrinding

    ''' <summary>
    ''' the child OWL results control
    ''' </summary>
    Private ucOWLResults As New ucOWLResults

    ' the grind button placed beside the analyze button
    Private WithEvents btnGrind As New SimpleButton
    Private WithEvents tbbAutoGrind As New BarButtonItem
    Private WithEvents tbbLocations As New BarSubItem
    Private WithEvents tbbLocationsEnable As New BarButtonItem
    Private WithEvents tbbLocationsDisable As New BarButtonItem

    ' the grinding strategy subitems
    Private WithEvents tbbStrategy As New BarSubItem
    ''' <summary>
    ''' These two are not WithEvents; their click handler is attached with AddHandler in Initialize.
    ''' </summary>
    Private tbbStrategyDefault As New BarButtonItem
    Private tbbStrategyApply As New BarButtonItem
    Private WithEvents tbbStrategyNew As New BarButtonItem

#End Region

#Region "Strategy management"

    ''' <summary>
    ''' Chooses a different strategy
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub StrategyItemApply_ItemClick(sender As Object, e As ItemClickEventArgs)
      ' A fixed Apply or Default link sits directly in tbbStrategy, whose Description is never
      ' set, so its own caption is logged. A per-strategy Apply link sits in a submenu whose
      ' Description holds the strategy key, so the submenu caption (the strategy name) is logged
      ' instead.
      If e.Link.OwnerItem.Description.Length = 0 Then
        'log
        Utils.AddTrace("ucOWLMain", "StrategyItemApply", e.Link.Caption)
      Else
        'log
        Utils.AddTrace("ucOWLMain", "StrategyItemApply", e.Link.OwnerItem.Caption)
      End If
      Me.ucOWLGrinding.FinishEditing()

      ' get the grinding setup
      Me.moAnalysis.GrindingSetup.StrategyKey.SetValue(e.Item.Description)

      ' info changed, so, clear 
      Me.moAnalysis.ClearAGAnalysis()

      ' dynamically update the actual display of the grinding procedure sheet
      Me.ucOWLGrinding.UpdateData()
    End Sub

    ''' <summary>
    ''' Deletes a custom strategy
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub StrategyItemDelete_ItemClick(sender As Object, e As ItemClickEventArgs)
      If LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Strings.StrategyDeleteConfirm + vbNewLine + e.Link.OwnerItem.Caption + "?", Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
        'log
        Utils.AddTrace("ucOWLMain", "StrategyItemDelete", e.Link.OwnerItem.Caption)


        ' get the grinding setup
        Me.moAnalysis.GrindingSetup.Strategies.Remove(e.Link.OwnerItem.Description)
        ' The selection is always reset to the one-grind strategy, even when a different strategy
        ' was deleted. This keeps StrategyKey from pointing at the removed key.
        Me.moAnalysis.GrindingSetup.StrategyKey.SetValue(Me.moAnalysis.GrindingSetup.Strategies.OneGrindStrategy.Key)
        ' info changed, so, clear 
        Me.moAnalysis.ClearAGAnalysis()
        'make sure the control has the right strategy selected

        Me.ucOWLGrinding.UpdateData()
      End If
    End Sub


    Private Sub tbbStrategyManageRename_ItemClick(sender As Object, e As ItemClickEventArgs)
      Dim lsStrategy As String = Me.moAnalysis.GrindingSetup.Strategies.Item(e.Item.Description).Name.GetValue
      lsStrategy = InputBox(String.Empty, String.Empty, lsStrategy)
      ' InputBox returns an empty string when cancelled, so Cancel or a blank entry leaves the
      ' name unchanged.
      If lsStrategy.Length <> 0 Then
        ' log
        Utils.AddTrace("ucOWLMain", "StrategyItemRename", lsStrategy)

        ' set the new name for the strategy
        Me.moAnalysis.GrindingSetup.Strategies.Item(e.Item.Description).Name.SetValue(lsStrategy)
      End If

    End Sub


    ''' <summary>
    ''' Clear the strategies sub menu after closing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbbStrategy_CloseUp(sender As Object, e As EventArgs) Handles tbbStrategy.CloseUp
      ' Runs backwards so that each RemoveAt leaves the lower indices in place. Only the first two
      ' links, Apply and Default from Initialize, are kept. Everything Popup added, including the
      ' New item, is dropped here so the next Popup rebuilds the list without duplicates. With two
      ' or fewer links the loop does not run.
      For liCount As Integer = Me.tbbStrategy.ItemLinks.Count - 1 To 2 Step -1
        Me.tbbStrategy.ItemLinks.RemoveAt(liCount)
      Next
    End Sub

    ''' <summary>
    ''' Creates a new strategy
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbbStrategyNew_ItemClick(sender As Object, e As ItemClickEventArgs) Handles tbbStrategyNew.ItemClick
      Dim lsNewStrategy As String
      Dim lsStrategy As String
      'log
      Utils.AddTrace("ucOWLMain", "NewStrategy")

      lsNewStrategy = InputBox(Strings.NewStrategyNameHint, , String.Empty)
      ' Cancel or a blank name creates nothing. Editing is finished and the strategy cloned only
      ' after a name is given.
      If lsNewStrategy.Length > 0 Then
        'clear 
        Me.ucOWLGrinding.FinishEditing()
        ' clones the current strategy
        lsStrategy = Me.moAnalysis.GrindingSetup.Strategies.Clone(Me.moAnalysis.GrindingSetup.StrategyKey.GetValue)

        ' set the new name and make it the current strategy
        Me.moAnalysis.GrindingSetup.Strategies.Item(lsStrategy).Name.SetValue(lsNewStrategy)
        Me.moAnalysis.GrindingSetup.StrategyKey.SetValue(lsStrategy)


        ' dynamically update the actual display of the grinding procedure sheet
        Me.ucOWLGrinding.UpdateData()
      End If
    End Sub

    ''' <summary>
    ''' Adds strategies dynamically to the Grinding strategy sub menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tbbStrategy_Popup(sender As Object, e As EventArgs) Handles tbbStrategy.Popup
      Dim loMenu As BarSubItem
      Dim loItem As BarButtonItem

      ' enable/disable the default strategy button
      Me.tbbStrategyDefault.Enabled = Me.moAnalysis.AutoGrindingDone

      ' These keys are refreshed on every popup so the fixed Apply and Default items always
      ' resolve to the current strategies.
      Me.tbbStrategyApply.Description = Me.moAnalysis.GrindingSetup.Strategies.OneGrindStrategy.Key
      Me.tbbStrategyDefault.Description = Me.moAnalysis.GrindingSetup.Strategies.DefaultStrategy.Key

      'loop through each strategy
      For Each lloStrategy As GrindingStrategy In Me.moAnalysis.GrindingSetup.Strategies
        ' first check for viewlevel
        If lloStrategy.AllowEdit.GetValue AndAlso lloStrategy.FileKey.GetValue = Me.moAnalysis.SelectedProfiles(0).FileKey.GetValue AndAlso (lloStrategy.Name.Length <> 0) Then
          ' generate a menu button for each strategy
          loMenu = New BarSubItem
          ' Only editable strategies belonging to the first selected profile's file, and having a
          ' name, get a submenu.
          loMenu.Caption = lloStrategy.Name.GetValue
          loMenu.Description = lloStrategy.Key
          ' insert it at the single grind item and add it before the rest of the items
          Me.tbbStrategy.ItemLinks.Add(loMenu, Me.tbbStrategy.ItemLinks.Count = 2)

          ' generate the edit radio button
          loItem = New BarButtonItem
          loItem.Caption = Strings.Apply
          ' Every child button carries the strategy key in Description because its handler reads
          ' the key from there, not from the menu text.
          loItem.Description = lloStrategy.Key
          AddHandler loItem.ItemClick, AddressOf Me.StrategyItemApply_ItemClick
          loMenu.ItemLinks.Add(loItem)
          loItem = New BarButtonItem
          loItem.Caption = Strings.Rename
          loItem.Description = lloStrategy.Key
          AddHandler loItem.ItemClick, AddressOf tbbStrategyManageRename_ItemClick
          loMenu.ItemLinks.Add(loItem)
          loItem = New BarButtonItem
          loItem.Caption = Strings.Delete
          loItem.Description = lloStrategy.Key
          AddHandler loItem.ItemClick, AddressOf StrategyItemDelete_ItemClick
          loMenu.ItemLinks.Add(loItem)
        End If
      Next
      ' New is appended after the custom strategies on every popup. CloseUp removes it again, so
      ' it is never linked twice.
      Me.tbbStrategy.ItemLinks.Add(Me.tbbStrategyNew)

      ' begin a new group
      Me.tbbStrategyNew.Links.Item(0).BeginGroup = True

    End Sub

#End Region

#Region "Class Events"

    ''' <summary>
    ''' An analysis that loses its results cannot stay on the results or grinding view, so the view
    ''' is forced back to inputs.
    ''' </summary>
    Private Sub moAnalysis_StateChanged() Handles moAnalysis.StateChanged

      ' if the analysis has no results and is past the inputs level
      If Not Me.moAnalysis.Analyzed AndAlso
         Me.moAnalysis.SelectedView.GetValue <> ViewType.eViewType.Inputs Then

        ' move the view to the inputs level
        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Inputs)
        ' and sets the control visible based off the selected view
        Me.SetView()

      ElseIf Me.moAnalysis.Analyzed Then
        ' analysis has been calculated, refresh
        Me.LoadResults()
      Else
        ' only enable controls
        Me.EnableControls()
      End If

    End Sub

#End Region

#Region "Building Workers"

    Private Sub moBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles moBackgroundWorker.DoWork
      Select Case CType(e.Argument, eBackgroundAction)
        Case eBackgroundAction.AnalyzeBG
          Me.moAnalysis.AnalyzeBG()
        Case eBackgroundAction.CreateDefaultStrategy
          Me.moAnalysis.CreateDefaultGrindingStrategy()
        Case eBackgroundAction.Grind
          ' AnalyzeAG runs only if Grind reports success. The completion handler then checks
          ' Ground to choose between results and the failure message.
          If Me.moAnalysis.Grind Then
            Me.moAnalysis.AnalyzeAG()
          End If
        Case Else
          ' nothing to do here
      End Select
      ' The argument is echoed back as the result because RunWorkerCompleted has no other way to
      ' know which action ran.
      e.Result = e.Argument
    End Sub

    Private Sub moBackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
      If e.Error IsNot Nothing Then
        ' the background action failed, so there is no result to read
        Me.lrStatus.HideDialog()
        ' show the user analysis failed
        LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End If
      Select Case CType(e.Result, eBackgroundAction)
        Case eBackgroundAction.AnalyzeBG
          If Me.moAnalysis.Analyzed Then
            ' analysis has been calculated, refresh
            Me.LoadResults()
            ' set the view to results
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Results)
            ' move the view to the results
            Me.SetView()
            ' close the status form
            Me.lrStatus.HideDialog()
          Else
            ' The status dialog is hidden before the warning, so the message box is not left
            ' behind it.
            Me.lrStatus.HideDialog()
            ' show the user analysis failed
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
          End If
        Case eBackgroundAction.CreateDefaultStrategy
          'info changed, so, clear 
          Me.moAnalysis.ClearAGAnalysis()

          Me.ucOWLGrinding.UpdateData()

          Me.lrStatus.HideDialog()
        Case eBackgroundAction.Grind
          If Me.moAnalysis.Ground Then
            ' analysis has been calculated, refresh
            Me.LoadResults()
            ' set the view to results
            Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Results)
            ' move the view to the results
            Me.SetView()
            ' close the status form
            Me.lrStatus.HideDialog()
          Else
            ' DoEvents lets the hide be processed before the modal warning box opens.
            Me.lrStatus.HideDialog()
            ' let pending messages run
            System.Windows.Forms.Application.DoEvents()
            ' show the user analysis failed
            LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Strings.AnalysisFailed, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
          End If
        Case Else
          ' nothing to do
      End Select
    End Sub

#End Region

#Region " Analyze "

    ''' <summary>
    ''' Runs the OWL analysis
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAnalyze_Click(sender As Object, e As EventArgs)

      Utils.AddTrace("ucOWLMain", Me.btnAnalyze.Name, String.Empty)

      ' run the analysis in the background
      Me.moBackgroundWorker.RunWorkerAsync(eBackgroundAction.AnalyzeBG)

      ' The worker is started before the status dialog is shown. Each completion branch calls
      ' HideDialog, so the dialog closes whether the action succeeds or fails.
      Me.lrStatus.ShowDialog(Me.ParentForm, Strings.ZaldaTix, Strings.Analyze)


    End Sub


#End Region

#Region " Grind "

    ''' <summary>
    ''' Runs the grinding
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnGrind_Click(sender As Object, e As EventArgs) Handles btnGrind.Click
      Utils.AddTrace("ucOWLMain", "btnGrind", String.Empty)

      ' run the grinding in the background
      Me.moBackgroundWorker.RunWorkerAsync(eBackgroundAction.Grind)

      ' set the status bar
      Me.lrStatus.ShowDialog(Me.ParentForm, Strings.ZaldaTix, Strings.Grinding)
    End Sub

#End Region

#Region "Navigation menu"

    ''' <summary>
    ''' Navigates to the table of results
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mnuNavigateContinousShortResults_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavResults.ItemClick
      If Me.CanNavigate Then
        'log
        Utils.AddTrace("ucOWLMain", "Results")
        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Results)
        ' move the view to the results
        Me.SetView()
      End If
    End Sub
    ''' <summary>
    ''' Navigates to the input panel when clicking button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mnuNavigateInputs_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavInputs.ItemClick
      If Me.CanNavigate Then
        'log
        Utils.AddTrace("ucOWLMain", "Inputs")
        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Inputs)
        ' move the view to the inputs
        Me.SetView()
      End If
    End Sub


    ''' <summary>
    ''' Navigates to the grinding procedure
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mnuNavGrinding_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuNavGrinding.ItemClick
      If Me.CanNavigate Then
        'log
        Utils.AddTrace("ucOWLMain", "OWLGrindingProcedure")

        Me.moAnalysis.SelectedView.SetValue(ViewType.eViewType.Grinding)
        ' move the view to the grinding procedure
        Me.SetView()
      End If
    End Sub
#End Region

#Region "Execute processing strategies"

    ''' <summary>
    ''' Creates the default grinding strategy
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="pArgs"></param>
    Private Sub tbbAutoGrind_ItemClick(sender As Object, pArgs As ItemClickEventArgs) Handles tbbAutoGrind.ItemClick
      ' log user manipulating the grind setup
      Utils.AddTrace("ucOWLMain", "tbbAutoGrind_ItemClick")

      ' run a background work for default strategy analysis
      Me.moBackgroundWorker.RunWorkerAsync(eBackgroundAction.CreateDefaultStrategy)

      ' show the status form
      Me.lrStatus.ShowDialog(Me.ParentForm, Strings.ZaldaTix, "AutoGrind")
    End Sub

    Private Sub tbbLocationsDisable_ItemClick(sender As Object, pArgs As ItemClickEventArgs) Handles tbbLocationsDisable.ItemClick
      ' log user manipulating the grind setup
      Utils.AddTrace("ucOWLMain", "tbbLocationsDisable_ItemClick")

      ' disables all locations
      For Each loLocation As GrindingLocation In Me.moAnalysis.GrindingSetup.SelectedStrategy.GrindingLocations
        ' This changes only the selected strategy's locations. With no locations, only the refresh
        ' happens.
        loLocation.Enabled.SetValue(False)
      Next

      ' dynamically update the actual display of the grinding procedure sheet
      Me.ucOWLGrinding.UpdateData()
    End Sub

    Private Sub tbbLocationsEnable_ItemClick(sender As Object, pArgs As ItemClickEventArgs) Handles tbbLocationsEnable.ItemClick
      ' log user manipulating the grind setup
      Utils.AddTrace("ucOWLMain", "tbbLocationsEnable_ItemClick")

      ' enables all locations
      For Each loLocation As GrindingLocation In Me.moAnalysis.GrindingSetup.SelectedStrategy.GrindingLocations
        loLocation.Enabled.SetValue(True)
      Next

      ' dynamically update the actual display of the grinding procedure sheet
      Me.ucOWLGrinding.UpdateData()
    End Sub


#End Region

#Region "Templates and Selected View"

    ''' <summary>
    ''' Handles what happens when a template is selected
    ''' </summary>
    ''' <param name="sender"></param>
    Private Sub ucSAMMain_TemplateSelected(sender As String) Handles MyBase.TemplateSelected
      ' The template is loaded first, and then everything is refreshed from the project.
      Me.moAnalysis.LoadFromTemplate(Application.Project.CreateUnitInfo)
      ' reupdate the info with the project level changes
      Me.UpdateData()
    End Sub


#End Region

#Region "Visibility and Enable controls"

    Private Sub EnableControls()
      Dim lbEnableGrindling As Boolean = (Me.moAnalysis.SelectedView.GetValue = ViewType.eViewType.Grinding)

      ' any time the analysis is performed the results become available
      If MyBase.Visible Then
        ' The shared ribbon item is changed only while this control is visible, so a hidden
        ' instance leaves it alone.
        Me.rgAnalysis.Ribbon.Items("tbbaAnalysisLongTermResults").Enabled = Me.moAnalysis.Analyzed
      End If

      ' enable calculate button
      If Not Me.moAnalysis.Analyzed AndAlso
         Me.moAnalysis.Validate AndAlso
         Me.moAnalysis.SelectedView.GetValue = ViewType.eViewType.Inputs Then
        ' Analyze is offered only for an unanalyzed, valid analysis on the inputs view.
        Me.btnAnalyze.Enabled = True
      Else
        Me.btnAnalyze.Enabled = False
      End If

      ' only enable the grind button on the grinding view of an analyzed, not yet ground analysis
      Me.btnGrind.Enabled = If(Not Me.moAnalysis.Analyzed OrElse Me.moAnalysis.Ground, False, lbEnableGrindling)

      ' only enable navigate button if there is an analysis
      Me.btnNavigate.Enabled = Me.moAnalysis.Analyzed

      ' only enable the results and grinding only if analysis has happened
      Me.mnuNavResults.Enabled = Me.moAnalysis.Analyzed
      ' Results and grinding views can be reached only after a successful analysis.
      Me.mnuNavGrinding.Enabled = Me.moAnalysis.Analyzed

      ' auto grind is available only once on the grinding view
      Me.tbbAutoGrind.Enabled = If(Me.moAnalysis.AutoGrindingDone, False, lbEnableGrindling)

      ' disable the strategy selection if no analysis is done
      Me.tbbStrategy.Enabled = If(Not Me.moAnalysis.Analyzed, False, lbEnableGrindling)

      ' Unlike the other grinding items, Locations depends only on the current view.
      Me.tbbLocations.Enabled = lbEnableGrindling

      Me.UpdateValidation()

    End Sub

#End Region


  End Class
End Namespace

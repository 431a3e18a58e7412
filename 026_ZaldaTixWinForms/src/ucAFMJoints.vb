' Shows the joints and cracks found by the automated faulting analysis as a tree of profiles and
' their segments. Picking a profile node shows a read-only joint spacing table and spacing chart
' for the whole profile. Picking a segment node shows an editable grid of that segment's joints,
' plus spacing and location charts. Grid edits and the Add Joint and Add Crack ribbon buttons
' write back to the analysis, recompute joint spacing, clear the faulting results and reload.
' IsLoaded is set to False during each rebuild so that grid and tree events raised by the rebuild
' are ignored.
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Win.Analyses.AFM
Imports DevExpress.XtraGrid.Views
Imports System.Globalization
Imports DevExpress.Utils
Imports LORDATIX
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAFMJoints

#Region " PRIVATE VARIABLES "
  ''' <summary>
  ''' Set in UpdateData and released in ClearData. Its JointsSelectedProfileKey and
  ''' JointsSelectedSegmentKey hold the current tree selection, and every reload and print handler
  ''' reads them.
  ''' </summary>
  Private _Analysis As Common.Analyses.AFM.Analysis
  ''' <summary>
  ''' In segment view, column 0 holds the joint key, 1 the enabled flag, 2 the location and 3 the
  ''' note ListItem. The cell handler reads the row by these positions, so CreateJointsTable must
  ''' keep this column order.
  ''' </summary>
  Private _Table As DataTable
  ''' <summary>
  ''' The ribbon buttons are created here rather than in the designer. Initialize adds them to a
  ''' ribbon group, and Show and Hide switch their visibility.
  ''' </summary>
  Private WithEvents tbbAddJoint As New DevExpress.XtraBars.BarButtonItem
  Private WithEvents tbbAddCrack As New DevExpress.XtraBars.BarButtonItem
#End Region

#Region " CONSTRUCTOR "

  Public Sub New()
    InitializeComponent()
  End Sub

#End Region

#Region " GRID EVENTS "

  ''' <summary>
  ''' Copies all three editable fields from the row back to the joint whose key is in column 0 of
  ''' the selected segment, not only the cell that changed. e.RowHandle is used directly as an index
  ''' into _Table.Rows.
  ''' </summary>
  Private Sub gvJoints_CellValueChanged(ByVal sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvJoints.CellValueChanged
    If IsLoaded Then
      Dim row As DataRow = _Table.Rows(e.RowHandle)
      Utils.AddTrace(Name, "Description Changed", e.RowHandle.ToString(CultureInfo.InvariantCulture) & ":" & e.Column.Name & ":" & e.Value.ToString())

      Dim joint As Common.Analyses.AFM.Joint = _Analysis.Segments(_Analysis.JointsSelectedProfileKey.GetValue()).Item(_Analysis.JointsSelectedSegmentKey.GetValue()).Joints(CStr(row(0)))
      joint.Enabled.SetValue(CBool(row(1)))
      joint.Location.SetValue(CDbl(row(2)))
      joint.JointNote.SetValue(DirectCast(row(3), ListItem(Of JointNoteType.eJointNote)).Value)
      _Analysis.CalculateJointSpacing()
      _Analysis.ClearFaultingAnalysis()
      ' Rebuilds _Table, so the row reference above becomes stale. The reload also shows the
      ' recalculated values in column 4.
      LoadJoints()
    End If
  End Sub

  ''' <summary>
  ''' PostEditor commits the editor's value at once, so CellValueChanged runs on each checkbox click
  ''' instead of waiting for the cell to lose focus.
  ''' </summary>
  Private Sub chkEnabled_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnabled.EditValueChanged
    If IsLoaded Then gvJoints.PostEditor()
  End Sub

  ''' <summary>
  ''' Same as above for the note dropdown, so picking Joint or Crack takes effect immediately.
  ''' </summary>
  Private Sub ddDescription_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddDescription.SelectedIndexChanged
    If IsLoaded Then gvJoints.PostEditor()
  End Sub

#End Region

#Region " HELPER METHODS "

  ''' <summary>
  ''' Profile-level view. It hides the joint location chart, draws spacing for the whole profile and
  ''' makes the grid non-editable.
  ''' </summary>
  Private Sub LoadSegmentStats()
    IsLoaded = False
    gvJoints.BeginDataUpdate()
    gvJoints.OptionsBehavior.Editable = False
    gvJoints.Columns.Clear()
    _Table = Nothing

    'chart
    chartJoints.Visible = False
    Charts.DrawJointSpacingForProfile(chartSpacing.Chart, _Analysis.JointsSelectedProfileKey.GetValue(), False)
    ' An empty profile key means nothing is selected, so the grid is left with no data source.
    If _Analysis.JointsSelectedProfileKey.Length > 0 Then
      _Table = ZaldaTix.Reports.Analyses.AFMGenerator.CreateJointSpacingTable(_Analysis, _Analysis.JointsSelectedProfileKey.GetValue(), LORDATIX.ControlChars.CrLf)
      grdJoints.DataSource = _Table
      gvJoints.PopulateColumns()
      gvJoints.Columns(0).Visible = False
      gvJoints.Columns(1).OptionsColumn.AllowEdit = False
      gvJoints.Columns(2).OptionsColumn.AllowEdit = False
      gvJoints.Columns(3).OptionsColumn.AllowEdit = False
      gvJoints.Columns(1).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
      gvJoints.Columns(2).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
      gvJoints.Columns(3).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
      grdJoints.UpdateColumnFormats()
    Else
      grdJoints.DataSource = Nothing
    End If

    gvJoints.EndDataUpdate()
    gvJoints.BestFitColumns()
    IsLoaded = True
  End Sub

  ''' <summary>
  ''' Segment-level view. It draws both charts for the selected segment and binds an editable grid
  ''' with custom editors on columns 1 to 3.
  ''' </summary>
  Private Sub LoadJoints()
    IsLoaded = False
    gvJoints.BeginDataUpdate()
    gvJoints.OptionsBehavior.Editable = True
    gvJoints.Columns.Clear()
    _Table = Nothing
    ' An empty segment key clears both charts and the grid instead of drawing.
    If _Analysis.JointsSelectedSegmentKey.Length = 0 Then
      chartSpacing.Clear()
      chartJoints.Clear()
      grdJoints.DataSource = Nothing
    Else
      Charts.DrawJointSpacingForSegment(chartSpacing.Chart, _Analysis.JointsSelectedProfileKey.GetValue(), _Analysis.JointsSelectedSegmentKey.GetValue(), False)

      Charts.DrawJointAndCrackLocationsChart(chartJoints.Chart, _Analysis.JointsSelectedProfileKey.GetValue(), _Analysis.JointsSelectedSegmentKey.GetValue(), False)
      chartJoints.Visible = True

      _Table = ZaldaTix.Reports.Analyses.AFMGenerator.CreateJointsTable(_Analysis.JointsSelectedSegment)
      grdJoints.DataSource = _Table
      gvJoints.PopulateColumns()
      gvJoints.Columns(0).Visible = False
      gvJoints.Columns(0).OptionsColumn.AllowEdit = False
      gvJoints.Columns(1).ColumnEdit = chkEnabled
      gvJoints.Columns(2).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
      gvJoints.Columns(2).ColumnEdit = txtLocation
      gvJoints.Columns(3).ColumnEdit = ddDescription
      ' ShowAlways shows the dropdown button in every row, not only in the focused cell.
      gvJoints.Columns(3).ShowButtonMode = Base.ShowButtonModeEnum.ShowAlways
      gvJoints.Columns(4).AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
      gvJoints.Columns(4).OptionsColumn.AllowEdit = False
      gvJoints.Columns(4).OptionsColumn.ReadOnly = True
      grdJoints.UpdateColumnFormats()
    End If

    ' Auto width is turned off while columns 1 and 3 are best-fitted and fixed. Turning it back on
    ' then spreads the remaining width over the other columns only.
    gvJoints.OptionsView.ColumnAutoWidth = False
    gvJoints.Columns(1).BestFit()
    gvJoints.Columns(1).OptionsColumn.FixedWidth = True
    gvJoints.Columns(3).BestFit()
    gvJoints.Columns(3).OptionsColumn.FixedWidth = True
    gvJoints.OptionsView.ColumnAutoWidth = True

    gvJoints.EndDataUpdate()
    IsLoaded = True
  End Sub

  ''' <summary>
  ''' UpdateData builds the tree, so top-level node names are profile keys and child node names are
  ''' segment keys. The keys are stored in the analysis before reloading, because the load methods
  ''' read them from there.
  ''' </summary>
  Private Sub tvSelections_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSelections.AfterSelect
    If IsLoaded Then
      Utils.AddTrace(Name, "tvSelections_AfterSelect", e.Node.Text)
      If Not e.Node.Parent Is Nothing Then
        'leaf node = segment
        _Analysis.JointsSelectedProfileKey.SetValue(e.Node.Parent.Name)
        _Analysis.JointsSelectedSegmentKey.SetValue(e.Node.Name)
        LoadJoints()
      Else
        'parent node = profile
        _Analysis.JointsSelectedProfileKey.SetValue(e.Node.Name)
        ' Clearing the segment key marks profile view for EnableControls and for the spacing print
        ' handler.
        _Analysis.JointsSelectedSegmentKey.SetValue(String.Empty)
        LoadSegmentStats()
      End If
      EnableControls()
    End If
  End Sub

  ''' <summary>
  ''' New joints are added to JointsSelectedSegment, so the add buttons are enabled only while a
  ''' segment is selected.
  ''' </summary>
  Private Sub EnableControls()
    tbbAddCrack.Enabled = _Analysis.JointsSelectedSegmentKey.Length <> 0
    tbbAddJoint.Enabled = _Analysis.JointsSelectedSegmentKey.Length <> 0
  End Sub

  ''' <summary>
  ''' Input that LORDATIX.Math.IsNumeric rejects is ignored without a message. UpdateData then
  ''' rebuilds the tree and reselects the stored keys, which reloads the grid.
  ''' </summary>
  Private Sub tbbAddJoint_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbAddJoint.ItemClick
    Dim response As String = InputBox(Common.Application.Project.LocationText)
    If LORDATIX.Math.IsNumeric(response) Then
      Utils.AddTrace(Name, "tbbAddJoint_ItemClick", response)
      Dim joint As New Common.Analyses.AFM.Joint(Common.Application.Project.UsingMetric.GetValue())
      joint.Location.SetValue(CDbl(response))
      joint.Enabled.SetValue(True)
      joint.JointNote.SetValue(JointNoteType.eJointNote.Joint)
      _Analysis.JointsSelectedSegment.Joints.Add(joint)
      _Analysis.CalculateJointSpacing()
      _Analysis.ClearFaultingAnalysis()
      UpdateData()
    End If
  End Sub

  ''' <summary>
  ''' Same steps as adding a joint, except the note is set to Crack.
  ''' </summary>
  Private Sub tbbAddCrack_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbAddCrack.ItemClick
    Dim response As String = InputBox(Common.Application.Project.LocationText)
    If LORDATIX.Math.IsNumeric(response) Then
      Utils.AddTrace(Name, "tbbAddCrack_ItemClick", response)
      Dim joint As New Common.Analyses.AFM.Joint(Common.Application.Project.UsingMetric.GetValue())
      joint.Location.SetValue(CDbl(response))
      joint.Enabled.SetValue(True)
      joint.JointNote.SetValue(JointNoteType.eJointNote.Crack)
      _Analysis.JointsSelectedSegment.Joints.Add(joint)
      _Analysis.CalculateJointSpacing()
      _Analysis.ClearFaultingAnalysis()
      UpdateData()
    End If
  End Sub

#End Region

#Region " IContentControl IMPLEMENTATION "

  ''' <summary>
  ''' Each dropdown item carries the enum as its Value, and the cell handler reads it back with
  ''' DirectCast. IsLoaded stays False until setup ends.
  ''' </summary>
  Friend Overloads Sub Initialize(ByVal ribbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
    IsLoaded = False
    tbbAddJoint.Glyph = My.Resources.Joint16
    tbbAddJoint.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
    ribbonGroup.ItemLinks.Add(tbbAddJoint)
    tbbAddCrack.Glyph = My.Resources.Crack16
    tbbAddCrack.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
    ribbonGroup.ItemLinks.Add(tbbAddCrack)

    ddDescription.Items.Clear()
    ddDescription.Items.Add(New ListItem(Of JointNoteType.eJointNote)(JointNoteType.ToString(JointNoteType.eJointNote.Joint), JointNoteType.eJointNote.Joint))
    ddDescription.Items.Add(New ListItem(Of JointNoteType.eJointNote)(JointNoteType.ToString(JointNoteType.eJointNote.Crack), JointNoteType.eJointNote.Crack))
    IsLoaded = True
  End Sub

  ''' <summary>
  ''' Shows the control and its ribbon buttons together.
  ''' </summary>
  Friend Overrides Sub Show(ByVal Control As DevExpress.XtraBars.Ribbon.RibbonControl)
    Visible = True
    tbbAddJoint.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
    tbbAddCrack.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
  End Sub

  ''' <summary>
  ''' Hides the ribbon buttons as well, so they do not act while the control is hidden.
  ''' </summary>
  Friend Overrides Sub Hide()
    Visible = False
    tbbAddJoint.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
    tbbAddCrack.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
  End Sub

  ''' <summary>
  ''' After this, handlers that use _Analysis need UpdateData to run first.
  ''' </summary>
  Friend Overrides Sub ClearData()
    chartJoints.Clear()
    _Analysis = Nothing
  End Sub

  Friend Overrides Sub UpdateData()
    _Analysis = Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.AutomatedFaulting)

    'set the location column's edit mask based on project measurement type
    If Common.Application.Project.UsingMileposts.GetValue() Then
      ' Milepost mask: digits optionally followed by a plus and more digits, for example "12+345".
      txtLocation.Mask.EditMask = "[0-9]+([+][0-9]+)?"
    Else
      Select Case Common.Application.Project.DistanceUnit
        Case eUnit.Feet
          'limit length of the "b" in "a+b" to 4
          txtLocation.Mask.EditMask = "\d+(\+?|\+\d{1,4})$"
        Case eUnit.Meters
          'limit length of the "b" in "a+b" to 4
          txtLocation.Mask.EditMask = "\d+(\+?|\+\d{1,4})$"
        ' Same mask as for feet and meters. A DistanceUnit not listed in this Select Case leaves
        ' the previous mask in place.
        Case eUnit.Miles, eUnit.Kilometers
          'limit length of the "b" in "a+b" to 4
          txtLocation.Mask.EditMask = "\d+(\+?|\+\d{1,4})$"
      End Select
    End If

    ' When no joints were found, the tree is left as it was and only the joint location chart is
    ' cleared.
    If _Analysis.JointsFound Then
      Dim snode As TreeNode
      tvSelections.Nodes.Clear()
      ' One node per actual selection, keyed by the profile key and titled with its expanded
      ' title. Segment child nodes are keyed by segment key.
      For Each sp As Common.SelectedProfile In _Analysis.ActualSelections
        Dim es As Common.ExpandedSelection = sp.Expand(_Analysis.FilesReadOnly)
        snode = tvSelections.Nodes.Add(sp.Key, es.Title)
        For Each s As Common.Analyses.AFM.Segment In _Analysis.Segments(sp.Key)
          snode.Nodes.Add(s.Key, s.ToString(es.File))
        Next
      Next

      Dim nodes() As TreeNode
      ' Find searches every level by node name, and the first match is selected. Setting
      ' SelectedNode raises AfterSelect, which loads the profile or segment view while IsLoaded is
      ' True.
      If _Analysis.JointsSelectedSegmentKey.Length = 0 Then
        nodes = tvSelections.Nodes.Find(_Analysis.JointsSelectedProfileKey.GetValue(), True)
      Else
        nodes = tvSelections.Nodes.Find(_Analysis.JointsSelectedSegmentKey.GetValue(), True)
      End If
      If nodes.Length <> 0 Then
        tvSelections.SelectedNode = nodes(0)
        nodes(0).EnsureVisible()
      End If
    Else
      chartJoints.Clear()
    End If
    UpdateLanguage()
    EnableControls()
  End Sub

  Friend Overrides Sub UpdateLanguage()
    tbbAddCrack.Caption = My.Resources.Strings.AddCrack
    tbbAddJoint.Caption = My.Resources.Strings.AddJoint
    chartJoints.UpdateStrings()
  End Sub

#Region " CHART SERIALIZATION "

  ''' <summary>
  ''' Redraws the joint location chart on the print chart, using the same selection keys and passing
  ''' True as the last argument.
  ''' </summary>
  Private Sub chartJoints_DrawChartForPrinting(ByVal e As ChartEx) Handles chartJoints.DrawChartForPrinting
    Charts.DrawJointAndCrackLocationsChart(e, _Analysis.JointsSelectedProfileKey.GetValue(), _Analysis.JointsSelectedSegmentKey.GetValue(), True)
  End Sub

  Private Sub chartSpacing_DrawChartForPrinting(ByVal e As ChartEx) Handles chartSpacing.DrawChartForPrinting
    ' Chooses the profile or segment spacing chart by the same segment-key test that the tree
    ' selection uses.
    If _Analysis.JointsSelectedSegmentKey.Length = 0 Then
      Charts.DrawJointSpacingForProfile(e, _Analysis.JointsSelectedProfileKey.GetValue(), True)
    Else
      Charts.DrawJointSpacingForSegment(e, _Analysis.JointsSelectedProfileKey.GetValue(), _Analysis.JointsSelectedSegmentKey.GetValue(), True)
    End If
  End Sub

#End Region

#End Region

End Class
End Namespace

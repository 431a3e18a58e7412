<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucOWLResults
#Region " Component Designer generated code "

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.grdBeforeGrinding = New DXGridEx()
    Me.grdBeforeGrindingView = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colStart = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colStop = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.grdAfterGrinding = New DXGridEx()
    Me.grdAfterGrindingView = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.colStartAG = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.colStopAG = New DevExpress.XtraGrid.Columns.GridColumn()
    Me.chartComparison = New ZaldaTix.WinForms.ucChart()
    Me.tblGrids = New System.Windows.Forms.TableLayoutPanel()
    Me.grpBefore = New DevExpress.XtraEditors.GroupControl()
    Me.grpAfter = New DevExpress.XtraEditors.GroupControl()
    Me.chartContinuous = New ZaldaTix.WinForms.ucChart()
    Me.tblCharts = New System.Windows.Forms.TableLayoutPanel()
    CType(Me.grdBeforeGrinding, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdBeforeGrindingView, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdAfterGrinding, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdAfterGrindingView, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tblGrids.SuspendLayout()
    CType(Me.grpBefore, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpBefore.SuspendLayout()
    CType(Me.grpAfter, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpAfter.SuspendLayout()
    Me.tblCharts.SuspendLayout()
    Me.SuspendLayout()
    '
    'grdBeforeGrinding
    '
    Me.grdBeforeGrinding.AllowCopy = True
    Me.grdBeforeGrinding.AllowPaste = False
    Me.grdBeforeGrinding.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdBeforeGrinding.Location = New System.Drawing.Point(2, 21)
    Me.grdBeforeGrinding.MainView = Me.grdBeforeGrindingView
    Me.grdBeforeGrinding.Margin = New System.Windows.Forms.Padding(0)
    Me.grdBeforeGrinding.MinimumSize = New System.Drawing.Size(0, 100)
    Me.grdBeforeGrinding.Name = "grdBeforeGrinding"
    Me.grdBeforeGrinding.Size = New System.Drawing.Size(198, 304)
    Me.grdBeforeGrinding.TabIndex = 2
    Me.grdBeforeGrinding.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdBeforeGrindingView})
    '
    'grdBeforeGrindingView
    '
    Me.grdBeforeGrindingView.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.grdBeforeGrindingView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.grdBeforeGrindingView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
    Me.grdBeforeGrindingView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStart, Me.colStop})
    Me.grdBeforeGrindingView.GridControl = Me.grdBeforeGrinding
    Me.grdBeforeGrindingView.Name = "grdBeforeGrindingView"
    Me.grdBeforeGrindingView.OptionsBehavior.Editable = False
    Me.grdBeforeGrindingView.OptionsCustomization.AllowColumnMoving = False
    Me.grdBeforeGrindingView.OptionsCustomization.AllowFilter = False
    Me.grdBeforeGrindingView.OptionsCustomization.AllowGroup = False
    Me.grdBeforeGrindingView.OptionsCustomization.AllowSort = False
    Me.grdBeforeGrindingView.OptionsFind.AllowFindPanel = False
    Me.grdBeforeGrindingView.OptionsMenu.EnableColumnMenu = False
    Me.grdBeforeGrindingView.OptionsNavigation.UseTabKey = False
    Me.grdBeforeGrindingView.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.grdBeforeGrindingView.OptionsView.AllowHtmlDrawHeaders = True
    Me.grdBeforeGrindingView.OptionsView.ShowGroupPanel = False
    Me.grdBeforeGrindingView.OptionsView.ShowIndicator = False
    '
    'colStart
    '
    Me.colStart.AppearanceCell.Options.UseTextOptions = True
    Me.colStart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Default]
    Me.colStart.Caption = "colStart"
    Me.colStart.FieldName = "Start"
    Me.colStart.Name = "colStart"
    Me.colStart.Visible = True
    Me.colStart.VisibleIndex = 0
    '
    'colStop
    '
    Me.colStop.AppearanceCell.Options.UseTextOptions = True
    Me.colStop.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Default]
    Me.colStop.Caption = "colStop"
    Me.colStop.FieldName = "Stop"
    Me.colStop.Name = "colStop"
    Me.colStop.Visible = True
    Me.colStop.VisibleIndex = 1
    '
    'grdAfterGrinding
    '
    Me.grdAfterGrinding.AllowCopy = True
    Me.grdAfterGrinding.AllowPaste = False
    Me.grdAfterGrinding.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grdAfterGrinding.Location = New System.Drawing.Point(2, 21)
    Me.grdAfterGrinding.MainView = Me.grdAfterGrindingView
    Me.grdAfterGrinding.Margin = New System.Windows.Forms.Padding(0)
    Me.grdAfterGrinding.Name = "grdAfterGrinding"
    Me.grdAfterGrinding.Size = New System.Drawing.Size(198, 303)
    Me.grdAfterGrinding.TabIndex = 4
    Me.grdAfterGrinding.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdAfterGrindingView})
    '
    'grdAfterGrindingView
    '
    Me.grdAfterGrindingView.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.grdAfterGrindingView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    Me.grdAfterGrindingView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
    Me.grdAfterGrindingView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStartAG, Me.colStopAG})
    Me.grdAfterGrindingView.GridControl = Me.grdAfterGrinding
    Me.grdAfterGrindingView.Name = "grdAfterGrindingView"
    Me.grdAfterGrindingView.OptionsBehavior.Editable = False
    Me.grdAfterGrindingView.OptionsCustomization.AllowColumnMoving = False
    Me.grdAfterGrindingView.OptionsCustomization.AllowFilter = False
    Me.grdAfterGrindingView.OptionsCustomization.AllowGroup = False
    Me.grdAfterGrindingView.OptionsCustomization.AllowSort = False
    Me.grdAfterGrindingView.OptionsFind.AllowFindPanel = False
    Me.grdAfterGrindingView.OptionsMenu.EnableColumnMenu = False
    Me.grdAfterGrindingView.OptionsNavigation.UseTabKey = False
    Me.grdAfterGrindingView.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.grdAfterGrindingView.OptionsView.AllowHtmlDrawHeaders = True
    Me.grdAfterGrindingView.OptionsView.ShowGroupPanel = False
    Me.grdAfterGrindingView.OptionsView.ShowIndicator = False
    '
    'colStartAG
    '
    Me.colStartAG.AppearanceCell.Options.UseTextOptions = True
    Me.colStartAG.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Default]
    Me.colStartAG.Caption = "colStart"
    Me.colStartAG.FieldName = "Start"
    Me.colStartAG.Name = "colStartAG"
    Me.colStartAG.Visible = True
    Me.colStartAG.VisibleIndex = 0
    '
    'colStopAG
    '
    Me.colStopAG.AppearanceCell.Options.UseTextOptions = True
    Me.colStopAG.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Default]
    Me.colStopAG.Caption = "colStop"
    Me.colStopAG.FieldName = "Stop"
    Me.colStopAG.Name = "colStopAG"
    Me.colStopAG.Visible = True
    Me.colStopAG.VisibleIndex = 1
    '
    'chartComparison
    '
    Me.chartComparison.AutoFormatAxisY = True
    Me.chartComparison.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chartComparison.InteractionEnabled = False
    Me.chartComparison.Location = New System.Drawing.Point(0, 327)
    Me.chartComparison.Margin = New System.Windows.Forms.Padding(0)
    Me.chartComparison.Name = "chartComparison"
    Me.chartComparison.ShowLogScale = False
    Me.chartComparison.ShowNavControls = True
    Me.chartComparison.ShowSync = True
    Me.chartComparison.Size = New System.Drawing.Size(543, 328)
    Me.chartComparison.SyncEnabled = False
    Me.chartComparison.TabIndex = 7
    '
    'tblGrids
    '
    Me.tblGrids.ColumnCount = 1
    Me.tblGrids.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tblGrids.Controls.Add(Me.grpBefore, 0, 0)
    Me.tblGrids.Controls.Add(Me.grpAfter, 0, 1)
    Me.tblGrids.Dock = System.Windows.Forms.DockStyle.Left
    Me.tblGrids.Location = New System.Drawing.Point(0, 0)
    Me.tblGrids.Name = "tblGrids"
    Me.tblGrids.RowCount = 2
    Me.tblGrids.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblGrids.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblGrids.Size = New System.Drawing.Size(202, 655)
    Me.tblGrids.TabIndex = 3
    '
    'grpBefore
    '
    Me.grpBefore.Controls.Add(Me.grdBeforeGrinding)
    Me.grpBefore.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpBefore.Location = New System.Drawing.Point(0, 0)
    Me.grpBefore.Margin = New System.Windows.Forms.Padding(0)
    Me.grpBefore.Name = "grpBefore"
    Me.grpBefore.Size = New System.Drawing.Size(202, 327)
    Me.grpBefore.TabIndex = 5
    Me.grpBefore.Text = "grpBefore"
    '
    'grpAfter
    '
    Me.grpAfter.Controls.Add(Me.grdAfterGrinding)
    Me.grpAfter.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpAfter.Location = New System.Drawing.Point(0, 329)
    Me.grpAfter.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
    Me.grpAfter.Name = "grpAfter"
    Me.grpAfter.Size = New System.Drawing.Size(202, 326)
    Me.grpAfter.TabIndex = 6
    Me.grpAfter.Text = "grpAfter"
    '
    'chartContinuous
    '
    Me.chartContinuous.AutoFormatAxisY = True
    Me.chartContinuous.Dock = System.Windows.Forms.DockStyle.Fill
    Me.chartContinuous.InteractionEnabled = False
    Me.chartContinuous.Location = New System.Drawing.Point(0, 0)
    Me.chartContinuous.Margin = New System.Windows.Forms.Padding(0)
    Me.chartContinuous.Name = "chartContinuous"
    Me.chartContinuous.ShowLogScale = False
    Me.chartContinuous.ShowNavControls = True
    Me.chartContinuous.ShowSync = False
    Me.chartContinuous.Size = New System.Drawing.Size(543, 327)
    Me.chartContinuous.SyncEnabled = False
    Me.chartContinuous.TabIndex = 6
    '
    'tblCharts
    '
    Me.tblCharts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tblCharts.ColumnCount = 1
    Me.tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblCharts.Controls.Add(Me.chartComparison, 0, 1)
    Me.tblCharts.Controls.Add(Me.chartContinuous, 0, 0)
    Me.tblCharts.Location = New System.Drawing.Point(203, 0)
    Me.tblCharts.Name = "tblCharts"
    Me.tblCharts.RowCount = 2
    Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.tblCharts.Size = New System.Drawing.Size(543, 655)
    Me.tblCharts.TabIndex = 5
    '
    'ucOWLResults
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.tblGrids)
    Me.Controls.Add(Me.tblCharts)
    Me.Name = "ucOWLResults"
    Me.Size = New System.Drawing.Size(746, 655)
    CType(Me.grdBeforeGrinding, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdBeforeGrindingView, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdAfterGrinding, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdAfterGrindingView, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tblGrids.ResumeLayout(False)
    CType(Me.grpBefore, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpBefore.ResumeLayout(False)
    CType(Me.grpAfter, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpAfter.ResumeLayout(False)
    Me.tblCharts.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Private WithEvents grdBeforeGrinding As DXGridEx
  Private WithEvents chartComparison As ucChart
  Private WithEvents colStart As DevExpress.XtraGrid.Columns.GridColumn
  Private WithEvents colStop As DevExpress.XtraGrid.Columns.GridColumn
  Private WithEvents grdBeforeGrindingView As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents grdAfterGrinding As DXGridEx
  Private WithEvents grdAfterGrindingView As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents colStartAG As DevExpress.XtraGrid.Columns.GridColumn
  Private WithEvents colStopAG As DevExpress.XtraGrid.Columns.GridColumn
  Private WithEvents tblGrids As System.Windows.Forms.TableLayoutPanel
  Private WithEvents chartContinuous As ucChart
  Private WithEvents tblCharts As System.Windows.Forms.TableLayoutPanel
  Private WithEvents grpBefore As DevExpress.XtraEditors.GroupControl
  Private WithEvents grpAfter As DevExpress.XtraEditors.GroupControl

#End Region
End Class

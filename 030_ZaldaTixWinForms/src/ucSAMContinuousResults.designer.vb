<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMContinuousResults
    Inherits ZaldaTix.WinForms.IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.chartComparison = New ZaldaTix.WinForms.ucChart()
        Me.tblCharts = New System.Windows.Forms.TableLayoutPanel()
        Me.ucResultsContinuous = New ZaldaTix.WinForms.ucResultsSwitcher()
        Me.tabGrids = New DevExpress.XtraTab.XtraTabControl()
        Me.tbpBefore = New DevExpress.XtraTab.XtraTabPage()
        Me.grdBefore = New ZaldaTix.WinForms.DXGridEx()
        Me.gvBefore = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colStart = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStop = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.tbpAfter = New DevExpress.XtraTab.XtraTabPage()
        Me.grdAfter = New ZaldaTix.WinForms.DXGridEx()
        Me.gvAfter = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colStartAG = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStopAG = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatAG = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.tblCharts.SuspendLayout()
        CType(Me.tabGrids, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabGrids.SuspendLayout()
        Me.tbpBefore.SuspendLayout()
        CType(Me.grdBefore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvBefore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpAfter.SuspendLayout()
        CType(Me.grdAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.chartComparison.Size = New System.Drawing.Size(496, 328)
        Me.chartComparison.SyncEnabled = False
        Me.chartComparison.TabIndex = 1
        '
        'tblCharts
        '
        Me.tblCharts.ColumnCount = 1
        Me.tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.Controls.Add(Me.ucResultsContinuous, 0, 0)
        Me.tblCharts.Controls.Add(Me.chartComparison, 0, 1)
        Me.tblCharts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblCharts.Location = New System.Drawing.Point(250, 0)
        Me.tblCharts.Name = "tblCharts"
        Me.tblCharts.RowCount = 2
        Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblCharts.Size = New System.Drawing.Size(496, 655)
        Me.tblCharts.TabIndex = 6
        '
        'ucResultsContinuous
        '
        Me.ucResultsContinuous.AllowDrop = True
        Me.ucResultsContinuous.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucResultsContinuous.Location = New System.Drawing.Point(0, 0)
        Me.ucResultsContinuous.Margin = New System.Windows.Forms.Padding(0)
        Me.ucResultsContinuous.Name = "ucResultsContinuous"
        Me.ucResultsContinuous.Size = New System.Drawing.Size(496, 327)
        Me.ucResultsContinuous.TabIndex = 0
        '
        'tabGrids
        '
        Me.tabGrids.Dock = System.Windows.Forms.DockStyle.Left
        Me.tabGrids.HeaderAutoFill = DevExpress.Utils.DefaultBoolean.[True]
        Me.tabGrids.Location = New System.Drawing.Point(0, 0)
        Me.tabGrids.Name = "tabGrids"
        Me.tabGrids.SelectedTabPage = Me.tbpBefore
        Me.tabGrids.Size = New System.Drawing.Size(250, 655)
        Me.tabGrids.TabIndex = 0
        Me.tabGrids.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tbpBefore, Me.tbpAfter})
        '
        'tbpBefore
        '
        Me.tbpBefore.Controls.Add(Me.grdBefore)
        Me.tbpBefore.Name = "tbpBefore"
        Me.tbpBefore.Size = New System.Drawing.Size(244, 627)
        Me.tbpBefore.Text = "tbpBefore"
        '
        'grdBefore
        '
        Me.grdBefore.AllowCopy = True
        Me.grdBefore.AllowPaste = False
        Me.grdBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdBefore.Location = New System.Drawing.Point(0, 0)
        Me.grdBefore.MainView = Me.gvBefore
        Me.grdBefore.Margin = New System.Windows.Forms.Padding(0)
        Me.grdBefore.MinimumSize = New System.Drawing.Size(0, 100)
        Me.grdBefore.Name = "grdBefore"
        Me.grdBefore.Size = New System.Drawing.Size(244, 627)
        Me.grdBefore.TabIndex = 0
        Me.grdBefore.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvBefore})
        '
        'gvBefore
        '
        Me.gvBefore.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvBefore.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvBefore.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.gvBefore.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gvBefore.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStart, Me.colStop, Me.colStat})
        Me.gvBefore.GridControl = Me.grdBefore
        Me.gvBefore.Name = "gvBefore"
        Me.gvBefore.OptionsBehavior.Editable = False
        Me.gvBefore.OptionsCustomization.AllowColumnMoving = False
        Me.gvBefore.OptionsCustomization.AllowFilter = False
        Me.gvBefore.OptionsCustomization.AllowGroup = False
        Me.gvBefore.OptionsCustomization.AllowSort = False
        Me.gvBefore.OptionsFind.AllowFindPanel = False
        Me.gvBefore.OptionsMenu.EnableColumnMenu = False
        Me.gvBefore.OptionsNavigation.UseTabKey = False
        Me.gvBefore.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvBefore.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvBefore.OptionsView.ShowGroupPanel = False
        Me.gvBefore.OptionsView.ShowIndicator = False
        '
        'colStart
        '
        Me.colStart.AppearanceCell.Options.UseTextOptions = True
        Me.colStart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStart.Caption = "colStart"
        Me.colStart.FieldName = "Start"
        Me.colStart.Name = "colStart"
        Me.colStart.Visible = True
        Me.colStart.VisibleIndex = 0
        '
        'colStop
        '
        Me.colStop.AppearanceCell.Options.UseTextOptions = True
        Me.colStop.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStop.Caption = "colStop"
        Me.colStop.FieldName = "Stop"
        Me.colStop.Name = "colStop"
        Me.colStop.Visible = True
        Me.colStop.VisibleIndex = 1
        '
        'colStat
        '
        Me.colStat.AppearanceCell.Options.UseTextOptions = True
        Me.colStat.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStat.Caption = "colStat"
        Me.colStat.FieldName = "Stat"
        Me.colStat.Name = "colStat"
        Me.colStat.Visible = True
        Me.colStat.VisibleIndex = 2
        '
        'tbpAfter
        '
        Me.tbpAfter.Controls.Add(Me.grdAfter)
        Me.tbpAfter.Name = "tbpAfter"
        Me.tbpAfter.Size = New System.Drawing.Size(244, 627)
        Me.tbpAfter.Text = "tbpAfter"
        '
        'grdAfter
        '
        Me.grdAfter.AllowCopy = True
        Me.grdAfter.AllowPaste = False
        Me.grdAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAfter.Location = New System.Drawing.Point(0, 0)
        Me.grdAfter.MainView = Me.gvAfter
        Me.grdAfter.Margin = New System.Windows.Forms.Padding(0)
        Me.grdAfter.Name = "grdAfter"
        Me.grdAfter.Size = New System.Drawing.Size(244, 627)
        Me.grdAfter.TabIndex = 0
        Me.grdAfter.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAfter})
        '
        'gvAfter
        '
        Me.gvAfter.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvAfter.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvAfter.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.gvAfter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gvAfter.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStartAG, Me.colStopAG, Me.colStatAG})
        Me.gvAfter.GridControl = Me.grdAfter
        Me.gvAfter.Name = "gvAfter"
        Me.gvAfter.OptionsBehavior.Editable = False
        Me.gvAfter.OptionsCustomization.AllowColumnMoving = False
        Me.gvAfter.OptionsCustomization.AllowFilter = False
        Me.gvAfter.OptionsCustomization.AllowGroup = False
        Me.gvAfter.OptionsCustomization.AllowSort = False
        Me.gvAfter.OptionsMenu.EnableColumnMenu = False
        Me.gvAfter.OptionsNavigation.UseTabKey = False
        Me.gvAfter.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvAfter.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvAfter.OptionsView.ShowGroupPanel = False
        Me.gvAfter.OptionsView.ShowIndicator = False
        '
        'colStartAG
        '
        Me.colStartAG.AppearanceCell.Options.UseTextOptions = True
        Me.colStartAG.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStartAG.Caption = "colStart"
        Me.colStartAG.FieldName = "Start"
        Me.colStartAG.Name = "colStartAG"
        Me.colStartAG.Visible = True
        Me.colStartAG.VisibleIndex = 0
        '
        'colStopAG
        '
        Me.colStopAG.AppearanceCell.Options.UseTextOptions = True
        Me.colStopAG.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStopAG.Caption = "colStop"
        Me.colStopAG.FieldName = "Stop"
        Me.colStopAG.Name = "colStopAG"
        Me.colStopAG.Visible = True
        Me.colStopAG.VisibleIndex = 1
        '
        'colStatAG
        '
        Me.colStatAG.AppearanceCell.Options.UseTextOptions = True
        Me.colStatAG.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStatAG.Caption = "colStat"
        Me.colStatAG.FieldName = "Stat"
        Me.colStatAG.Name = "colStatAG"
        Me.colStatAG.Visible = True
        Me.colStatAG.VisibleIndex = 2
        '
        'ucSAMContinuousLongResults
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblCharts)
        Me.Controls.Add(Me.tabGrids)
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ucSAMContinuousLongResults"
        Me.Size = New System.Drawing.Size(746, 655)
        Me.tblCharts.ResumeLayout(False)
        CType(Me.tabGrids, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabGrids.ResumeLayout(False)
        Me.tbpBefore.ResumeLayout(False)
        CType(Me.grdBefore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvBefore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpAfter.ResumeLayout(False)
        CType(Me.grdAfter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAfter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents chartComparison As ZaldaTix.WinForms.ucChart
    Private WithEvents tblCharts As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tabGrids As DevExpress.XtraTab.XtraTabControl
    Private WithEvents tbpBefore As DevExpress.XtraTab.XtraTabPage
    Private WithEvents grdBefore As DXGridEx
    Private WithEvents gvBefore As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents colStart As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colStop As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colStat As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents tbpAfter As DevExpress.XtraTab.XtraTabPage
    Private WithEvents grdAfter As DXGridEx
    Private WithEvents gvAfter As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents colStartAG As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colStopAG As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colStatAG As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents ucResultsContinuous As ucResultsSwitcher
End Class

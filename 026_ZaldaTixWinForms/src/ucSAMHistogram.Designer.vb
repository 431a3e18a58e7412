Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMHistogram
    Inherits IContentControl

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
        Me.txtBeforePercent = New DevExpress.XtraEditors.TextEdit()
        Me.txtAfterPercent = New DevExpress.XtraEditors.TextEdit()
        Me.lblAfterPercent = New DevExpress.XtraEditors.LabelControl()
        Me.lblBeforePercent = New DevExpress.XtraEditors.LabelControl()
        Me.grdResults = New LORDATIX.UI.Win.DXGridEx()
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.tblCharts = New System.Windows.Forms.TableLayoutPanel()
        Me.chartBefore = New ZaldaTix.WinForms.ucChart()
        Me.chartAfter = New ZaldaTix.WinForms.ucChart()
        Me.txtBeforeDistance = New DevExpress.XtraEditors.TextEdit()
        Me.txtAfterDistance = New DevExpress.XtraEditors.TextEdit()
        Me.lblAfterDistance = New DevExpress.XtraEditors.LabelControl()
        Me.lblBeforeDistance = New DevExpress.XtraEditors.LabelControl()
        Me.lblBefore = New DevExpress.XtraEditors.LabelControl()
        Me.lblAfter = New DevExpress.XtraEditors.LabelControl()
        CType(Me.txtBeforePercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterPercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblCharts.SuspendLayout()
        CType(Me.txtBeforeDistance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAfterDistance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtBeforePercent
        '
        Me.txtBeforePercent.Location = New System.Drawing.Point(200, 39)
        Me.txtBeforePercent.Name = "txtBeforePercent"
        Me.txtBeforePercent.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBeforePercent.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBeforePercent.Properties.ReadOnly = True
        Me.txtBeforePercent.Size = New System.Drawing.Size(60, 20)
        Me.txtBeforePercent.TabIndex = 2
        '
        'txtAfterPercent
        '
        Me.txtAfterPercent.Location = New System.Drawing.Point(200, 127)
        Me.txtAfterPercent.Name = "txtAfterPercent"
        Me.txtAfterPercent.Properties.Appearance.Options.UseTextOptions = True
        Me.txtAfterPercent.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtAfterPercent.Properties.ReadOnly = True
        Me.txtAfterPercent.Size = New System.Drawing.Size(60, 20)
        Me.txtAfterPercent.TabIndex = 7
        '
        'lblAfterPercent
        '
        Me.lblAfterPercent.Location = New System.Drawing.Point(3, 130)
        Me.lblAfterPercent.Name = "lblAfterPercent"
        Me.lblAfterPercent.Size = New System.Drawing.Size(72, 13)
        Me.lblAfterPercent.TabIndex = 6
        Me.lblAfterPercent.Text = "lblAfterPercent"
        '
        'lblBeforePercent
        '
        Me.lblBeforePercent.Location = New System.Drawing.Point(3, 42)
        Me.lblBeforePercent.Name = "lblBeforePercent"
        Me.lblBeforePercent.Size = New System.Drawing.Size(79, 13)
        Me.lblBeforePercent.TabIndex = 1
        Me.lblBeforePercent.Text = "lblBeforePercent"
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdResults.Location = New System.Drawing.Point(266, 3)
        Me.grdResults.MainView = Me.gvResults
        Me.grdResults.MinimumSize = New System.Drawing.Size(0, 100)
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(531, 170)
        Me.grdResults.TabIndex = 10
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvResults.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvResults.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.gvResults.GridControl = Me.grdResults
        Me.gvResults.Name = "gvResults"
        Me.gvResults.OptionsBehavior.Editable = False
        Me.gvResults.OptionsCustomization.AllowColumnMoving = False
        Me.gvResults.OptionsCustomization.AllowFilter = False
        Me.gvResults.OptionsCustomization.AllowGroup = False
        Me.gvResults.OptionsCustomization.AllowSort = False
        Me.gvResults.OptionsFind.AllowFindPanel = False
        Me.gvResults.OptionsHint.ShowCellHints = False
        Me.gvResults.OptionsMenu.EnableColumnMenu = False
        Me.gvResults.OptionsNavigation.AutoMoveRowFocus = False
        Me.gvResults.OptionsNavigation.UseTabKey = False
        Me.gvResults.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvResults.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvResults.OptionsView.ShowGroupPanel = False
        Me.gvResults.OptionsView.ShowIndicator = False
        '
        'tblCharts
        '
        Me.tblCharts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblCharts.ColumnCount = 2
        Me.tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.Controls.Add(Me.chartBefore, 0, 0)
        Me.tblCharts.Controls.Add(Me.chartAfter, 1, 0)
        Me.tblCharts.Location = New System.Drawing.Point(0, 179)
        Me.tblCharts.Name = "tblCharts"
        Me.tblCharts.RowCount = 1
        Me.tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblCharts.Size = New System.Drawing.Size(800, 306)
        Me.tblCharts.TabIndex = 5
        '
        'chartBefore
        '
        Me.chartBefore.AllowGraphToSizeToFit = True
        Me.chartBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartBefore.EnableContextMenu = False
        Me.chartBefore.Location = New System.Drawing.Point(0, 0)
        Me.chartBefore.Margin = New System.Windows.Forms.Padding(0)
        Me.chartBefore.Name = "chartBefore"
        Me.chartBefore.ShowPrintGraph = False
        Me.chartBefore.ShowPrintSetup = False
        Me.chartBefore.ShowSaveGraph = False
        Me.chartBefore.Size = New System.Drawing.Size(400, 306)
        Me.chartBefore.ShowTableEditor = False
        Me.chartBefore.TabIndex = 0
        '
        'chartAfter
        '
        Me.chartAfter.AllowGraphToSizeToFit = True
        Me.chartAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartAfter.EnableContextMenu = False
        Me.chartAfter.Location = New System.Drawing.Point(402, 0)
        Me.chartAfter.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.chartAfter.Name = "chartAfter"
        Me.chartAfter.ShowPrintGraph = False
        Me.chartAfter.ShowPrintSetup = False
        Me.chartAfter.ShowSaveGraph = False
        Me.chartAfter.Size = New System.Drawing.Size(398, 306)
        Me.chartAfter.ShowTableEditor = False
        Me.chartAfter.TabIndex = 1
        '
        'txtBeforeDistance
        '
        Me.txtBeforeDistance.Location = New System.Drawing.Point(200, 65)
        Me.txtBeforeDistance.Name = "txtBeforeDistance"
        Me.txtBeforeDistance.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBeforeDistance.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBeforeDistance.Properties.ReadOnly = True
        Me.txtBeforeDistance.Size = New System.Drawing.Size(60, 20)
        Me.txtBeforeDistance.TabIndex = 4
        '
        'txtAfterDistance
        '
        Me.txtAfterDistance.Location = New System.Drawing.Point(200, 153)
        Me.txtAfterDistance.Name = "txtAfterDistance"
        Me.txtAfterDistance.Properties.Appearance.Options.UseTextOptions = True
        Me.txtAfterDistance.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtAfterDistance.Properties.ReadOnly = True
        Me.txtAfterDistance.Size = New System.Drawing.Size(60, 20)
        Me.txtAfterDistance.TabIndex = 9
        '
        'lblAfterDistance
        '
        Me.lblAfterDistance.Location = New System.Drawing.Point(3, 156)
        Me.lblAfterDistance.Name = "lblAfterDistance"
        Me.lblAfterDistance.Size = New System.Drawing.Size(76, 13)
        Me.lblAfterDistance.TabIndex = 8
        Me.lblAfterDistance.Text = "lblAfterDistance"
        '
        'lblBeforeDistance
        '
        Me.lblBeforeDistance.Location = New System.Drawing.Point(3, 68)
        Me.lblBeforeDistance.Name = "lblBeforeDistance"
        Me.lblBeforeDistance.Size = New System.Drawing.Size(83, 13)
        Me.lblBeforeDistance.TabIndex = 3
        Me.lblBeforeDistance.Text = "lblBeforeDistance"
        '
        'lblBefore
        '
        Me.lblBefore.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBefore.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblBefore.LineColor = System.Drawing.Color.Gray
        Me.lblBefore.LineLocation = DevExpress.XtraEditors.LineLocation.Bottom
        Me.lblBefore.LineOrientation = DevExpress.XtraEditors.LabelLineOrientation.Horizontal
        Me.lblBefore.LineVisible = True
        Me.lblBefore.Location = New System.Drawing.Point(3, 3)
        Me.lblBefore.Name = "lblBefore"
        Me.lblBefore.Size = New System.Drawing.Size(257, 30)
        Me.lblBefore.TabIndex = 0
        Me.lblBefore.Text = "lblBefore"
        '
        'lblAfter
        '
        Me.lblAfter.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAfter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblAfter.LineLocation = DevExpress.XtraEditors.LineLocation.Bottom
        Me.lblAfter.LineOrientation = DevExpress.XtraEditors.LabelLineOrientation.Horizontal
        Me.lblAfter.LineVisible = True
        Me.lblAfter.Location = New System.Drawing.Point(3, 91)
        Me.lblAfter.Name = "lblAfter"
        Me.lblAfter.Size = New System.Drawing.Size(257, 30)
        Me.lblAfter.TabIndex = 5
        Me.lblAfter.Text = "lblAfter"
        '
        'ucSAMHistogram
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblAfter)
        Me.Controls.Add(Me.lblBefore)
        Me.Controls.Add(Me.txtBeforeDistance)
        Me.Controls.Add(Me.txtAfterDistance)
        Me.Controls.Add(Me.lblAfterDistance)
        Me.Controls.Add(Me.lblBeforeDistance)
        Me.Controls.Add(Me.txtBeforePercent)
        Me.Controls.Add(Me.txtAfterPercent)
        Me.Controls.Add(Me.tblCharts)
        Me.Controls.Add(Me.lblAfterPercent)
        Me.Controls.Add(Me.grdResults)
        Me.Controls.Add(Me.lblBeforePercent)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucSAMHistogram"
        Me.Size = New System.Drawing.Size(800, 485)
        CType(Me.txtBeforePercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterPercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblCharts.ResumeLayout(False)
        CType(Me.txtBeforeDistance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAfterDistance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents tblCharts As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chartBefore As WinForms.ucChart
    Private WithEvents chartAfter As WinForms.ucChart
    Private WithEvents lblAfterPercent As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBeforePercent As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtAfterPercent As DevExpress.XtraEditors.TextEdit
    Private WithEvents txtBeforePercent As DevExpress.XtraEditors.TextEdit
    Private WithEvents grdResults As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents txtBeforeDistance As DevExpress.XtraEditors.TextEdit
    Private WithEvents txtAfterDistance As DevExpress.XtraEditors.TextEdit
    Private WithEvents lblAfterDistance As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBeforeDistance As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBefore As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblAfter As DevExpress.XtraEditors.LabelControl

End Class
End Namespace

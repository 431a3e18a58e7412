<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSAMHistogram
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
        txtBeforePercent = New DevExpress.XtraEditors.TextEdit()
        txtAfterPercent = New DevExpress.XtraEditors.TextEdit()
        lblAfterPercent = New System.Windows.Forms.Label()
        lblBeforePercent = New System.Windows.Forms.Label()
        grdResults = New ZaldaTix.WinForms.DXGridEx()
        gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        tblCharts = New System.Windows.Forms.TableLayoutPanel()
        chartBefore = New ucChart()
        chartAfter = New ucChart()
        txtBeforeDistance = New DevExpress.XtraEditors.TextEdit()
        txtAfterDistance = New DevExpress.XtraEditors.TextEdit()
        lblAfterDistance = New System.Windows.Forms.Label()
        lblBeforeDistance = New System.Windows.Forms.Label()
        lblBefore = New System.Windows.Forms.Label()
        lblAfter = New System.Windows.Forms.Label()
        CType(txtBeforePercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtAfterPercent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        tblCharts.SuspendLayout()
        CType(txtBeforeDistance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtAfterDistance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' txtBeforePercent
        ' 
        txtBeforePercent.Location = New System.Drawing.Point(200, 39)
        txtBeforePercent.Name = "txtBeforePercent"
        txtBeforePercent.Properties.Appearance.Options.UseTextOptions = True
        txtBeforePercent.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        txtBeforePercent.Properties.ReadOnly = True
        txtBeforePercent.Size = New System.Drawing.Size(60, 20)
        txtBeforePercent.TabIndex = 2
        ' 
        ' txtAfterPercent
        ' 
        txtAfterPercent.Location = New System.Drawing.Point(200, 127)
        txtAfterPercent.Name = "txtAfterPercent"
        txtAfterPercent.Properties.Appearance.Options.UseTextOptions = True
        txtAfterPercent.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        txtAfterPercent.Properties.ReadOnly = True
        txtAfterPercent.Size = New System.Drawing.Size(60, 20)
        txtAfterPercent.TabIndex = 7
        ' 
        ' lblAfterPercent
        ' 
        lblAfterPercent.AutoSize = True
        lblAfterPercent.Location = New System.Drawing.Point(3, 130)
        lblAfterPercent.Name = "lblAfterPercent"
        lblAfterPercent.Size = New System.Drawing.Size(72, 13)
        lblAfterPercent.TabIndex = 6
        lblAfterPercent.Text = "lblAfterPercent"
        ' 
        ' lblBeforePercent
        ' 
        lblBeforePercent.AutoSize = True
        lblBeforePercent.Location = New System.Drawing.Point(3, 42)
        lblBeforePercent.Name = "lblBeforePercent"
        lblBeforePercent.Size = New System.Drawing.Size(79, 13)
        lblBeforePercent.TabIndex = 1
        lblBeforePercent.Text = "lblBeforePercent"
        ' 
        ' grdResults
        ' 
        grdResults.AllowCopy = True
        grdResults.AllowPaste = False
        grdResults.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        grdResults.Location = New System.Drawing.Point(266, 3)
        grdResults.MainView = gvResults
        grdResults.MinimumSize = New System.Drawing.Size(0, 100)
        grdResults.Name = "grdResults"
        grdResults.Size = New System.Drawing.Size(531, 170)
        grdResults.TabIndex = 10
        grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {gvResults})
        ' 
        ' gvResults
        ' 
        gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        gvResults.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        gvResults.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        gvResults.GridControl = grdResults
        gvResults.Name = "gvResults"
        gvResults.OptionsBehavior.Editable = False
        gvResults.OptionsCustomization.AllowColumnMoving = False
        gvResults.OptionsCustomization.AllowFilter = False
        gvResults.OptionsCustomization.AllowGroup = False
        gvResults.OptionsCustomization.AllowSort = False
        gvResults.OptionsFind.AllowFindPanel = False
        gvResults.OptionsHint.ShowCellHints = False
        gvResults.OptionsMenu.EnableColumnMenu = False
        gvResults.OptionsNavigation.AutoMoveRowFocus = False
        gvResults.OptionsNavigation.UseTabKey = False
        gvResults.OptionsSelection.EnableAppearanceFocusedRow = False
        gvResults.OptionsView.AllowHtmlDrawHeaders = True
        gvResults.OptionsView.ShowGroupPanel = False
        gvResults.OptionsView.ShowIndicator = False
        ' 
        ' tblCharts
        ' 
        tblCharts.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        tblCharts.ColumnCount = 2
        tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        tblCharts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F))
        tblCharts.Controls.Add(chartBefore, 0, 0)
        tblCharts.Controls.Add(chartAfter, 1, 0)
        tblCharts.Location = New System.Drawing.Point(0, 179)
        tblCharts.Name = "tblCharts"
        tblCharts.RowCount = 1
        tblCharts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F))
        tblCharts.Size = New System.Drawing.Size(800, 306)
        tblCharts.TabIndex = 5
        ' 
        ' chartBefore
        ' 
        chartBefore.AutoFormatAxisY = True
        chartBefore.Dock = System.Windows.Forms.DockStyle.Fill
        chartBefore.InteractionEnabled = False
        chartBefore.Location = New System.Drawing.Point(0, 0)
        chartBefore.Margin = New System.Windows.Forms.Padding(0)
        chartBefore.Name = "chartBefore"
        chartBefore.ShowLogScale = False
        chartBefore.ShowNavControls = False
        chartBefore.ShowSync = False
        chartBefore.Size = New System.Drawing.Size(400, 306)
        chartBefore.SyncEnabled = False
        chartBefore.TabIndex = 0
        ' 
        ' chartAfter
        ' 
        chartAfter.AutoFormatAxisY = True
        chartAfter.Dock = System.Windows.Forms.DockStyle.Fill
        chartAfter.InteractionEnabled = False
        chartAfter.Location = New System.Drawing.Point(402, 0)
        chartAfter.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        chartAfter.Name = "chartAfter"
        chartAfter.ShowLogScale = False
        chartAfter.ShowNavControls = False
        chartAfter.ShowSync = False
        chartAfter.Size = New System.Drawing.Size(398, 306)
        chartAfter.SyncEnabled = False
        chartAfter.TabIndex = 1
        ' 
        ' txtBeforeDistance
        ' 
        txtBeforeDistance.Location = New System.Drawing.Point(200, 65)
        txtBeforeDistance.Name = "txtBeforeDistance"
        txtBeforeDistance.Properties.Appearance.Options.UseTextOptions = True
        txtBeforeDistance.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        txtBeforeDistance.Properties.ReadOnly = True
        txtBeforeDistance.Size = New System.Drawing.Size(60, 20)
        txtBeforeDistance.TabIndex = 4
        ' 
        ' txtAfterDistance
        ' 
        txtAfterDistance.Location = New System.Drawing.Point(200, 153)
        txtAfterDistance.Name = "txtAfterDistance"
        txtAfterDistance.Properties.Appearance.Options.UseTextOptions = True
        txtAfterDistance.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        txtAfterDistance.Properties.ReadOnly = True
        txtAfterDistance.Size = New System.Drawing.Size(60, 20)
        txtAfterDistance.TabIndex = 9
        ' 
        ' lblAfterDistance
        ' 
        lblAfterDistance.AutoSize = True
        lblAfterDistance.Location = New System.Drawing.Point(3, 156)
        lblAfterDistance.Name = "lblAfterDistance"
        lblAfterDistance.Size = New System.Drawing.Size(76, 13)
        lblAfterDistance.TabIndex = 8
        lblAfterDistance.Text = "lblAfterDistance"
        ' 
        ' lblBeforeDistance
        ' 
        lblBeforeDistance.AutoSize = True
        lblBeforeDistance.Location = New System.Drawing.Point(3, 68)
        lblBeforeDistance.Name = "lblBeforeDistance"
        lblBeforeDistance.Size = New System.Drawing.Size(83, 13)
        lblBeforeDistance.TabIndex = 3
        lblBeforeDistance.Text = "lblBeforeDistance"
        ' 
        ' lblBefore
        ' 
        lblBefore.AutoSize = False
        lblBefore.Font = New System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CByte(0))
        lblBefore.Location = New System.Drawing.Point(3, 3)
        lblBefore.Name = "lblBefore"
        lblBefore.Size = New System.Drawing.Size(257, 30)
        lblBefore.TabIndex = 0
        lblBefore.Text = "lblBefore"
        ' 
        ' lblAfter
        ' 
        lblAfter.AutoSize = False
        lblAfter.Font = New System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CByte(0))
        lblAfter.Location = New System.Drawing.Point(3, 91)
        lblAfter.Name = "lblAfter"
        lblAfter.Size = New System.Drawing.Size(257, 30)
        lblAfter.TabIndex = 5
        lblAfter.Text = "lblAfter"
        ' 
        ' ucSAMHistogram
        ' 
        BackColor = System.Drawing.Color.White
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Controls.Add(lblAfter)
        Controls.Add(lblBefore)
        Controls.Add(txtBeforeDistance)
        Controls.Add(txtAfterDistance)
        Controls.Add(lblAfterDistance)
        Controls.Add(lblBeforeDistance)
        Controls.Add(txtBeforePercent)
        Controls.Add(txtAfterPercent)
        Controls.Add(tblCharts)
        Controls.Add(lblAfterPercent)
        Controls.Add(grdResults)
        Controls.Add(lblBeforePercent)
        Name = "ucSAMHistogram"
        Size = New System.Drawing.Size(800, 485)
        CType(txtBeforePercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtAfterPercent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        tblCharts.ResumeLayout(False)
        CType(txtBeforeDistance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtAfterDistance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private WithEvents tblCharts As TableLayoutPanel
    Private WithEvents chartBefore As ucChart
    Private WithEvents chartAfter As ucChart
    Private WithEvents lblAfterPercent As Label
    Private WithEvents lblBeforePercent As Label
    Private WithEvents txtAfterPercent As DevExpress.XtraEditors.TextEdit
    Private WithEvents txtBeforePercent As DevExpress.XtraEditors.TextEdit
    Private WithEvents grdResults As DXGridEx
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents txtBeforeDistance As DevExpress.XtraEditors.TextEdit
    Private WithEvents txtAfterDistance As DevExpress.XtraEditors.TextEdit
    Private WithEvents lblAfterDistance As Label
    Private WithEvents lblBeforeDistance As Label
    Private WithEvents lblBefore As Label
    Private WithEvents lblAfter As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChart
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    ''' <param name="disposing">true if invoked by <c>Dispose</c>, false if
    '''   invoked by finalizer</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            moPanCursor?.Dispose()
            'clean print documents
            For Each _chartPrinter As ChartPrinter In _chartPrinters
                _chartPrinter?.Dispose()
            Next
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
        Me.components = New System.ComponentModel.Container()
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChart))
        Me.scrollY = New DevExpress.XtraEditors.VScrollBar
        Me.scrollX = New DevExpress.XtraEditors.HScrollBar
        Me.Chart = New LORDATIX.UI.Win.ChartEx
        Me.ttController = New DevExpress.Utils.ToolTipController(Me.components)
        Me.mnuScale = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuScaleTenth = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuScaleHalf = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuScaleOne = New System.Windows.Forms.ToolStripMenuItem
        Me.tsbScale = New System.Windows.Forms.ToolStripDropDownButton
        Me.tsChart = New System.Windows.Forms.ToolStrip
        Me.tsbBack = New System.Windows.Forms.ToolStripButton
        Me.tsbForward = New System.Windows.Forms.ToolStripButton
        Me.tsbFull = New System.Windows.Forms.ToolStripButton
        Me.tbbLogScaleSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.tsbLogScaleY = New System.Windows.Forms.ToolStripButton
        Me.tsbSync = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbLocation = New System.Windows.Forms.ToolStripLabel
        Me.tbbExportImageToClipboard = New System.Windows.Forms.ToolStripButton
        Me.tbbExportImageToFile = New System.Windows.Forms.ToolStripButton
        Me.tbbPrint = New System.Windows.Forms.ToolStripButton
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        TableLayoutPanel1.SuspendLayout()
        CType(Me.Chart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuScale.SuspendLayout()
        Me.tsChart.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        TableLayoutPanel1.Controls.Add(Me.scrollY, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.scrollX, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.Chart, 0, 0)
        TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        TableLayoutPanel1.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 25)
        TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 2
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        TableLayoutPanel1.Size = New System.Drawing.Size(626, 376)
        TableLayoutPanel1.TabIndex = 2
        '
        'scrollY
        '
        Me.scrollY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrollY.Enabled = False
        Me.scrollY.Location = New System.Drawing.Point(609, 0)
        Me.scrollY.Margin = New System.Windows.Forms.Padding(0)
        Me.scrollY.Name = "scrollY"
        Me.scrollY.Size = New System.Drawing.Size(17, 359)
        Me.scrollY.TabIndex = 7
        '
        'scrollX
        '
        Me.scrollX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrollX.Enabled = False
        Me.scrollX.Location = New System.Drawing.Point(0, 359)
        Me.scrollX.Margin = New System.Windows.Forms.Padding(0)
        Me.scrollX.Name = "scrollX"
        Me.scrollX.Size = New System.Drawing.Size(609, 17)
        Me.scrollX.TabIndex = 6
        '
        'Chart
        '
        Me.Chart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Chart.BackColor = System.Drawing.Color.White
        Me.Chart.ChartTemplate = Nothing
        Me.Chart.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.Chart.ForeColor = System.Drawing.Color.Black
        Me.Chart.Location = New System.Drawing.Point(0, 0)
        Me.Chart.Margin = New System.Windows.Forms.Padding(0)
        Me.Chart.Name = "Chart"
        Me.Chart.PropBag = resources.GetString("Chart.PropBag")
        Me.Chart.Size = New System.Drawing.Size(609, 359)
        Me.Chart.TabIndex = 8
        Me.Chart.UseDoubleBuffer = True
        Me.Chart.Visible = True
        '
        'ttController
        '
        Me.ttController.CloseOnClick = DevExpress.Utils.DefaultBoolean.[True]
        Me.ttController.InitialDelay = 200
        Me.ttController.Rounded = True
        Me.ttController.ShowBeak = True
        Me.ttController.ToolTipLocation = CType(3, DevExpress.Utils.ToolTipLocation)
        Me.ttController.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'mnuScale
        '
        Me.mnuScale.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuScaleTenth, Me.mnuScaleHalf, Me.mnuScaleOne})
        Me.mnuScale.Name = "mnuScale"
        Me.mnuScale.OwnerItem = Me.tsbScale
        Me.mnuScale.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuScale.ShowCheckMargin = True
        Me.mnuScale.ShowImageMargin = False
        Me.mnuScale.Size = New System.Drawing.Size(156, 70)
        '
        'mnuScaleTenth
        '
        Me.mnuScaleTenth.Name = "mnuScaleTenth"
        Me.mnuScaleTenth.Size = New System.Drawing.Size(155, 22)
        Me.mnuScaleTenth.Tag = ""
        Me.mnuScaleTenth.Text = "mnuScaleTenth"
        '
        'mnuScaleHalf
        '
        Me.mnuScaleHalf.Name = "mnuScaleHalf"
        Me.mnuScaleHalf.Size = New System.Drawing.Size(155, 22)
        Me.mnuScaleHalf.Tag = ""
        Me.mnuScaleHalf.Text = "mnuScaleHalf"
        '
        'mnuScaleOne
        '
        Me.mnuScaleOne.Name = "mnuScaleOne"
        Me.mnuScaleOne.Size = New System.Drawing.Size(155, 22)
        Me.mnuScaleOne.Tag = ""
        Me.mnuScaleOne.Text = "mnuScaleOne"
        '
        'tsbScale
        '
        Me.tsbScale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbScale.DropDown = Me.mnuScale
        Me.tsbScale.Image = CType(resources.GetObject("tsbScale.Image"), System.Drawing.Image)
        Me.tsbScale.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbScale.Name = "tsbScale"
        Me.tsbScale.Size = New System.Drawing.Size(29, 22)
        Me.tsbScale.Text = "ToolStripDropDownButton1"
        '
        'tsChart
        '
        Me.tsChart.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tsChart.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsChart.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbBack, Me.tsbForward, Me.tsbScale, Me.tsbFull, Me.tbbLogScaleSeparator, Me.tsbLogScaleY, Me.tsbSync, Me.ToolStripSeparator2, Me.tsbLocation, Me.tbbExportImageToClipboard, Me.tbbExportImageToFile, Me.tbbPrint})
        Me.tsChart.Location = New System.Drawing.Point(0, 0)
        Me.tsChart.Name = "tsChart"
        Me.tsChart.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsChart.Size = New System.Drawing.Size(626, 25)
        Me.tsChart.TabIndex = 1
        Me.tsChart.TabStop = True
        Me.tsChart.Tag = "chart"
        Me.tsChart.Text = "ToolStrip1"
        '
        'tsbBack
        '
        Me.tsbBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBack.Image = CType(resources.GetObject("tsbBack.Image"), System.Drawing.Image)
        Me.tsbBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBack.Name = "tsbBack"
        Me.tsbBack.Size = New System.Drawing.Size(23, 22)
        Me.tsbBack.Text = "ToolStripButton1"
        '
        'tsbForward
        '
        Me.tsbForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbForward.Image = CType(resources.GetObject("tsbForward.Image"), System.Drawing.Image)
        Me.tsbForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbForward.Name = "tsbForward"
        Me.tsbForward.Size = New System.Drawing.Size(23, 22)
        Me.tsbForward.Text = "ToolStripButton1"
        '
        'tsbFull
        '
        Me.tsbFull.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFull.Image = CType(resources.GetObject("tsbFull.Image"), System.Drawing.Image)
        Me.tsbFull.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFull.Name = "tsbFull"
        Me.tsbFull.Size = New System.Drawing.Size(23, 22)
        Me.tsbFull.Text = "ToolStripButton2"
        '
        'tbbLogScaleSeparator
        '
        Me.tbbLogScaleSeparator.Name = "tbbLogScaleSeparator"
        Me.tbbLogScaleSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'tsbLogScaleY
        '
        Me.tsbLogScaleY.CheckOnClick = True
        Me.tsbLogScaleY.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLogScaleY.Image = CType(resources.GetObject("tsbLogScaleY.Image"), System.Drawing.Image)
        Me.tsbLogScaleY.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLogScaleY.Name = "tsbLogScaleY"
        Me.tsbLogScaleY.Size = New System.Drawing.Size(99, 22)
        Me.tsbLogScaleY.Text = "ToolStripButton3"
        '
        'tsbSync
        '
        Me.tsbSync.CheckOnClick = True
        Me.tsbSync.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSync.Image = CType(resources.GetObject("tsbSync.Image"), System.Drawing.Image)
        Me.tsbSync.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSync.Name = "tsbSync"
        Me.tsbSync.Size = New System.Drawing.Size(23, 22)
        Me.tsbSync.Text = "ToolStripButton1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbLocation
        '
        Me.tsbLocation.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbLocation.Name = "tsbLocation"
        Me.tsbLocation.Size = New System.Drawing.Size(0, 22)
        '
        'tbbExportImageToClipboard
        '
        Me.tbbExportImageToClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbbExportImageToClipboard.Image = CType(resources.GetObject("tbbExportImageToClipboard.Image"), System.Drawing.Image)
        Me.tbbExportImageToClipboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbbExportImageToClipboard.Name = "tbbExportImageToClipboard"
        Me.tbbExportImageToClipboard.Size = New System.Drawing.Size(23, 22)
        Me.tbbExportImageToClipboard.Text = "ToolStripButton1"
        '
        'tbbExportImageToFile
        '
        Me.tbbExportImageToFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbbExportImageToFile.Image = CType(resources.GetObject("tbbExportImageToFile.Image"), System.Drawing.Image)
        Me.tbbExportImageToFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbbExportImageToFile.Name = "tbbExportImageToFile"
        Me.tbbExportImageToFile.Size = New System.Drawing.Size(23, 22)
        Me.tbbExportImageToFile.Text = "ToolStripButton2"
        '
        'tbbPrint
        '
        Me.tbbPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbbPrint.Image = CType(resources.GetObject("tbbPrint.Image"), System.Drawing.Image)
        Me.tbbPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbbPrint.Name = "tbbPrint"
        Me.tbbPrint.Size = New System.Drawing.Size(23, 22)
        Me.tbbPrint.Text = "tbbPrint"
        '
        'ucChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(TableLayoutPanel1)
        Me.Controls.Add(Me.tsChart)
        Me.DoubleBuffered = True
        Me.Name = "ucChart"
        Me.Size = New System.Drawing.Size(626, 401)
        TableLayoutPanel1.ResumeLayout(False)
        CType(Me.Chart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuScale.ResumeLayout(False)
        Me.tsChart.ResumeLayout(False)
        Me.tsChart.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents ttController As DevExpress.Utils.ToolTipController
    Private WithEvents mnuScale As System.Windows.Forms.ContextMenuStrip
    Private WithEvents mnuScaleTenth As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuScaleHalf As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuScaleOne As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents scrollX As DevExpress.XtraEditors.HScrollBar
    Private WithEvents scrollY As DevExpress.XtraEditors.VScrollBar
    Friend WithEvents Chart As LORDATIX.UI.Win.ChartEx
    Private WithEvents tsbBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbLogScaleSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbLocation As System.Windows.Forms.ToolStripLabel
    Private WithEvents tsbForward As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbScale As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents tsbFull As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbLogScaleY As System.Windows.Forms.ToolStripButton
    Private WithEvents tbbExportImageToClipboard As System.Windows.Forms.ToolStripButton
    Private WithEvents tbbExportImageToFile As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbSync As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsChart As System.Windows.Forms.ToolStrip
    Private WithEvents tbbPrint As System.Windows.Forms.ToolStripButton

End Class

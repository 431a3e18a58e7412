Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChart
  Inherits DevExpress.XtraEditors.XtraUserControl

  'UserControl reemplaza a Dispose para limpiar la lista de componentes.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing AndAlso _components IsNot Nothing Then
      _components.Dispose()
      If _cursorSelect IsNot Nothing Then
        _cursorSelect.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Requerido por el Diseñador de Windows Forms
  Private _components As System.ComponentModel.IContainer

  'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
  'Se puede modificar usando el Diseñador de Windows Forms.  
  'No lo modifique con el editor de código.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me._components = New System.ComponentModel.Container()
    Dim tpPrintPage As System.Windows.Forms.TableLayoutPanel
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChart))
    Me.scrollY = New DevExpress.XtraEditors.VScrollBar()
    Me.scrollX = New DevExpress.XtraEditors.HScrollBar()
    Me.Chart = New LORDATIX.UI.Win.ChartEx()
    Me.ttController = New DevExpress.Utils.ToolTipController(Me._components)
    Me.mnuScale = New System.Windows.Forms.ContextMenuStrip(Me._components)
    Me.mnuScaleTenth = New System.Windows.Forms.ToolStripMenuItem()
    Me.mnuScaleHalf = New System.Windows.Forms.ToolStripMenuItem()
    Me.mnuScaleOne = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsbScale = New System.Windows.Forms.ToolStripDropDownButton()
    Me.tsChart = New System.Windows.Forms.ToolStrip()
    Me.tsbBack = New System.Windows.Forms.ToolStripButton()
    Me.tsbForward = New System.Windows.Forms.ToolStripButton()
    Me.tsbFull = New System.Windows.Forms.ToolStripButton()
    Me.tbbLogScaleSeparator = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbLogScaleY = New System.Windows.Forms.ToolStripButton()
    Me.tsbSync = New System.Windows.Forms.ToolStripButton()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbLocation = New System.Windows.Forms.ToolStripLabel()
    Me.tbbExportImageToClipboard = New System.Windows.Forms.ToolStripButton()
    Me.tbbExportImageToFile = New System.Windows.Forms.ToolStripButton()
    Me.tsbExportPrinter = New System.Windows.Forms.ToolStripButton()
    Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
    tpPrintPage = New System.Windows.Forms.TableLayoutPanel()
    tpPrintPage.SuspendLayout()
    CType(Me.Chart, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.mnuScale.SuspendLayout()
    Me.tsChart.SuspendLayout()
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelControl1.SuspendLayout()
    Me.SuspendLayout()
    '
    'tpPrintPage
    '
    tpPrintPage.ColumnCount = 2
    tpPrintPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    tpPrintPage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    tpPrintPage.Controls.Add(Me.scrollY, 1, 0)
    tpPrintPage.Controls.Add(Me.scrollX, 0, 1)
    tpPrintPage.Controls.Add(Me.Chart, 0, 0)
    tpPrintPage.Dock = System.Windows.Forms.DockStyle.Fill
    tpPrintPage.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
    tpPrintPage.Location = New System.Drawing.Point(2, 27)
    tpPrintPage.Margin = New System.Windows.Forms.Padding(0)
    tpPrintPage.Name = "tpPrintPage"
    tpPrintPage.RowCount = 2
    tpPrintPage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    tpPrintPage.RowStyles.Add(New System.Windows.Forms.RowStyle())
    tpPrintPage.Size = New System.Drawing.Size(624, 374)
    tpPrintPage.TabIndex = 2
    '
    'scrollY
    '
    Me.scrollY.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.scrollY.Enabled = False
    Me.scrollY.Location = New System.Drawing.Point(607, 0)
    Me.scrollY.Margin = New System.Windows.Forms.Padding(0)
    Me.scrollY.Name = "scrollY"
    Me.scrollY.Size = New System.Drawing.Size(17, 357)
    Me.scrollY.TabIndex = 7
    '
    'scrollX
    '
    Me.scrollX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.scrollX.Enabled = False
    Me.scrollX.Location = New System.Drawing.Point(0, 357)
    Me.scrollX.Margin = New System.Windows.Forms.Padding(0)
    Me.scrollX.Name = "scrollX"
    Me.scrollX.Size = New System.Drawing.Size(607, 17)
    Me.scrollX.TabIndex = 6
    '
    'Chart
    '
    Me.Chart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Chart.BackColor = System.Drawing.Color.White
    Me.Chart.ChartTemplate = Nothing
    Me.Chart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.Chart.ForeColor = System.Drawing.Color.Black
    Me.Chart.Location = New System.Drawing.Point(0, 0)
    Me.Chart.Margin = New System.Windows.Forms.Padding(0)
    Me.Chart.Name = "Chart"
    Me.Chart.PropBag = resources.GetString("Chart.PropBag")
    Me.Chart.Size = New System.Drawing.Size(607, 357)
    Me.Chart.TabIndex = 8
    Me.Chart.UseDoubleBuffer = True
    '
    'ttController
    '
    Me.ttController.CloseOnClick = DevExpress.Utils.DefaultBoolean.[True]
    Me.ttController.InitialDelay = 200
    Me.ttController.Rounded = True
    Me.ttController.ShowBeak = True
    Me.ttController.ToolTipLocation = DevExpress.Utils.ToolTipLocation.BottomRight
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
    Me.mnuScale.Size = New System.Drawing.Size(171, 70)
    '
    'mnuScaleTenth
    '
    Me.mnuScaleTenth.Name = "mnuScaleTenth"
    Me.mnuScaleTenth.Size = New System.Drawing.Size(170, 22)
    Me.mnuScaleTenth.Tag = String.Empty
    Me.mnuScaleTenth.Text = "mnuScaleTenth"
    '
    'mnuScaleHalf
    '
    Me.mnuScaleHalf.Name = "mnuScaleHalf"
    Me.mnuScaleHalf.Size = New System.Drawing.Size(170, 22)
    Me.mnuScaleHalf.Tag = String.Empty
    Me.mnuScaleHalf.Text = "mnuScaleHalf"
    '
    'mnuScaleOne
    '
    Me.mnuScaleOne.Name = "mnuScaleOne"
    Me.mnuScaleOne.Size = New System.Drawing.Size(170, 22)
    Me.mnuScaleOne.Tag = String.Empty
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
    Me.tsChart.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbBack, Me.tsbForward, Me.tsbScale, Me.tsbFull, Me.tbbLogScaleSeparator, Me.tsbLogScaleY, Me.tsbSync, Me.ToolStripSeparator2, Me.tsbLocation, Me.tbbExportImageToClipboard, Me.tbbExportImageToFile, Me.tsbExportPrinter})
    Me.tsChart.Location = New System.Drawing.Point(2, 2)
    Me.tsChart.Name = "tsChart"
    Me.tsChart.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tsChart.Size = New System.Drawing.Size(624, 25)
    Me.tsChart.TabIndex = 1
    Me.tsChart.TabStop = True
    Me.tsChart.Tag = "Toolbar"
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
    Me.tsbLogScaleY.Size = New System.Drawing.Size(116, 22)
    Me.tsbLogScaleY.Text = "LogScaleY"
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
    'tsbExportPrinter
    '
    Me.tsbExportPrinter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbExportPrinter.Image = CType(resources.GetObject("tsbExportPrinter.Image"), System.Drawing.Image)
    Me.tsbExportPrinter.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbExportPrinter.Name = "tsbExportPrinter"
    Me.tsbExportPrinter.Size = New System.Drawing.Size(23, 22)
    Me.tsbExportPrinter.Text = "ToolStripButton1"
    '
    'PanelControl1
    '
    Me.PanelControl1.Controls.Add(tpPrintPage)
    Me.PanelControl1.Controls.Add(Me.tsChart)
    Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
    Me.PanelControl1.Name = "PanelControl1"
    Me.PanelControl1.Size = New System.Drawing.Size(628, 403)
    Me.PanelControl1.TabIndex = 0
    '
    'ucChart
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.PanelControl1)
    Me.DoubleBuffered = True
    Me.Name = "ucChart"
    Me.Size = New System.Drawing.Size(628, 403)
    tpPrintPage.ResumeLayout(False)
    CType(Me.Chart, System.ComponentModel.ISupportInitialize).EndInit()
    Me.mnuScale.ResumeLayout(False)
    Me.tsChart.ResumeLayout(False)
    Me.tsChart.PerformLayout()
    CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelControl1.ResumeLayout(False)
    Me.PanelControl1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Private WithEvents ttController As DevExpress.Utils.ToolTipController
  Private WithEvents mnuScale As ContextMenuStrip
  Private WithEvents mnuScaleTenth As ToolStripMenuItem
  Private WithEvents mnuScaleHalf As ToolStripMenuItem
  Private WithEvents mnuScaleOne As ToolStripMenuItem
  Private WithEvents scrollX As DevExpress.XtraEditors.HScrollBar
  Private WithEvents scrollY As DevExpress.XtraEditors.VScrollBar
  Friend WithEvents Chart As LORDATIX.UI.Win.ChartEx
  Private WithEvents tsbBack As ToolStripButton
  Friend WithEvents tbbLogScaleSeparator As ToolStripSeparator
  Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
  Private WithEvents tsbLocation As ToolStripLabel
  Private WithEvents tsbForward As ToolStripButton
  Private WithEvents tsbScale As ToolStripDropDownButton
  Private WithEvents tsbFull As ToolStripButton
  Private WithEvents tsbLogScaleY As ToolStripButton
  Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
  Private WithEvents tbbExportImageToClipboard As ToolStripButton
  Private WithEvents tbbExportImageToFile As ToolStripButton
  Private WithEvents tsbSync As ToolStripButton
  Private WithEvents tsbExportPrinter As ToolStripButton
  Friend WithEvents tsChart As ToolStrip
End Class
End Namespace

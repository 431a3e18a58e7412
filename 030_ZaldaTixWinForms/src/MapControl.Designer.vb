<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MapControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
                _attributionsTimer?.Dispose()
                moMap?.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MapControl))
        Me.hostMap = New System.Windows.Forms.Integration.ElementHost()
        Me.tsMap = New System.Windows.Forms.ToolStrip()
        Me.tsbZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.tsbZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.tsbLocations = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbProvider = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbExport = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbExportClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbExportFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbExportKML = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbExportKMZ = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbExportPrinter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblMouseLocation = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.picLegend = New System.Windows.Forms.PictureBox()
        Me.lblAttributions = New System.Windows.Forms.Label()
        Me.tsMap.SuspendLayout()
        CType(Me.picLegend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'hostMap
        '
        Me.hostMap.BackColor = System.Drawing.SystemColors.HotTrack
        Me.hostMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.hostMap.Location = New System.Drawing.Point(0, 0)
        Me.hostMap.Name = "hostMap"
        Me.hostMap.Size = New System.Drawing.Size(547, 471)
        Me.hostMap.TabIndex = 0
        Me.hostMap.Text = "ElementHost1"
        Me.hostMap.Child = Nothing
        '
        'tsMap
        '
        Me.tsMap.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tsMap.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMap.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbZoomOut, Me.tsbZoomIn, Me.tsbLocations, Me.tsbProvider, Me.tsbExport, Me.ToolStripSeparator2, Me.lblMouseLocation})
        Me.tsMap.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsMap.Location = New System.Drawing.Point(0, 0)
        Me.tsMap.Name = "tsMap"
        Me.tsMap.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMap.ShowItemToolTips = False
        Me.tsMap.Size = New System.Drawing.Size(547, 25)
        Me.tsMap.TabIndex = 0
        Me.tsMap.TabStop = True
        Me.tsMap.Tag = "map"
        Me.tsMap.Text = "ToolStrip1"
        '
        'tsbZoomOut
        '
        Me.tsbZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomOut.Image = My.Resources.ZoomOut_16
        Me.tsbZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomOut.Name = "tsbZoomOut"
        Me.tsbZoomOut.Size = New System.Drawing.Size(23, 22)
        '
        'tsbZoomIn
        '
        Me.tsbZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbZoomIn.Image = My.Resources.ZoomIn_16
        Me.tsbZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbZoomIn.Name = "tsbZoomIn"
        Me.tsbZoomIn.Size = New System.Drawing.Size(23, 22)
        '
        'tsbLocations
        '
        Me.tsbLocations.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLocations.Image = CType(resources.GetObject("tsbLocations.Image"), System.Drawing.Image)
        Me.tsbLocations.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbLocations.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLocations.Name = "tsbLocations"
        Me.tsbLocations.Size = New System.Drawing.Size(87, 22)
        Me.tsbLocations.Text = "tsbLocations"
        '
        'tsbProvider
        '
        Me.tsbProvider.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbProvider.Image = CType(resources.GetObject("tsbProvider.Image"), System.Drawing.Image)
        Me.tsbProvider.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProvider.Name = "tsbProvider"
        Me.tsbProvider.Size = New System.Drawing.Size(80, 22)
        Me.tsbProvider.Text = "tsbProvider"
        '
        'tsbExport
        '
        Me.tsbExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbExportClipboard, Me.tsbExportFile, Me.tsbExportKML, Me.tsbExportKMZ, Me.tsbExportPrinter})
        Me.tsbExport.Image = CType(resources.GetObject("tsbExport.Image"), System.Drawing.Image)
        Me.tsbExport.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExport.Name = "tsbExport"
        Me.tsbExport.Size = New System.Drawing.Size(69, 22)
        Me.tsbExport.Text = "tsbExport"
        '
        'tsbExportClipboard
        '
        Me.tsbExportClipboard.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExportClipboard.Name = "tsbExportClipboard"
        Me.tsbExportClipboard.Size = New System.Drawing.Size(175, 22)
        Me.tsbExportClipboard.Text = "tsbExportClipboard"
        '
        'tsbExportFile
        '
        Me.tsbExportFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExportFile.Name = "tsbExportFile"
        Me.tsbExportFile.Size = New System.Drawing.Size(175, 22)
        Me.tsbExportFile.Text = "tsbExportFile"
        '
        'tsbExportKML
        '
        Me.tsbExportKML.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExportKML.Name = "tsbExportKML"
        Me.tsbExportKML.Size = New System.Drawing.Size(175, 22)
        Me.tsbExportKML.Text = "tsbExportKML"
        '
        'tsbExportKMZ
        '
        Me.tsbExportKMZ.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExportKMZ.Name = "tsbExportKMZ"
        Me.tsbExportKMZ.Size = New System.Drawing.Size(175, 22)
        Me.tsbExportKMZ.Text = "tsbExportKMZ"
        '
        'tsbExportPrinter
        '
        Me.tsbExportPrinter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbExportPrinter.Name = "tsbExportPrinter"
        Me.tsbExportPrinter.Size = New System.Drawing.Size(175, 22)
        Me.tsbExportPrinter.Text = "tsbExportPrinter"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'lblMouseLocation
        '
        Me.lblMouseLocation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblMouseLocation.Name = "lblMouseLocation"
        Me.lblMouseLocation.Size = New System.Drawing.Size(102, 22)
        Me.lblMouseLocation.Text = "lblMouseLocation"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'picLegend
        '
        Me.picLegend.Location = New System.Drawing.Point(31, 59)
        Me.picLegend.Name = "picLegend"
        Me.picLegend.Size = New System.Drawing.Size(100, 50)
        Me.picLegend.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLegend.TabIndex = 5
        Me.picLegend.TabStop = False
        Me.picLegend.Visible = False
        '
        'lblAttributions
        '
        Me.lblAttributions.AutoSize = True
        Me.lblAttributions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblAttributions.Location = New System.Drawing.Point(0, 458)
        Me.lblAttributions.Name = "lblAttributions"
        Me.lblAttributions.Size = New System.Drawing.Size(69, 13)
        Me.lblAttributions.TabIndex = 7
        Me.lblAttributions.Text = "lblAttributions"
        '
        'MapControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.lblAttributions)
        Me.Controls.Add(Me.picLegend)
        Me.Controls.Add(Me.tsMap)
        Me.Controls.Add(Me.hostMap)
        Me.Name = "MapControl"
        Me.Size = New System.Drawing.Size(547, 471)
        Me.tsMap.ResumeLayout(False)
        Me.tsMap.PerformLayout()
        CType(Me.picLegend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private hostMap As Object
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsbZoomIn As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbZoomOut As System.Windows.Forms.ToolStripButton
    Private WithEvents lblMouseLocation As System.Windows.Forms.ToolStripLabel
    Private WithEvents tsbLocations As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents tsbExport As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents tsbExportClipboard As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbExportFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbExportPrinter As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbExportKML As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbExportKMZ As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbProvider As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsMap As System.Windows.Forms.ToolStrip
    Private WithEvents picLegend As PictureBox
    Private WithEvents lblAttributions As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ucResultsSwitcher
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If moTable IsNot Nothing Then moTable.Dispose()
                If moTableView IsNot Nothing Then moTableView.Dispose()
                If moChart IsNot Nothing Then moChart.Dispose()
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Me.tsSwitcher = New System.Windows.Forms.ToolStrip()
        Me.tsbChart = New System.Windows.Forms.ToolStripButton()
        Me.tsbTable = New System.Windows.Forms.ToolStripButton()
        Me.tsbMap = New System.Windows.Forms.ToolStripButton()
        Me.tsbSepViewSwitcher = New System.Windows.Forms.ToolStripSeparator()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.pnlToolbars = New System.Windows.Forms.FlowLayoutPanel()
        Me.tsSwitcher.SuspendLayout()
        Me.pnlToolbars.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsSwitcher
        '
        Me.tsSwitcher.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tsSwitcher.CanOverflow = False
        Me.tsSwitcher.Dock = System.Windows.Forms.DockStyle.None
        Me.tsSwitcher.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSwitcher.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbChart, Me.tsbTable, Me.tsbMap, Me.tsbSepViewSwitcher})
        Me.tsSwitcher.Location = New System.Drawing.Point(0, 0)
        Me.tsSwitcher.Name = "tsSwitcher"
        Me.tsSwitcher.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsSwitcher.ShowItemToolTips = False
        Me.tsSwitcher.Size = New System.Drawing.Size(218, 25)
        Me.tsSwitcher.TabIndex = 0
        Me.tsSwitcher.TabStop = True
        Me.tsSwitcher.Tag = "switcher"
        Me.tsSwitcher.Text = "ToolStrip1"
        '
        'tsbChart
        '
        Me.tsbChart.Checked = True
        Me.tsbChart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbChart.Image = My.Resources.Chart_16
        Me.tsbChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChart.Name = "tsbChart"
        Me.tsbChart.Size = New System.Drawing.Size(72, 22)
        Me.tsbChart.Text = "tsbChart"
        '
        'tsbTable
        '
        Me.tsbTable.Image = My.Resources.Table_16
        Me.tsbTable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTable.Name = "tsbTable"
        Me.tsbTable.Size = New System.Drawing.Size(70, 22)
        Me.tsbTable.Text = "tsbTable"
        '
        'tsbMap
        '
        Me.tsbMap.Image = My.Resources.Map_16
        Me.tsbMap.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMap.Name = "tsbMap"
        Me.tsbMap.Size = New System.Drawing.Size(67, 22)
        Me.tsbMap.Text = "tsbMap"
        '
        'tsbSepViewSwitcher
        '
        Me.tsbSepViewSwitcher.Name = "tsbSepViewSwitcher"
        Me.tsbSepViewSwitcher.Size = New System.Drawing.Size(6, 25)
        '
        'pnlContent
        '
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 25)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(811, 597)
        Me.pnlContent.TabIndex = 1
        '
        'pnlToolbars
        '
        Me.pnlToolbars.AutoSize = True
        Me.pnlToolbars.Controls.Add(Me.tsSwitcher)
        Me.pnlToolbars.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolbars.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolbars.Name = "pnlToolbars"
        Me.pnlToolbars.Size = New System.Drawing.Size(811, 25)
        Me.pnlToolbars.TabIndex = 2
        Me.pnlToolbars.WrapContents = False
        '
        'ucResultsSwitcher
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlToolbars)
        Me.Name = "ucResultsSwitcher"
        Me.Size = New System.Drawing.Size(811, 622)
        Me.tsSwitcher.ResumeLayout(False)
        Me.tsSwitcher.PerformLayout()
        Me.pnlToolbars.ResumeLayout(False)
        Me.pnlToolbars.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents tsSwitcher As ToolStrip
    Private WithEvents tsbChart As ToolStripButton
    Private WithEvents tsbTable As ToolStripButton
    Private WithEvents tsbMap As ToolStripButton
    Private WithEvents tsbSepViewSwitcher As ToolStripSeparator
    Private WithEvents pnlContent As Panel
    Private WithEvents pnlToolbars As FlowLayoutPanel
End Class

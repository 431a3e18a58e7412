Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResultsSwitcher
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Me.tspResults = New ToolStripPanel2()
        Me.tabResults = New DevExpress.XtraTab.XtraTabControl()
        Me.tbpChart = New DevExpress.XtraTab.XtraTabPage()
        Me.tbpTable = New DevExpress.XtraTab.XtraTabPage()
        Me.tbpMap = New DevExpress.XtraTab.XtraTabPage()
        Me.tsSwitcher.SuspendLayout()
        Me.tspResults.SuspendLayout()
        CType(Me.tabResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsSwitcher
        '
        Me.tsSwitcher.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tsSwitcher.CanOverflow = False
        Me.tsSwitcher.Dock = System.Windows.Forms.DockStyle.None
        Me.tsSwitcher.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsSwitcher.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbChart, Me.tsbTable, Me.tsbMap, Me.tsbSepViewSwitcher})
        Me.tsSwitcher.Location = New System.Drawing.Point(3, 0)
        Me.tsSwitcher.Name = "tsSwitcher"
        Me.tsSwitcher.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsSwitcher.ShowItemToolTips = False
        Me.tsSwitcher.Size = New System.Drawing.Size(245, 25)
        Me.tsSwitcher.TabIndex = 0
        Me.tsSwitcher.TabStop = True
        Me.tsSwitcher.Tag = "SwitcherToolbar"
        Me.tsSwitcher.Text = "SwitcherToolbar"
        '
        'tsbChart
        '
        Me.tsbChart.Checked = True
        Me.tsbChart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbChart.Image = Global.My.Resources.Resources.tsbChart
        Me.tsbChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbChart.Name = "tsbChart"
        Me.tsbChart.Size = New System.Drawing.Size(82, 22)
        Me.tsbChart.Text = "tsbChart"
        '
        'tsbTable
        '
        Me.tsbTable.Image = Global.My.Resources.Resources.tsbTable
        Me.tsbTable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTable.Name = "tsbTable"
        Me.tsbTable.Size = New System.Drawing.Size(81, 22)
        Me.tsbTable.Text = "tsbTable"
        '
        'tsbMap
        '
        Me.tsbMap.Image = Global.My.Resources.Resources.tsbGlobe
        Me.tsbMap.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbMap.Name = "tsbMap"
        Me.tsbMap.Size = New System.Drawing.Size(73, 22)
        Me.tsbMap.Text = "tsbMap"
        '
        'tsbSepViewSwitcher
        '
        Me.tsbSepViewSwitcher.Name = "tsbSepViewSwitcher"
        Me.tsbSepViewSwitcher.Size = New System.Drawing.Size(6, 25)
        '
        'tspResults
        '
        Me.tspResults.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tspResults.Controls.Add(Me.tsSwitcher)
        Me.tspResults.Dock = System.Windows.Forms.DockStyle.Top
        Me.tspResults.Location = New System.Drawing.Point(0, 0)
        Me.tspResults.Name = "tspResults"
        Me.tspResults.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.tspResults.RowMargin = New System.Windows.Forms.Padding(0)
        Me.tspResults.Size = New System.Drawing.Size(813, 25)
        '
        'tabResults
        '
        Me.tabResults.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.tabResults.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.tabResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResults.Location = New System.Drawing.Point(0, 25)
        Me.tabResults.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.tabResults.LookAndFeel.UseDefaultLookAndFeel = False
        Me.tabResults.Name = "tabResults"
        Me.tabResults.SelectedTabPage = Me.tbpChart
        Me.tabResults.Size = New System.Drawing.Size(813, 599)
        Me.tabResults.TabIndex = 1
        Me.tabResults.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tbpChart, Me.tbpTable, Me.tbpMap})
        Me.tabResults.TabStop = False
        '
        'tbpChart
        '
        Me.tbpChart.Margin = New System.Windows.Forms.Padding(0)
        Me.tbpChart.Name = "tbpChart"
        Me.tbpChart.Size = New System.Drawing.Size(813, 577)
        Me.tbpChart.Text = "tbpChart"
        '
        'tbpTable
        '
        Me.tbpTable.Name = "tbpTable"
        Me.tbpTable.Size = New System.Drawing.Size(813, 577)
        Me.tbpTable.Text = "tbpTable"
        '
        'tbpMap
        '
        Me.tbpMap.Name = "tbpMap"
        Me.tbpMap.Size = New System.Drawing.Size(813, 577)
        Me.tbpMap.Text = "tbpMap"
        '
        'ucResultsSwitcher
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabResults)
        Me.Controls.Add(Me.tspResults)
        Me.Name = "ucResultsSwitcher"
        Me.Size = New System.Drawing.Size(813, 624)
        Me.tsSwitcher.ResumeLayout(False)
        Me.tsSwitcher.PerformLayout()
        Me.tspResults.ResumeLayout(False)
        Me.tspResults.PerformLayout()
        CType(Me.tabResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabResults.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents tsSwitcher As System.Windows.Forms.ToolStrip
    Private WithEvents tsbChart As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbTable As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbMap As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbSepViewSwitcher As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tspResults As ToolStripPanel2
    Private WithEvents tabResults As DevExpress.XtraTab.XtraTabControl
    Private WithEvents tbpChart As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpTable As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpMap As DevExpress.XtraTab.XtraTabPage

End Class
End Namespace

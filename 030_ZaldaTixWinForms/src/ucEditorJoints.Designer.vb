<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditorJoints
    Inherits IContentControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlSettings = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblProfile = New System.Windows.Forms.Label()
        Me.cboProfile = New System.Windows.Forms.ComboBox()
        Me.lblMethod = New System.Windows.Forms.Label()
        Me.cboMethod = New System.Windows.Forms.ComboBox()
        Me.lblNominalSpacing = New System.Windows.Forms.Label()
        Me.txtNominalSpacing = New System.Windows.Forms.TextBox()
        Me.chkSkewedJoints = New System.Windows.Forms.CheckBox()
        Me.btnFindJoints = New System.Windows.Forms.Button()
        Me.grdJoints = New System.Windows.Forms.DataGridView()
        Me.colLocation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colSpacing = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.mnuGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuGridAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGridRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGridClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGridCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGridPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.chartSpacing = New ucChart()
        Me.pnlSettings.SuspendLayout()
        CType(Me.grdJoints, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSettings
        '
        Me.pnlSettings.AutoSize = True
        Me.pnlSettings.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProfile, Me.cboProfile, Me.lblMethod, Me.cboMethod, Me.lblNominalSpacing, Me.txtNominalSpacing, Me.chkSkewedJoints, Me.btnFindJoints})
        Me.pnlSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSettings.Name = "pnlSettings"
        '
        'labels and inputs
        '
        Me.lblProfile.AutoSize = True
        Me.lblProfile.Margin = New System.Windows.Forms.Padding(3, 7, 0, 0)
        Me.cboProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfile.Width = 140
        Me.lblMethod.AutoSize = True
        Me.lblMethod.Margin = New System.Windows.Forms.Padding(3, 7, 0, 0)
        Me.cboMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMethod.Width = 140
        Me.lblNominalSpacing.AutoSize = True
        Me.lblNominalSpacing.Margin = New System.Windows.Forms.Padding(3, 7, 0, 0)
        Me.txtNominalSpacing.Width = 60
        Me.chkSkewedJoints.AutoSize = True
        Me.btnFindJoints.AutoSize = True
        Me.btnFindJoints.Name = "btnFindJoints"
        '
        'grdJoints
        '
        Me.grdJoints.AllowUserToAddRows = False
        Me.grdJoints.AllowUserToDeleteRows = False
        Me.grdJoints.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLocation, Me.colType, Me.colSpacing})
        Me.grdJoints.ContextMenuStrip = Me.mnuGrid
        Me.grdJoints.Dock = System.Windows.Forms.DockStyle.Left
        Me.grdJoints.Name = "grdJoints"
        Me.grdJoints.RowHeadersVisible = False
        Me.grdJoints.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdJoints.Width = 320
        Me.colSpacing.ReadOnly = True
        '
        'mnuGrid
        '
        Me.mnuGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGridAdd, Me.mnuGridRemove, Me.mnuGridClear, Me.mnuGridCopy, Me.mnuGridPaste})
        Me.mnuGrid.Name = "mnuGrid"
        '
        'chartSpacing
        '
        Me.chartSpacing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartSpacing.Name = "chartSpacing"
        Me.chartSpacing.ShowLogScale = False
        Me.chartSpacing.ShowSync = False
        '
        'ucEditorJoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chartSpacing)
        Me.Controls.Add(Me.grdJoints)
        Me.Controls.Add(Me.pnlSettings)
        Me.Name = "ucEditorJoints"
        Me.Size = New System.Drawing.Size(800, 420)
        Me.pnlSettings.ResumeLayout(False)
        Me.pnlSettings.PerformLayout()
        CType(Me.grdJoints, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuGrid.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents pnlSettings As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents lblProfile As System.Windows.Forms.Label
    Private WithEvents cboProfile As System.Windows.Forms.ComboBox
    Private WithEvents lblMethod As System.Windows.Forms.Label
    Private WithEvents cboMethod As System.Windows.Forms.ComboBox
    Private WithEvents lblNominalSpacing As System.Windows.Forms.Label
    Private WithEvents txtNominalSpacing As System.Windows.Forms.TextBox
    Private WithEvents chkSkewedJoints As System.Windows.Forms.CheckBox
    Private WithEvents btnFindJoints As System.Windows.Forms.Button
    Private WithEvents grdJoints As System.Windows.Forms.DataGridView
    Private WithEvents colLocation As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents colType As System.Windows.Forms.DataGridViewComboBoxColumn
    Private WithEvents colSpacing As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents mnuGrid As System.Windows.Forms.ContextMenuStrip
    Private WithEvents mnuGridAdd As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuGridRemove As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuGridClear As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuGridCopy As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuGridPaste As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents chartSpacing As ucChart
End Class

Imports ZaldaTix.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditorFilter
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucFilter = New ucFilter()
        Me.chartProfiles = New ucChart()
        Me.btnFilter = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ucFilter
        '
        Me.ucFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucFilter.Location = New System.Drawing.Point(2, 2)
        Me.ucFilter.Name = "ucFilter"
        Me.ucFilter.Size = New System.Drawing.Size(285, 105)
        Me.ucFilter.TabIndex = 0
        '
        'chartProfiles
        '
        Me.chartProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartProfiles.AutoFormatAxisY = True
        Me.chartProfiles.Location = New System.Drawing.Point(0, 110)
        Me.chartProfiles.Name = "chartProfiles"
        Me.chartProfiles.ShowLogScale = False
        Me.chartProfiles.ShowNavControls = True
        Me.chartProfiles.ShowSync = False
        Me.chartProfiles.Size = New System.Drawing.Size(547, 431)
        Me.chartProfiles.SyncEnabled = False
        Me.chartProfiles.TabIndex = 1
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(5, 5)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(74, 22)
        Me.btnFilter.TabIndex = 0
        Me.btnFilter.Text = "btnFilter"
        '
        'btnSave
        '
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(5, 33)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(74, 22)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "btnSave"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ucFilter)
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(289, 109)
        Me.PanelControl1.TabIndex = 0
        '
        'PanelControl2
        '
        Me.PanelControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelControl2.Controls.Add(Me.btnFilter)
        Me.PanelControl2.Controls.Add(Me.btnSave)
        Me.PanelControl2.Location = New System.Drawing.Point(291, 0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(256, 109)
        Me.PanelControl2.TabIndex = 2
        '
        'ucEditorFilter
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl2)
        Me.Controls.Add(Me.chartProfiles)
        Me.Controls.Add(Me.PanelControl1)
        Me.Name = "ucEditorFilter"
        Me.Size = New System.Drawing.Size(547, 541)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ucFilter As ucFilter
    Private WithEvents chartProfiles As ucChart
    Private WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnFilter As DevExpress.XtraEditors.SimpleButton
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
End Class

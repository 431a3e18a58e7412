<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucViewer
    Inherits IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splitViewer = New DevExpress.XtraEditors.SplitContainerControl()
        Me.pnlProfiles = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ucResults = New ZaldaTix.WinForms.ucResultsSwitcher()
        CType(Me.splitViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitViewer.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitViewer
        '
        Me.splitViewer.AllowDrop = True
        Me.splitViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitViewer.Location = New System.Drawing.Point(0, 0)
        Me.splitViewer.Name = "splitViewer"
        Me.splitViewer.Panel1.Controls.Add(Me.pnlProfiles)
        Me.splitViewer.Panel1.Text = "Panel1"
        Me.splitViewer.Panel2.Controls.Add(Me.ucResults)
        Me.splitViewer.Panel2.Text = "Panel2"
        Me.splitViewer.Size = New System.Drawing.Size(639, 400)
        Me.splitViewer.SplitterPosition = 160
        Me.splitViewer.TabIndex = 1
        Me.splitViewer.Text = "SplitContainerControl1"
        '
        'pnlProfiles
        '
        Me.pnlProfiles.AllowDrop = True
        Me.pnlProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlProfiles.Appearance.Options.UseBackColor = True
        Me.pnlProfiles.AutoScroll = False
        Me.pnlProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProfiles.Location = New System.Drawing.Point(0, 0)
        Me.pnlProfiles.Name = "pnlProfiles"
        Me.pnlProfiles.Size = New System.Drawing.Size(160, 400)
        Me.pnlProfiles.TabIndex = 2
        Me.pnlProfiles.TabStop = False
        '
        'ucResults
        '
        Me.ucResults.AllowDrop = True
        Me.ucResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucResults.Location = New System.Drawing.Point(0, 0)
        Me.ucResults.Name = "ucResults"
        Me.ucResults.Size = New System.Drawing.Size(474, 400)
        Me.ucResults.TabIndex = 3
        '
        'ucViewer
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.splitViewer)
        Me.Name = "ucViewer"
        Me.Size = New System.Drawing.Size(639, 400)
        CType(Me.splitViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitViewer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents splitViewer As DevExpress.XtraEditors.SplitContainerControl
    Private WithEvents pnlProfiles As DevExpress.XtraEditors.XtraScrollableControl
    Private WithEvents ucResults As ucResultsSwitcher

End Class

Namespace Analyses.Screener
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputsV
    Inherits ZaldaTix.WinForms.IContentControl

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
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.SuspendLayout()
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.AllowStandalone250Filter = False
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucProfiles.Location = New System.Drawing.Point(0, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(855, 383)
        Me.ucProfiles.TabIndex = 2
        '
        'InputsV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ucProfiles)
        Me.Name = "InputsV"
        Me.Size = New System.Drawing.Size(855, 383)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents ucProfiles As ZaldaTix.WinForms.ProfileSelector
End Class
End Namespace

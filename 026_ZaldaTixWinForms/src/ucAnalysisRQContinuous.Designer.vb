Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisRQContinuous
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        If e AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(e)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ddProfile = New LORDATIX.UI.Win.DXComboBox3
        Me.ucResults = New ZaldaTix.WinForms.ucResultsSwitcher
        CType(Me.ddProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ddProfile
        '
        Me.ddProfile.Location = New System.Drawing.Point(3, 3)
        Me.ddProfile.Name = "ddProfile"
        Me.ddProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddProfile.Size = New System.Drawing.Size(238, 20)
        Me.ddProfile.TabIndex = 0
        '
        'ucResults
        '
        Me.ucResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucResults.Location = New System.Drawing.Point(0, 29)
        Me.ucResults.Name = "ucResults"
        Me.ucResults.Size = New System.Drawing.Size(658, 362)
        Me.ucResults.TabIndex = 1
        '
        'ucAnalysisRQContinuous
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucResults)
        Me.Controls.Add(Me.ddProfile)
        Me.DoubleBuffered = True
        Me.Name = "ucAnalysisRQContinuous"
        Me.Size = New System.Drawing.Size(658, 391)
        CType(Me.ddProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ddProfile As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents ucResults As ucResultsSwitcher

End Class
End Namespace

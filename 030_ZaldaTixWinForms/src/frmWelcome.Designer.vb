<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelcome
    Inherits DevExpress.XtraEditors.XtraForm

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
        Me.lblIntroduction = New System.Windows.Forms.Label()
        Me.ddDefaultFileType = New DXComboBox3()
        Me.btnDefaultPath = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.txtDefaultPath = New DevExpress.XtraEditors.TextEdit()
        Me.lblDefaultFileType = New System.Windows.Forms.Label()
        Me.lblDefaultPath = New System.Windows.Forms.Label()
        Me.chkMetric = New System.Windows.Forms.CheckBox()
        Me.chkAnalytics = New System.Windows.Forms.CheckBox()
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDefaultPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblIntroduction
        '
        Me.lblIntroduction.AutoSize = False
        Me.lblIntroduction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIntroduction.Location = New System.Drawing.Point(0, 0)
        Me.lblIntroduction.Name = "lblIntroduction"
        Me.lblIntroduction.Padding = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.lblIntroduction.Size = New System.Drawing.Size(464, 32)
        Me.lblIntroduction.TabIndex = 0
        Me.lblIntroduction.Text = "LabelControl2"
        '
        'ddDefaultFileType
        '
        Me.ddDefaultFileType.Location = New System.Drawing.Point(140, 82)
        Me.ddDefaultFileType.Name = "ddDefaultFileType"
        Me.ddDefaultFileType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddDefaultFileType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDefaultFileType.Properties.DropDownRows = 10
        Me.ddDefaultFileType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddDefaultFileType.Size = New System.Drawing.Size(214, 20)
        Me.ddDefaultFileType.TabIndex = 5
        '
        'btnDefaultPath
        '
        Me.btnDefaultPath.Location = New System.Drawing.Point(360, 106)
        Me.btnDefaultPath.Name = "btnDefaultPath"
        Me.btnDefaultPath.Size = New System.Drawing.Size(93, 22)
        Me.btnDefaultPath.TabIndex = 8
        Me.btnDefaultPath.Text = "btnDefaultPath"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(360, 134)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 22)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "btnOK"
        '
        'txtDefaultPath
        '
        Me.txtDefaultPath.Location = New System.Drawing.Point(140, 108)
        Me.txtDefaultPath.Name = "txtDefaultPath"
        Me.txtDefaultPath.Properties.ReadOnly = True
        Me.txtDefaultPath.Size = New System.Drawing.Size(214, 20)
        Me.txtDefaultPath.TabIndex = 7
        '
        'lblDefaultFileType
        '
        Me.lblDefaultFileType.AutoSize = True
        Me.lblDefaultFileType.Location = New System.Drawing.Point(14, 85)
        Me.lblDefaultFileType.Name = "lblDefaultFileType"
        Me.lblDefaultFileType.Size = New System.Drawing.Size(85, 13)
        Me.lblDefaultFileType.TabIndex = 4
        Me.lblDefaultFileType.Text = "lblDefaultFileType"
        '
        'lblDefaultPath
        '
        Me.lblDefaultPath.AutoSize = True
        Me.lblDefaultPath.Location = New System.Drawing.Point(14, 111)
        Me.lblDefaultPath.Name = "lblDefaultPath"
        Me.lblDefaultPath.Size = New System.Drawing.Size(67, 13)
        Me.lblDefaultPath.TabIndex = 6
        Me.lblDefaultPath.Text = "lblDefaultPath"
        '
        'chkMetric
        '
        Me.chkMetric.AutoSize = True
        Me.chkMetric.Location = New System.Drawing.Point(14, 36)
        Me.chkMetric.Name = "chkMetric"
        Me.chkMetric.Size = New System.Drawing.Size(71, 17)
        Me.chkMetric.TabIndex = 1
        Me.chkMetric.Text = "chkMetric"
        Me.chkMetric.UseVisualStyleBackColor = True
        '
        'chkAnalytics
        '
        Me.chkAnalytics.AutoSize = True
        Me.chkAnalytics.Location = New System.Drawing.Point(14, 59)
        Me.chkAnalytics.Name = "chkAnalytics"
        Me.chkAnalytics.Size = New System.Drawing.Size(85, 17)
        Me.chkAnalytics.TabIndex = 3
        Me.chkAnalytics.Text = "chkAnalytics"
        Me.chkAnalytics.UseVisualStyleBackColor = True
        '
        'frmWelcome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(472, 173)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkAnalytics)
        Me.Controls.Add(Me.chkMetric)
        Me.Controls.Add(Me.lblDefaultPath)
        Me.Controls.Add(Me.lblDefaultFileType)
        Me.Controls.Add(Me.lblIntroduction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnDefaultPath)
        Me.Controls.Add(Me.ddDefaultFileType)
        Me.Controls.Add(Me.txtDefaultPath)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWelcome"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmWelcome"
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDefaultPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents txtDefaultPath As DevExpress.XtraEditors.TextEdit
    Private WithEvents btnDefaultPath As DevExpress.XtraEditors.SimpleButton
    Private WithEvents lblIntroduction As System.Windows.Forms.Label
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ddDefaultFileType As DXComboBox3
    Private WithEvents lblDefaultFileType As System.Windows.Forms.Label
    Private WithEvents lblDefaultPath As System.Windows.Forms.Label
    Private WithEvents chkMetric As System.Windows.Forms.CheckBox
    Private WithEvents chkAnalytics As System.Windows.Forms.CheckBox
End Class

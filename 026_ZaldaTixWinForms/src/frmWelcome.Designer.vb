Namespace ZaldaTix.WinForms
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
        Me.lblIntroduction = New DevExpress.XtraEditors.LabelControl()
        Me.chkMetric = New DevExpress.XtraEditors.CheckEdit()
        Me.ddDefaultFileType = New LORDATIX.UI.Win.DXComboBox3()
        Me.chkRecordingLog = New DevExpress.XtraEditors.CheckEdit()
        Me.btnDefaultPath = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.txtDefaultPath = New DevExpress.XtraEditors.TextEdit()
        Me.lblDefaultFileType = New DevExpress.XtraEditors.LabelControl()
        Me.lblDefaultPath = New DevExpress.XtraEditors.LabelControl()
        CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRecordingLog.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDefaultPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblIntroduction
        '
        Me.lblIntroduction.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblIntroduction.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblIntroduction.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblIntroduction.LineLocation = CType(3, DevExpress.XtraEditors.LineLocation)
        Me.lblIntroduction.LineOrientation = DevExpress.XtraEditors.LabelLineOrientation.Horizontal
        Me.lblIntroduction.LineVisible = True
        Me.lblIntroduction.Location = New System.Drawing.Point(0, 0)
        Me.lblIntroduction.Name = "lblIntroduction"
        Me.lblIntroduction.Padding = New System.Windows.Forms.Padding(5, 5, 0, 5)
        Me.lblIntroduction.Size = New System.Drawing.Size(470, 26)
        Me.lblIntroduction.TabIndex = 0
        Me.lblIntroduction.Text = "Welcome to ZaldaTix" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please configure the following checkboxes:"
        '
        'chkMetric
        '
        Me.chkMetric.AutoSizeInLayoutControl = True
        Me.chkMetric.Location = New System.Drawing.Point(12, 54)
        Me.chkMetric.Name = "chkMetric"
        Me.chkMetric.Properties.Caption = "chkMetric"
        Me.chkMetric.Size = New System.Drawing.Size(216, 19)
        Me.chkMetric.TabIndex = 1
        '
        'ddDefaultFileType
        '
        Me.ddDefaultFileType.Location = New System.Drawing.Point(140, 104)
        Me.ddDefaultFileType.Name = "ddDefaultFileType"
        Me.ddDefaultFileType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddDefaultFileType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDefaultFileType.Properties.DropDownRows = 10
        Me.ddDefaultFileType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddDefaultFileType.Size = New System.Drawing.Size(214, 20)
        Me.ddDefaultFileType.TabIndex = 4
        '
        'chkRecordingLog
        '
        Me.chkRecordingLog.AutoSizeInLayoutControl = True
        Me.chkRecordingLog.Location = New System.Drawing.Point(12, 79)
        Me.chkRecordingLog.Name = "chkRecordingLog"
        Me.chkRecordingLog.Properties.Caption = "chkRecordingLog"
        Me.chkRecordingLog.Size = New System.Drawing.Size(216, 19)
        Me.chkRecordingLog.TabIndex = 2
        '
        'btnDefaultPath
        '
        Me.btnDefaultPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDefaultPath.Location = New System.Drawing.Point(365, 128)
        Me.btnDefaultPath.Name = "btnDefaultPath"
        Me.btnDefaultPath.Size = New System.Drawing.Size(93, 22)
        Me.btnDefaultPath.TabIndex = 7
        Me.btnDefaultPath.Text = "btnDefaultPath"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(365, 156)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 22)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "btnOK"
        '
        'txtDefaultPath
        '
        Me.txtDefaultPath.Location = New System.Drawing.Point(140, 130)
        Me.txtDefaultPath.Name = "txtDefaultPath"
        Me.txtDefaultPath.Properties.ReadOnly = True
        Me.txtDefaultPath.Size = New System.Drawing.Size(214, 20)
        Me.txtDefaultPath.TabIndex = 6
        '
        'lblDefaultFileType
        '
        Me.lblDefaultFileType.Location = New System.Drawing.Point(14, 107)
        Me.lblDefaultFileType.Name = "lblDefaultFileType"
        Me.lblDefaultFileType.Size = New System.Drawing.Size(85, 13)
        Me.lblDefaultFileType.TabIndex = 3
        Me.lblDefaultFileType.Text = "lblDefaultFileType"
        '
        'lblDefaultPath
        '
        Me.lblDefaultPath.Location = New System.Drawing.Point(14, 133)
        Me.lblDefaultPath.Name = "lblDefaultPath"
        Me.lblDefaultPath.Size = New System.Drawing.Size(67, 13)
        Me.lblDefaultPath.TabIndex = 5
        Me.lblDefaultPath.Text = "lblDefaultPath"
        '
        'frmWelcome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(470, 189)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblDefaultPath)
        Me.Controls.Add(Me.lblDefaultFileType)
        Me.Controls.Add(Me.lblIntroduction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnDefaultPath)
        Me.Controls.Add(Me.chkMetric)
        Me.Controls.Add(Me.ddDefaultFileType)
        Me.Controls.Add(Me.chkRecordingLog)
        Me.Controls.Add(Me.txtDefaultPath)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWelcome"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmWelcome"
        CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRecordingLog.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDefaultPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents chkMetric As DevExpress.XtraEditors.CheckEdit
    Private WithEvents txtDefaultPath As DevExpress.XtraEditors.TextEdit
    Private WithEvents btnDefaultPath As DevExpress.XtraEditors.SimpleButton
    Private WithEvents chkRecordingLog As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblIntroduction As DevExpress.XtraEditors.LabelControl
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ddDefaultFileType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents lblDefaultFileType As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblDefaultPath As DevExpress.XtraEditors.LabelControl
End Class
End Namespace

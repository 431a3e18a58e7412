Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAFMInputs
    Inherits IContentControl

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
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.lblMethod = New DevExpress.XtraEditors.LabelControl
        Me.ddMethod = New LORDATIX.UI.Win.DXComboBox3
        Me.chkIncludeCracks = New DevExpress.XtraEditors.CheckEdit
        Me.chkSkewedJoints = New DevExpress.XtraEditors.CheckEdit
        Me.txtJointWindow = New LORDATIX.UI.Win.DxNumericTextBox
        Me.lblJointWindow = New DevExpress.XtraEditors.LabelControl
        Me.txtSegmentLength = New LORDATIX.UI.Win.DxNumericTextBox
        Me.lblSegmentLength = New DevExpress.XtraEditors.LabelControl
        Me.txtJointSpacing = New LORDATIX.UI.Win.DxNumericTextBox
        Me.lblJointSpacing = New DevExpress.XtraEditors.LabelControl
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.ddMethod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeCracks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSkewedJoints.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtJointWindow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSegmentLength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtJointSpacing.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ucProfiles
        '
        Me.ucProfiles.CreateInstance = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right) _
                    Or System.Windows.Forms.AnchorStyles.Top) _
                    Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(292, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(243, 485)
        Me.ucProfiles.TabIndex = 1
        '
        'PanelControl1
        '
        Me.PanelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Top), System.Windows.Forms.AnchorStyles)
        Me.PanelControl1.Controls.Add(Me.lblMethod)
        Me.PanelControl1.Controls.Add(Me.ddMethod)
        Me.PanelControl1.Controls.Add(Me.chkIncludeCracks)
        Me.PanelControl1.Controls.Add(Me.chkSkewedJoints)
        Me.PanelControl1.Controls.Add(Me.txtJointWindow)
        Me.PanelControl1.Controls.Add(Me.lblJointWindow)
        Me.PanelControl1.Controls.Add(Me.txtSegmentLength)
        Me.PanelControl1.Controls.Add(Me.lblSegmentLength)
        Me.PanelControl1.Controls.Add(Me.txtJointSpacing)
        Me.PanelControl1.Controls.Add(Me.lblJointSpacing)
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(290, 485)
        Me.PanelControl1.TabIndex = 0
        '
        'lblMethod
        '
        Me.lblMethod.Location = New System.Drawing.Point(5, 86)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(46, 13)
        Me.lblMethod.TabIndex = 6
        Me.lblMethod.Text = "lblMethod"
        '
        'ddMethod
        '
        Me.ddMethod.Location = New System.Drawing.Point(160, 83)
        Me.ddMethod.Name = "ddMethod"
        Me.ddMethod.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddMethod.Size = New System.Drawing.Size(125, 20)
        Me.ddMethod.TabIndex = 7
        '
        'chkIncludeCracks
        '
        Me.chkIncludeCracks.Location = New System.Drawing.Point(5, 134)
        Me.chkIncludeCracks.Name = "chkIncludeCracks"
        Me.chkIncludeCracks.Properties.Caption = "chkIncludeCracks"
        Me.chkIncludeCracks.Size = New System.Drawing.Size(175, 19)
        Me.chkIncludeCracks.TabIndex = 9
        '
        'chkSkewedJoints
        '
        Me.chkSkewedJoints.Location = New System.Drawing.Point(5, 109)
        Me.chkSkewedJoints.Name = "chkSkewedJoints"
        Me.chkSkewedJoints.Properties.Caption = "chkSkewedJoints"
        Me.chkSkewedJoints.Size = New System.Drawing.Size(175, 19)
        Me.chkSkewedJoints.TabIndex = 8
        '
        'txtJointWindow
        '
        Me.txtJointWindow.CausesValidation = False
        Me.txtJointWindow.EnterMoveNextControl = True
        Me.txtJointWindow.Location = New System.Drawing.Point(205, 57)
        Me.txtJointWindow.Name = "txtJointWindow"
        Me.txtJointWindow.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtJointWindow.Properties.Appearance.Options.UseTextOptions = True
        Me.txtJointWindow.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtJointWindow.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtJointWindow.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtJointWindow.Properties.Mask.ShowPlaceHolders = False
        Me.txtJointWindow.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtJointWindow.Size = New System.Drawing.Size(80, 20)
        Me.txtJointWindow.TabIndex = 5
        '
        'lblJointWindow
        '
        Me.lblJointWindow.Location = New System.Drawing.Point(5, 60)
        Me.lblJointWindow.Name = "lblJointWindow"
        Me.lblJointWindow.Size = New System.Drawing.Size(71, 13)
        Me.lblJointWindow.TabIndex = 4
        Me.lblJointWindow.Text = "lblJointWindow"
        '
        'txtSegmentLength
        '
        Me.txtSegmentLength.CausesValidation = False
        Me.txtSegmentLength.EnterMoveNextControl = True
        Me.txtSegmentLength.Location = New System.Drawing.Point(205, 31)
        Me.txtSegmentLength.Name = "txtSegmentLength"
        Me.txtSegmentLength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtSegmentLength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtSegmentLength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtSegmentLength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtSegmentLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtSegmentLength.Properties.Mask.ShowPlaceHolders = False
        Me.txtSegmentLength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtSegmentLength.Size = New System.Drawing.Size(80, 20)
        Me.txtSegmentLength.TabIndex = 3
        '
        'lblSegmentLength
        '
        Me.lblSegmentLength.Location = New System.Drawing.Point(5, 34)
        Me.lblSegmentLength.Name = "lblSegmentLength"
        Me.lblSegmentLength.Size = New System.Drawing.Size(85, 13)
        Me.lblSegmentLength.TabIndex = 2
        Me.lblSegmentLength.Text = "lblSegmentLength"
        '
        'txtJointSpacing
        '
        Me.txtJointSpacing.CausesValidation = False
        Me.txtJointSpacing.EnterMoveNextControl = True
        Me.txtJointSpacing.Location = New System.Drawing.Point(205, 5)
        Me.txtJointSpacing.Name = "txtJointSpacing"
        Me.txtJointSpacing.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtJointSpacing.Properties.Appearance.Options.UseTextOptions = True
        Me.txtJointSpacing.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtJointSpacing.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtJointSpacing.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtJointSpacing.Properties.Mask.ShowPlaceHolders = False
        Me.txtJointSpacing.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtJointSpacing.Size = New System.Drawing.Size(80, 20)
        Me.txtJointSpacing.TabIndex = 1
        '
        'lblJointSpacing
        '
        Me.lblJointSpacing.Location = New System.Drawing.Point(5, 8)
        Me.lblJointSpacing.Name = "lblJointSpacing"
        Me.lblJointSpacing.Size = New System.Drawing.Size(70, 13)
        Me.lblJointSpacing.TabIndex = 0
        Me.lblJointSpacing.Text = "lblJointSpacing"
        '
        'ucAFMInputs
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.ucProfiles)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAFMInputs"
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.ddMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeCracks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSkewedJoints.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtJointWindow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSegmentLength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtJointSpacing.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents lblJointSpacing As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtJointWindow As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents lblJointWindow As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtSegmentLength As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents lblSegmentLength As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtJointSpacing As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents chkIncludeCracks As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkSkewedJoints As DevExpress.XtraEditors.CheckEdit
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents lblMethod As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddMethod As LORDATIX.UI.Win.DXComboBox3

End Class
End Namespace

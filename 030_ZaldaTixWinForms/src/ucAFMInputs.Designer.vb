Imports DevExpress.XtraEditors.Mask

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
        Me.chkIncludeCracks = New System.Windows.Forms.CheckBox()
        Me.chkIncludeJointsInLeaveOuts = New System.Windows.Forms.CheckBox()
        Me.txtJointWindow = New DxNumericTextBox()
        Me.lblJointWindow = New System.Windows.Forms.Label()
        Me.txtSegmentLength = New DxNumericTextBox()
        Me.lblSegmentLength = New System.Windows.Forms.Label()
        Me.pnlInputs = New System.Windows.Forms.Panel()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        CType(Me.txtJointWindow.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSegmentLength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkIncludeCracks
        '
        Me.chkIncludeCracks.AutoSize = True
        Me.chkIncludeCracks.Location = New System.Drawing.Point(12, 89)
        Me.chkIncludeCracks.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkIncludeCracks.Name = "chkIncludeCracks"
        Me.chkIncludeCracks.Size = New System.Drawing.Size(161, 24)
        Me.chkIncludeCracks.TabIndex = 4
        Me.chkIncludeCracks.Text = "chkIncludeCracks"
        Me.chkIncludeCracks.UseVisualStyleBackColor = True
        '
        'chkIncludeJointsInLeaveOuts
        '
        Me.chkIncludeJointsInLeaveOuts.AutoSize = True
        Me.chkIncludeJointsInLeaveOuts.Location = New System.Drawing.Point(12, 125)
        Me.chkIncludeJointsInLeaveOuts.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkIncludeJointsInLeaveOuts.Name = "chkIncludeJointsInLeaveOuts"
        Me.chkIncludeJointsInLeaveOuts.Size = New System.Drawing.Size(245, 24)
        Me.chkIncludeJointsInLeaveOuts.TabIndex = 5
        Me.chkIncludeJointsInLeaveOuts.Text = "chkIncludeJointsInLeaveOuts"
        Me.chkIncludeJointsInLeaveOuts.UseVisualStyleBackColor = True
        '
        'txtJointWindow
        '
        Me.txtJointWindow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtJointWindow.CausesValidation = False
        Me.txtJointWindow.EnterMoveNextControl = True
        Me.txtJointWindow.Location = New System.Drawing.Point(254, 48)
        Me.txtJointWindow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtJointWindow.Name = "txtJointWindow"
        Me.txtJointWindow.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtJointWindow.Properties.Appearance.Options.UseTextOptions = True
        Me.txtJointWindow.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtJointWindow.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtJointWindow.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtJointWindow.Properties.Mask.ShowPlaceHolders = False
        Me.txtJointWindow.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtJointWindow.Size = New System.Drawing.Size(189, 26)
        Me.txtJointWindow.TabIndex = 3
        '
        'lblJointWindow
        '
        Me.lblJointWindow.AutoSize = True
        Me.lblJointWindow.Location = New System.Drawing.Point(8, 51)
        Me.lblJointWindow.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblJointWindow.Name = "lblJointWindow"
        Me.lblJointWindow.Size = New System.Drawing.Size(114, 20)
        Me.lblJointWindow.TabIndex = 2
        Me.lblJointWindow.Text = "lblJointWindow"
        '
        'txtSegmentLength
        '
        Me.txtSegmentLength.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentLength.CausesValidation = False
        Me.txtSegmentLength.EnterMoveNextControl = True
        Me.txtSegmentLength.Location = New System.Drawing.Point(254, 8)
        Me.txtSegmentLength.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtSegmentLength.Name = "txtSegmentLength"
        Me.txtSegmentLength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtSegmentLength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtSegmentLength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtSegmentLength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtSegmentLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtSegmentLength.Properties.Mask.ShowPlaceHolders = False
        Me.txtSegmentLength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtSegmentLength.Size = New System.Drawing.Size(189, 26)
        Me.txtSegmentLength.TabIndex = 1
        '
        'lblSegmentLength
        '
        Me.lblSegmentLength.AutoSize = True
        Me.lblSegmentLength.Location = New System.Drawing.Point(8, 11)
        Me.lblSegmentLength.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSegmentLength.Name = "lblSegmentLength"
        Me.lblSegmentLength.Size = New System.Drawing.Size(139, 20)
        Me.lblSegmentLength.TabIndex = 0
        Me.lblSegmentLength.Text = "lblSegmentLength"
        '
        'pnlInputs
        '
        Me.pnlInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlInputs.AutoScroll = True
        Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
        Me.pnlInputs.Controls.Add(Me.chkIncludeCracks)
        Me.pnlInputs.Controls.Add(Me.lblSegmentLength)
        Me.pnlInputs.Controls.Add(Me.chkIncludeJointsInLeaveOuts)
        Me.pnlInputs.Controls.Add(Me.txtSegmentLength)
        Me.pnlInputs.Controls.Add(Me.txtJointWindow)
        Me.pnlInputs.Controls.Add(Me.lblJointWindow)
        Me.pnlInputs.Location = New System.Drawing.Point(2, 2)
        Me.pnlInputs.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.pnlInputs.Size = New System.Drawing.Size(450, 918)
        Me.pnlInputs.TabIndex = 0
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.AllowStandalone250Filter = False
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(458, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(852, 922)
        Me.ucProfiles.TabIndex = 1
        '
        'ucAFMInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlInputs)
        Me.Controls.Add(Me.ucProfiles)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucAFMInputs"
        Me.Size = New System.Drawing.Size(1311, 922)
        CType(Me.txtJointWindow.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSegmentLength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents txtJointWindow As DxNumericTextBox
    Private WithEvents lblJointWindow As System.Windows.Forms.Label
    Private WithEvents txtSegmentLength As DxNumericTextBox
    Private WithEvents lblSegmentLength As System.Windows.Forms.Label
    Private WithEvents chkIncludeCracks As System.Windows.Forms.CheckBox
    Private WithEvents chkIncludeJointsInLeaveOuts As CheckBox
    Private WithEvents pnlInputs As Panel
End Class

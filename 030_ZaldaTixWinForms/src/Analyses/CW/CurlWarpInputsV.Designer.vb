Namespace Analyses.CW
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CurlWarpInputsV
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
        Me.pnlInputs = New System.Windows.Forms.Panel()
        Me.chkIncludeJointsInLeaveOuts = New System.Windows.Forms.CheckBox()
        Me.txtJointWindow = New System.Windows.Forms.TextBox()
        Me.lblJointWindow = New System.Windows.Forms.Label()
        Me.txtKValue = New System.Windows.Forms.TextBox()
        Me.lblKValue = New System.Windows.Forms.Label()
        Me.txtThickness = New System.Windows.Forms.TextBox()
        Me.lblThickness = New System.Windows.Forms.Label()
        Me.txtModulus = New System.Windows.Forms.TextBox()
        Me.lblModulus = New System.Windows.Forms.Label()
        Me.txtRatio = New System.Windows.Forms.TextBox()
        Me.lblRatio = New System.Windows.Forms.Label()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.pnlInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlInputs
        '
        Me.pnlInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlInputs.AutoScroll = True
        Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
        Me.pnlInputs.Controls.Add(Me.chkIncludeJointsInLeaveOuts)
        Me.pnlInputs.Controls.Add(Me.txtJointWindow)
        Me.pnlInputs.Controls.Add(Me.lblJointWindow)
        Me.pnlInputs.Controls.Add(Me.txtKValue)
        Me.pnlInputs.Controls.Add(Me.lblKValue)
        Me.pnlInputs.Controls.Add(Me.txtThickness)
        Me.pnlInputs.Controls.Add(Me.lblThickness)
        Me.pnlInputs.Controls.Add(Me.txtModulus)
        Me.pnlInputs.Controls.Add(Me.lblModulus)
        Me.pnlInputs.Controls.Add(Me.txtRatio)
        Me.pnlInputs.Controls.Add(Me.lblRatio)
        Me.pnlInputs.Location = New System.Drawing.Point(1, 1)
        Me.pnlInputs.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlInputs.Size = New System.Drawing.Size(300, 494)
        Me.pnlInputs.TabIndex = 0
        '
        'chkIncludeJointsInLeaveOuts
        '
        Me.chkIncludeJointsInLeaveOuts.AutoSize = True
        Me.chkIncludeJointsInLeaveOuts.Location = New System.Drawing.Point(8, 135)
        Me.chkIncludeJointsInLeaveOuts.Name = "chkIncludeJointsInLeaveOuts"
        Me.chkIncludeJointsInLeaveOuts.Size = New System.Drawing.Size(167, 17)
        Me.chkIncludeJointsInLeaveOuts.TabIndex = 10
        Me.chkIncludeJointsInLeaveOuts.Text = "chkIncludeJointsInLeaveOuts"
        Me.chkIncludeJointsInLeaveOuts.UseVisualStyleBackColor = True
        '
        'txtJointWindow
        '
        Me.txtJointWindow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtJointWindow.Location = New System.Drawing.Point(187, 5)
        Me.txtJointWindow.Name = "txtJointWindow"
        Me.txtJointWindow.Size = New System.Drawing.Size(108, 20)
        Me.txtJointWindow.TabIndex = 1
        Me.txtJointWindow.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblJointWindow
        '
        Me.lblJointWindow.AutoSize = True
        Me.lblJointWindow.Location = New System.Drawing.Point(5, 8)
        Me.lblJointWindow.Name = "lblJointWindow"
        Me.lblJointWindow.Size = New System.Drawing.Size(78, 13)
        Me.lblJointWindow.TabIndex = 0
        Me.lblJointWindow.Text = "lblJointWindow"
        '
        'txtKValue
        '
        Me.txtKValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKValue.Location = New System.Drawing.Point(187, 109)
        Me.txtKValue.Name = "txtKValue"
        Me.txtKValue.Size = New System.Drawing.Size(108, 20)
        Me.txtKValue.TabIndex = 9
        Me.txtKValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblKValue
        '
        Me.lblKValue.AutoSize = True
        Me.lblKValue.Location = New System.Drawing.Point(5, 112)
        Me.lblKValue.Name = "lblKValue"
        Me.lblKValue.Size = New System.Drawing.Size(51, 13)
        Me.lblKValue.TabIndex = 8
        Me.lblKValue.Text = "lblKValue"
        '
        'txtThickness
        '
        Me.txtThickness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtThickness.Location = New System.Drawing.Point(187, 83)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(108, 20)
        Me.txtThickness.TabIndex = 7
        Me.txtThickness.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblThickness
        '
        Me.lblThickness.AutoSize = True
        Me.lblThickness.Location = New System.Drawing.Point(5, 86)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(66, 13)
        Me.lblThickness.TabIndex = 6
        Me.lblThickness.Text = "lblThickness"
        '
        'txtModulus
        '
        Me.txtModulus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtModulus.Location = New System.Drawing.Point(187, 57)
        Me.txtModulus.Name = "txtModulus"
        Me.txtModulus.Size = New System.Drawing.Size(108, 20)
        Me.txtModulus.TabIndex = 5
        Me.txtModulus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblModulus
        '
        Me.lblModulus.AutoSize = True
        Me.lblModulus.Location = New System.Drawing.Point(5, 60)
        Me.lblModulus.Name = "lblModulus"
        Me.lblModulus.Size = New System.Drawing.Size(57, 13)
        Me.lblModulus.TabIndex = 4
        Me.lblModulus.Text = "lblModulus"
        '
        'txtRatio
        '
        Me.txtRatio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRatio.Location = New System.Drawing.Point(187, 31)
        Me.txtRatio.Name = "txtRatio"
        Me.txtRatio.Size = New System.Drawing.Size(108, 20)
        Me.txtRatio.TabIndex = 3
        Me.txtRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRatio
        '
        Me.lblRatio.AutoSize = True
        Me.lblRatio.Location = New System.Drawing.Point(5, 34)
        Me.lblRatio.Name = "lblRatio"
        Me.lblRatio.Size = New System.Drawing.Size(42, 13)
        Me.lblRatio.TabIndex = 2
        Me.lblRatio.Text = "lblRatio"
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.AllowStandalone250Filter = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(305, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(858, 496)
        Me.ucProfiles.TabIndex = 1
        '
        'CurlWarpInputsV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlInputs)
        Me.Controls.Add(Me.ucProfiles)
        Me.Name = "CurlWarpInputsV"
        Me.Size = New System.Drawing.Size(1163, 496)
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents pnlInputs As Panel
    Private WithEvents txtRatio As TextBox
    Private WithEvents lblRatio As Label
    Private WithEvents txtKValue As TextBox
    Private WithEvents lblKValue As Label
    Private WithEvents txtThickness As TextBox
    Private WithEvents lblThickness As Label
    Private WithEvents txtModulus As TextBox
    Private WithEvents lblModulus As Label
    Private WithEvents txtJointWindow As TextBox
    Private WithEvents lblJointWindow As Label
    Private WithEvents chkIncludeJointsInLeaveOuts As CheckBox
End Class
End Namespace

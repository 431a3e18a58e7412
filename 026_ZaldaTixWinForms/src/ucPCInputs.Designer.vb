Imports DevExpress.XtraEditors
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPCInputs
    Inherits IContentControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim panelControl1 As DevExpress.XtraEditors.PanelControl

        Me.lnkBasisFilter = New HyperLinkEdit()
        Me.lnkCompFilter = New HyperLinkEdit()
        Me.lblCompFilter = New LabelControl()
        Me.lblBasisFilter = New LabelControl()
        Me.lblAccuracyPassScore = New LabelControl()
        Me.lblRepeatPassScore = New LabelControl()
        Me.lblMaxOffset = New LabelControl()
        Me.txtMaxOffset = New DxNumericTextBox()
        Me.txtAccuracyPassScore = New DxNumericTextBox()
        Me.txtRepeatPassScore = New DxNumericTextBox()
        Me.ucProfiles = New ProfileSelector()
        panelControl1 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.lnkBasisFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lnkCompFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxOffset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccuracyPassScore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRepeatPassScore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(panelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        panelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lnkBasisFilter
        '
        Me.lnkBasisFilter.EditValue = "lnkRepeatability"
        Me.lnkBasisFilter.Location = New System.Drawing.Point(3, 104)
        Me.lnkBasisFilter.Name = "lnkRepeatability"
        Me.lnkBasisFilter.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.lnkBasisFilter.Properties.Appearance.Options.UseBackColor = True
        Me.lnkBasisFilter.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lnkBasisFilter.Properties.LinkColor = System.Drawing.Color.Blue
        Me.lnkBasisFilter.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.lnkBasisFilter.Properties.StartLinkOnClickingEmptySpace = False
        Me.lnkBasisFilter.Size = New System.Drawing.Size(242, 18)
        Me.lnkBasisFilter.TabIndex = 7
        '
        'lnkCompFilter
        '
        Me.lnkCompFilter.EditValue = "lnkOffset"
        Me.lnkCompFilter.Location = New System.Drawing.Point(3, 147)
        Me.lnkCompFilter.Name = "lnkOffset"
        Me.lnkCompFilter.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.lnkCompFilter.Properties.Appearance.Options.UseBackColor = True
        Me.lnkCompFilter.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lnkCompFilter.Properties.LinkColor = System.Drawing.Color.Blue
        Me.lnkCompFilter.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.lnkCompFilter.Properties.StartLinkOnClickingEmptySpace = False
        Me.lnkCompFilter.Size = New System.Drawing.Size(242, 18)
        Me.lnkCompFilter.TabIndex = 9
        '
        'lblCompFilter
        '
        Me.lblCompFilter.Location = New System.Drawing.Point(5, 128)
        Me.lblCompFilter.Name = "lblCompFilter"
        Me.lblCompFilter.Size = New System.Drawing.Size(61, 13)
        Me.lblCompFilter.TabIndex = 8
        Me.lblCompFilter.Text = "lblCompFilter"
        '
        'lblBasisFilter
        '
        Me.lblBasisFilter.Location = New System.Drawing.Point(5, 85)
        Me.lblBasisFilter.Name = "lblBasisFilter"
        Me.lblBasisFilter.Size = New System.Drawing.Size(58, 13)
        Me.lblBasisFilter.TabIndex = 6
        Me.lblBasisFilter.Text = "lblBasisFilter"
        '
        'lblAccuracyPassScore
        '
        Me.lblAccuracyPassScore.Location = New System.Drawing.Point(5, 60)
        Me.lblAccuracyPassScore.Name = "lblMinAccuracy"
        Me.lblAccuracyPassScore.Size = New System.Drawing.Size(103, 13)
        Me.lblAccuracyPassScore.TabIndex = 4
        Me.lblAccuracyPassScore.Text = "lblMinAccuracy"
        '
        'lblRepeatPassScore
        '
        Me.lblRepeatPassScore.Location = New System.Drawing.Point(5, 34)
        Me.lblRepeatPassScore.Name = "lblMinRepeatability"
        Me.lblRepeatPassScore.Size = New System.Drawing.Size(94, 13)
        Me.lblRepeatPassScore.TabIndex = 2
        Me.lblRepeatPassScore.Text = "lblMinRepeatability"
        '
        'lblMaxOffset
        '
        Me.lblMaxOffset.Location = New System.Drawing.Point(5, 8)
        Me.lblMaxOffset.Name = "lblMaxOffset"
        Me.lblMaxOffset.Size = New System.Drawing.Size(61, 13)
        Me.lblMaxOffset.TabIndex = 0
        Me.lblMaxOffset.Text = "lblMaxOffset"
        '
        'txtMaxOffset
        '
        Me.txtMaxOffset.CausesValidation = False
        Me.txtMaxOffset.EnterMoveNextControl = True
        Me.txtMaxOffset.Location = New System.Drawing.Point(163, 5)
        Me.txtMaxOffset.MaximumSize = New System.Drawing.Size(100, 0)
        Me.txtMaxOffset.Name = "txtMaximumOffset"
        Me.txtMaxOffset.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtMaxOffset.Properties.Appearance.Options.UseTextOptions = True
        Me.txtMaxOffset.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtMaxOffset.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtMaxOffset.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtMaxOffset.Properties.Mask.ShowPlaceHolders = False
        Me.txtMaxOffset.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtMaxOffset.Size = New System.Drawing.Size(80, 20)
        Me.txtMaxOffset.TabIndex = 1
        '
        'txtAccuracyPassScore
        '
        Me.txtAccuracyPassScore.CausesValidation = False
        Me.txtAccuracyPassScore.EnterMoveNextControl = True
        Me.txtAccuracyPassScore.Location = New System.Drawing.Point(163, 57)
        Me.txtAccuracyPassScore.Name = "txtMinAccuracy"
        Me.txtAccuracyPassScore.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtAccuracyPassScore.Properties.Appearance.Options.UseTextOptions = True
        Me.txtAccuracyPassScore.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtAccuracyPassScore.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtAccuracyPassScore.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtAccuracyPassScore.Properties.Mask.ShowPlaceHolders = False
        Me.txtAccuracyPassScore.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtAccuracyPassScore.Size = New System.Drawing.Size(80, 20)
        Me.txtAccuracyPassScore.TabIndex = 5
        '
        'txtRepeatPassScore
        '
        Me.txtRepeatPassScore.CausesValidation = False
        Me.txtRepeatPassScore.EnterMoveNextControl = True
        Me.txtRepeatPassScore.Location = New System.Drawing.Point(163, 31)
        Me.txtRepeatPassScore.Name = "txtMinReapeatability"
        Me.txtRepeatPassScore.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtRepeatPassScore.Properties.Appearance.Options.UseTextOptions = True
        Me.txtRepeatPassScore.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtRepeatPassScore.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtRepeatPassScore.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtRepeatPassScore.Properties.Mask.ShowPlaceHolders = False
        Me.txtRepeatPassScore.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtRepeatPassScore.Size = New System.Drawing.Size(80, 20)
        Me.txtRepeatPassScore.TabIndex = 3
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultiSelect = True
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(250, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(305, 590)
        Me.ucProfiles.TabIndex = 1
        '
        'panelControl1
        '
        panelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        panelControl1.Controls.Add(Me.lnkBasisFilter)
        panelControl1.Controls.Add(Me.lnkCompFilter)
        panelControl1.Controls.Add(Me.lblCompFilter)
        panelControl1.Controls.Add(Me.lblBasisFilter)
        panelControl1.Controls.Add(Me.lblAccuracyPassScore)
        panelControl1.Controls.Add(Me.lblRepeatPassScore)
        panelControl1.Controls.Add(Me.lblMaxOffset)
        panelControl1.Controls.Add(Me.txtMaxOffset)
        panelControl1.Controls.Add(Me.txtAccuracyPassScore)
        panelControl1.Controls.Add(Me.txtRepeatPassScore)
        panelControl1.Location = New System.Drawing.Point(0, 0)
        panelControl1.Name = "panelControl1"
        panelControl1.Size = New System.Drawing.Size(248, 590)
        panelControl1.TabIndex = 0
        '
        'Me
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(panelControl1)
        Me.Controls.Add(Me.ucProfiles)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "lnkSpecifications"
        Me.Size = New System.Drawing.Size(555, 590)
        CType(Me.lnkBasisFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lnkCompFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxOffset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccuracyPassScore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRepeatPassScore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(panelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        panelControl1.ResumeLayout(False)
        panelControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents txtRepeatPassScore As DxNumericTextBox
    Private WithEvents txtMaxOffset As DxNumericTextBox
    Private WithEvents txtAccuracyPassScore As DxNumericTextBox
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents lblAccuracyPassScore As LabelControl
    Private WithEvents lblRepeatPassScore As LabelControl
    Private WithEvents lblMaxOffset As LabelControl
    Private WithEvents lblCompFilter As LabelControl
    Private WithEvents lblBasisFilter As LabelControl
    Private WithEvents lnkBasisFilter As HyperLinkEdit
    Private WithEvents lnkCompFilter As HyperLinkEdit
End Class
End Namespace

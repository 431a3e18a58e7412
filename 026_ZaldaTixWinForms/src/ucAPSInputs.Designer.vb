Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAPSInputs
    Inherits IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        Try
            If e AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(e)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.lnkBasisFilter = New DevExpress.XtraEditors.HyperLinkEdit
        Me.lnkCompFilter = New DevExpress.XtraEditors.HyperLinkEdit
        Me.lblProfileLocation = New DevExpress.XtraEditors.LabelControl
        Me.ddProfileLocation = New LORDATIX.UI.Win.DXComboBox3
        Me.lblCompFilter = New DevExpress.XtraEditors.LabelControl
        Me.lblBasisFilter = New DevExpress.XtraEditors.LabelControl
        Me.lblMaxOffset = New DevExpress.XtraEditors.LabelControl
        Me.txtMaxOffset = New LORDATIX.UI.Win.DxNumericTextBox
        Me.ucProfiles = New ProfileSelector
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.lnkBasisFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lnkCompFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddProfileLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxOffset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelControl1.Controls.Add(Me.lnkBasisFilter)
        Me.PanelControl1.Controls.Add(Me.lnkCompFilter)
        Me.PanelControl1.Controls.Add(Me.lblProfileLocation)
        Me.PanelControl1.Controls.Add(Me.ddProfileLocation)
        Me.PanelControl1.Controls.Add(Me.lblCompFilter)
        Me.PanelControl1.Controls.Add(Me.lblBasisFilter)
        Me.PanelControl1.Controls.Add(Me.lblMaxOffset)
        Me.PanelControl1.Controls.Add(Me.txtMaxOffset)
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(290, 485)
        Me.PanelControl1.TabIndex = 2
        '
        'lnkBasisFilter
        '
        Me.lnkBasisFilter.EditValue = "lnkBasisFilter"
        Me.lnkBasisFilter.Location = New System.Drawing.Point(3, 80)
        Me.lnkBasisFilter.Name = "lnkBasisFilter"
        Me.lnkBasisFilter.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.lnkBasisFilter.Properties.Appearance.Options.UseBackColor = True
        Me.lnkBasisFilter.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lnkBasisFilter.Properties.LinkColor = System.Drawing.Color.Blue
        Me.lnkBasisFilter.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.lnkBasisFilter.Properties.StartLinkOnClickingEmptySpace = False
        Me.lnkBasisFilter.Size = New System.Drawing.Size(242, 18)
        Me.lnkBasisFilter.TabIndex = 5
        '
        'lnkCompFilter
        '
        Me.lnkCompFilter.EditValue = "lnkCompFilter"
        Me.lnkCompFilter.Location = New System.Drawing.Point(3, 123)
        Me.lnkCompFilter.Name = "lnkCompFilter"
        Me.lnkCompFilter.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.lnkCompFilter.Properties.Appearance.Options.UseBackColor = True
        Me.lnkCompFilter.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lnkCompFilter.Properties.LinkColor = System.Drawing.Color.Blue
        Me.lnkCompFilter.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.lnkCompFilter.Properties.StartLinkOnClickingEmptySpace = False
        Me.lnkCompFilter.Size = New System.Drawing.Size(242, 18)
        Me.lnkCompFilter.TabIndex = 7
        '
        'lblProfileLocation
        '
        Me.lblProfileLocation.Location = New System.Drawing.Point(5, 34)
        Me.lblProfileLocation.Name = "lblProfileLocation"
        Me.lblProfileLocation.Size = New System.Drawing.Size(80, 13)
        Me.lblProfileLocation.TabIndex = 2
        Me.lblProfileLocation.Text = "lblProfileLocation"
        '
        'ddProfileLocation
        '
        Me.ddProfileLocation.Location = New System.Drawing.Point(165, 31)
        Me.ddProfileLocation.Name = "ddProfileLocation"
        Me.ddProfileLocation.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddProfileLocation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddProfileLocation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddProfileLocation.Size = New System.Drawing.Size(80, 20)
        Me.ddProfileLocation.TabIndex = 3
        '
        'lblCompFilter
        '
        Me.lblCompFilter.Location = New System.Drawing.Point(5, 104)
        Me.lblCompFilter.Name = "lblCompFilter"
        Me.lblCompFilter.Size = New System.Drawing.Size(61, 13)
        Me.lblCompFilter.TabIndex = 6
        Me.lblCompFilter.Text = "lblCompFilter"
        '
        'lblBasisFilter
        '
        Me.lblBasisFilter.Location = New System.Drawing.Point(5, 61)
        Me.lblBasisFilter.Name = "lblBasisFilter"
        Me.lblBasisFilter.Size = New System.Drawing.Size(58, 13)
        Me.lblBasisFilter.TabIndex = 4
        Me.lblBasisFilter.Text = "lblBasisFilter"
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
        Me.txtMaxOffset.Location = New System.Drawing.Point(165, 5)
        Me.txtMaxOffset.Name = "txtMaxOffset"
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
        'ucProfiles
        '
        Me.ucProfiles.allowSelectionCheckBoxes = False
        Me.ucProfiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(292, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(243, 485)
        Me.ucProfiles.TabIndex = 1
        '
        'ucAPSInputs
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.ucProfiles)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAPSInputs"
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.lnkBasisFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lnkCompFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddProfileLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxOffset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents lnkBasisFilter As DevExpress.XtraEditors.HyperLinkEdit
    Private WithEvents lnkCompFilter As DevExpress.XtraEditors.HyperLinkEdit
    Private WithEvents lblProfileLocation As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddProfileLocation As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents lblCompFilter As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblBasisFilter As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblMaxOffset As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtMaxOffset As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents ucProfiles As ProfileSelector
End Class
End Namespace

Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFilter
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFilter))
        Me.tblLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblShortCutoff = New DevExpress.XtraEditors.LabelControl()
        Me.txtShortCutoff = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.txtLongCutoff = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.chkApply250 = New DevExpress.XtraEditors.CheckEdit()
        Me.lblLongCutoff = New DevExpress.XtraEditors.LabelControl()
        Me.lblFilterType = New DevExpress.XtraEditors.LabelControl()
        Me.ddFilterType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.imlSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tblLayout.SuspendLayout()
        CType(Me.txtShortCutoff.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLongCutoff.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkApply250.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddFilterType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tblLayout
        '
        Me.tblLayout.ColumnCount = 3
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tblLayout.Controls.Add(Me.lblShortCutoff, 0, 1)
        Me.tblLayout.Controls.Add(Me.txtShortCutoff, 2, 1)
        Me.tblLayout.Controls.Add(Me.txtLongCutoff, 2, 2)
        Me.tblLayout.Controls.Add(Me.chkApply250, 1, 3)
        Me.tblLayout.Controls.Add(Me.lblLongCutoff, 0, 2)
        Me.tblLayout.Controls.Add(Me.lblFilterType, 0, 0)
        Me.tblLayout.Controls.Add(Me.ddFilterType, 1, 0)
        Me.tblLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLayout.Location = New System.Drawing.Point(0, 0)
        Me.tblLayout.Name = "tblLayout"
        Me.tblLayout.RowCount = 4
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblLayout.Size = New System.Drawing.Size(333, 109)
        Me.tblLayout.TabIndex = 0
        '
        'lblShortCutoff
        '
        Me.lblShortCutoff.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tblLayout.SetColumnSpan(Me.lblShortCutoff, 2)
        Me.lblShortCutoff.Location = New System.Drawing.Point(3, 32)
        Me.lblShortCutoff.Name = "lblShortCutoff"
        Me.lblShortCutoff.Size = New System.Drawing.Size(67, 13)
        Me.lblShortCutoff.TabIndex = 2
        Me.lblShortCutoff.Text = "lblShortCutoff"
        '
        'txtShortCutoff
        '
        Me.txtShortCutoff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtShortCutoff.CausesValidation = False
        Me.txtShortCutoff.EnterMoveNextControl = True
        Me.txtShortCutoff.Location = New System.Drawing.Point(235, 29)
        Me.txtShortCutoff.Name = "txtShortCutoff"
        Me.txtShortCutoff.Properties.Appearance.Options.UseTextOptions = True
        Me.txtShortCutoff.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtShortCutoff.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtShortCutoff.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtShortCutoff.Properties.Mask.ShowPlaceHolders = False
        Me.txtShortCutoff.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtShortCutoff.Size = New System.Drawing.Size(95, 20)
        Me.txtShortCutoff.TabIndex = 3
        '
        'txtLongCutoff
        '
        Me.txtLongCutoff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLongCutoff.CausesValidation = False
        Me.txtLongCutoff.EnterMoveNextControl = True
        Me.txtLongCutoff.Location = New System.Drawing.Point(235, 55)
        Me.txtLongCutoff.Name = "txtLongCutoff"
        Me.txtLongCutoff.Properties.Appearance.Options.UseTextOptions = True
        Me.txtLongCutoff.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtLongCutoff.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtLongCutoff.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtLongCutoff.Properties.Mask.ShowPlaceHolders = False
        Me.txtLongCutoff.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtLongCutoff.Size = New System.Drawing.Size(95, 20)
        Me.txtLongCutoff.TabIndex = 5
        '
        'chkApply250
        '
        Me.chkApply250.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblLayout.SetColumnSpan(Me.chkApply250, 2)
        Me.chkApply250.Location = New System.Drawing.Point(246, 81)
        Me.chkApply250.Name = "chkApply250"
        Me.chkApply250.Properties.AutoWidth = True
        Me.chkApply250.Properties.Caption = "chkApply250"
        Me.chkApply250.Size = New System.Drawing.Size(84, 19)
        Me.chkApply250.TabIndex = 6
        '
        'lblLongCutoff
        '
        Me.lblLongCutoff.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.tblLayout.SetColumnSpan(Me.lblLongCutoff, 2)
        Me.lblLongCutoff.Location = New System.Drawing.Point(3, 58)
        Me.lblLongCutoff.Name = "lblLongCutoff"
        Me.lblLongCutoff.Size = New System.Drawing.Size(64, 13)
        Me.lblLongCutoff.TabIndex = 4
        Me.lblLongCutoff.Text = "lblLongCutoff"
        '
        'lblFilterType
        '
        Me.lblFilterType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFilterType.Location = New System.Drawing.Point(3, 6)
        Me.lblFilterType.Name = "lblFilterType"
        Me.lblFilterType.Size = New System.Drawing.Size(58, 13)
        Me.lblFilterType.TabIndex = 0
        Me.lblFilterType.Text = "lblFilterType"
        '
        'ddFilterType
        '
        Me.ddFilterType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblLayout.SetColumnSpan(Me.ddFilterType, 2)
        Me.ddFilterType.Location = New System.Drawing.Point(136, 3)
        Me.ddFilterType.Name = "ddFilterType"
        Me.ddFilterType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddFilterType.Properties.SmallImages = Me.imlSmall
        Me.ddFilterType.Size = New System.Drawing.Size(194, 20)
        Me.ddFilterType.TabIndex = 1
        '
        'imlSmall
        '
        Me.imlSmall.ImageStream = CType(resources.GetObject("imlSmall.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.imlSmall.Images.SetKeyName(0, "bpf_sm.bmp")
        Me.imlSmall.Images.SetKeyName(1, "hpf_sm.bmp")
        Me.imlSmall.Images.SetKeyName(2, "lpf_sm.bmp")
        Me.imlSmall.Images.SetKeyName(3, "ptm_sm.bmp")
        Me.imlSmall.Images.SetKeyName(4, "ma_bpf.png")
        Me.imlSmall.Images.SetKeyName(5, "ma_hpf.png")
        Me.imlSmall.Images.SetKeyName(6, "ma_lpf.png")
        '
        'ucFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tblLayout)
        Me.DoubleBuffered = True
        Me.Name = "ucFilter"
        Me.Size = New System.Drawing.Size(333, 109)
        Me.tblLayout.ResumeLayout(False)
        Me.tblLayout.PerformLayout()
        CType(Me.txtShortCutoff.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLongCutoff.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkApply250.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddFilterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents tblLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblFilterType As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblShortCutoff As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtShortCutoff As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtLongCutoff As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents chkApply250 As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblLongCutoff As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddFilterType As DevExpress.XtraEditors.ImageComboBoxEdit
    Private WithEvents imlSmall As System.Windows.Forms.ImageList
End Class
End Namespace

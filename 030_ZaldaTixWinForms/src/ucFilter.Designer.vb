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
        Me.lblShortCutoff = New System.Windows.Forms.Label()
        Me.chkApply250 = New DevExpress.XtraEditors.CheckEdit()
        Me.lblLongCutoff = New System.Windows.Forms.Label()
        Me.lblFilterType = New System.Windows.Forms.Label()
        Me.ddFilterType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.imlSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.txtShortCutoff = New System.Windows.Forms.TextBox()
        Me.txtLongCutoff = New System.Windows.Forms.TextBox()
        Me.tblLayout.SuspendLayout()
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
        Me.tblLayout.Controls.Add(Me.chkApply250, 1, 3)
        Me.tblLayout.Controls.Add(Me.lblLongCutoff, 0, 2)
        Me.tblLayout.Controls.Add(Me.lblFilterType, 0, 0)
        Me.tblLayout.Controls.Add(Me.ddFilterType, 1, 0)
        Me.tblLayout.Controls.Add(Me.txtShortCutoff, 2, 1)
        Me.tblLayout.Controls.Add(Me.txtLongCutoff, 2, 2)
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
        Me.lblShortCutoff.AutoSize = True
        Me.lblShortCutoff.Location = New System.Drawing.Point(3, 33)
        Me.lblShortCutoff.Name = "lblShortCutoff"
        Me.lblShortCutoff.Size = New System.Drawing.Size(68, 13)
        Me.lblShortCutoff.TabIndex = 2
        Me.lblShortCutoff.Text = "lblShortCutoff"
        '
        'chkApply250
        '
        Me.chkApply250.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblLayout.SetColumnSpan(Me.chkApply250, 2)
        Me.chkApply250.Location = New System.Drawing.Point(246, 83)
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
        Me.lblLongCutoff.AutoSize = True
        Me.lblLongCutoff.Location = New System.Drawing.Point(3, 60)
        Me.lblLongCutoff.Name = "lblLongCutoff"
        Me.lblLongCutoff.Size = New System.Drawing.Size(65, 13)
        Me.lblLongCutoff.TabIndex = 4
        Me.lblLongCutoff.Text = "lblLongCutoff"
        '
        'lblFilterType
        '
        Me.lblFilterType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFilterType.AutoSize = True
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
        Me.imlSmall.Images.AddRange({My.Resources.WLFilterBWBP_16, My.Resources.WLFilterBWHP_16, My.Resources.WLFilterBWLP_16, My.Resources.WLFilterIRI_16, My.Resources.WLFilterMABP_16, My.Resources.WLFilterMAHP_16, My.Resources.WLFilterMALP_16})
        Me.imlSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.imlSmall.Images.SetKeyName(0, "WLFilterBWBP_16.png")
        Me.imlSmall.Images.SetKeyName(1, "WLFilterBWHP_16.png")
        Me.imlSmall.Images.SetKeyName(2, "WLFilterBWLP_16.png")
        Me.imlSmall.Images.SetKeyName(3, "WLFilterIRI_16.png")
        Me.imlSmall.Images.SetKeyName(4, "WLFilterMABP_16.png")
        Me.imlSmall.Images.SetKeyName(5, "WLFilterMAHP_16.png")
        Me.imlSmall.Images.SetKeyName(6, "WLFilterMALP_16.png")
        '
        'txtShortCutoff
        '
        Me.txtShortCutoff.Location = New System.Drawing.Point(235, 29)
        Me.txtShortCutoff.Name = "txtShortCutoff"
        Me.txtShortCutoff.Size = New System.Drawing.Size(95, 21)
        Me.txtShortCutoff.TabIndex = 3
        Me.txtShortCutoff.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtLongCutoff
        '
        Me.txtLongCutoff.Location = New System.Drawing.Point(235, 56)
        Me.txtLongCutoff.Name = "txtLongCutoff"
        Me.txtLongCutoff.Size = New System.Drawing.Size(95, 21)
        Me.txtLongCutoff.TabIndex = 5
        Me.txtLongCutoff.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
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
        CType(Me.chkApply250.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddFilterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents tblLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblFilterType As System.Windows.Forms.Label
    Private WithEvents lblShortCutoff As System.Windows.Forms.Label
    Private WithEvents chkApply250 As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblLongCutoff As System.Windows.Forms.Label
    Private WithEvents ddFilterType As DevExpress.XtraEditors.ImageComboBoxEdit
    Private WithEvents imlSmall As ImageList
    Private WithEvents txtShortCutoff As TextBox
    Private WithEvents txtLongCutoff As TextBox
End Class

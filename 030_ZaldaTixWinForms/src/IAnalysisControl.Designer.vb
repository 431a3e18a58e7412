<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IAnalysisControl
    Inherits ZaldaTix.WinForms.IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            tbbTemplatesOriginal?.Dispose()
            moRibbonPageGroup?.Dispose()
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Me.pnlNavigation = New DevExpress.XtraEditors.PanelControl()
        Me.tblNavigation = New System.Windows.Forms.TableLayoutPanel()
        Me.btnNavigate = New DevExpress.XtraEditors.DropDownButton()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnAnalyze = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlValidation = New DevExpress.XtraEditors.PanelControl()
        Me.txtValidation = New System.Windows.Forms.TextBox()
        Me.pnlContent = New System.Windows.Forms.Panel()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNavigation.SuspendLayout()
        Me.tblNavigation.SuspendLayout()
        CType(Me.pnlValidation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlValidation.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        Me.pnlNavigation.AutoSize = True
        Me.pnlNavigation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlNavigation.Controls.Add(Me.tblNavigation)
        Me.pnlNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNavigation.Location = New System.Drawing.Point(0, 0)
        Me.pnlNavigation.Name = "pnlNavigation"
        Me.pnlNavigation.Size = New System.Drawing.Size(535, 33)
        Me.pnlNavigation.TabIndex = 4
        '
        'tblNavigation
        '
        Me.tblNavigation.AutoSize = True
        Me.tblNavigation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblNavigation.ColumnCount = 3
        Me.tblNavigation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblNavigation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblNavigation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblNavigation.Controls.Add(Me.btnNavigate, 2, 0)
        Me.tblNavigation.Controls.Add(Me.lblTitle, 0, 0)
        Me.tblNavigation.Controls.Add(Me.btnAnalyze, 1, 0)
        Me.tblNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblNavigation.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.AddColumns
        Me.tblNavigation.Location = New System.Drawing.Point(2, 2)
        Me.tblNavigation.Name = "tblNavigation"
        Me.tblNavigation.RowCount = 1
        Me.tblNavigation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblNavigation.Size = New System.Drawing.Size(531, 29)
        Me.tblNavigation.TabIndex = 4
        '
        'btnNavigate
        '
        Me.btnNavigate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNavigate.Image = My.Resources.Navigate_16x16
        Me.btnNavigate.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btnNavigate.Location = New System.Drawing.Point(393, 3)
        Me.btnNavigate.Name = "btnNavigate"
        Me.btnNavigate.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.btnNavigate.Size = New System.Drawing.Size(135, 23)
        Me.btnNavigate.TabIndex = 2
        Me.btnNavigate.Text = "btnNavigate"
        Me.btnNavigate.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = False
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.AutoEllipsis = False
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Location = New System.Drawing.Point(3, 3)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(303, 23)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "lblTitle"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAnalyze
        '
        Me.btnAnalyze.Location = New System.Drawing.Point(312, 3)
        Me.btnAnalyze.Name = "btnAnalyze"
        Me.btnAnalyze.Size = New System.Drawing.Size(75, 23)
        Me.btnAnalyze.TabIndex = 3
        Me.btnAnalyze.Text = "btnAnalyze"
        '
        'pnlValidation
        '
        Me.pnlValidation.Appearance.BorderColor = System.Drawing.Color.Gold
        Me.pnlValidation.Appearance.Options.UseBorderColor = True
        Me.pnlValidation.Controls.Add(Me.txtValidation)
        Me.pnlValidation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlValidation.Location = New System.Drawing.Point(0, 463)
        Me.pnlValidation.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Office2003
        Me.pnlValidation.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnlValidation.Name = "pnlValidation"
        Me.pnlValidation.Size = New System.Drawing.Size(535, 22)
        Me.pnlValidation.TabIndex = 6
        '
        'txtValidation
        '
        Me.txtValidation.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtValidation.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtValidation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtValidation.ForeColor = System.Drawing.Color.Black
        Me.txtValidation.Location = New System.Drawing.Point(2, 2)
        Me.txtValidation.Multiline = True
        Me.txtValidation.Name = "txtValidation"
        Me.txtValidation.ReadOnly = True
        Me.txtValidation.Size = New System.Drawing.Size(531, 18)
        Me.txtValidation.TabIndex = 0
        '
        'pnlContent
        '
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 33)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(535, 430)
        Me.pnlContent.TabIndex = 7
        '
        'IAnalysisControl
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlNavigation)
        Me.Controls.Add(Me.pnlValidation)
        Me.Name = "IAnalysisControl"
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNavigation.ResumeLayout(False)
        Me.pnlNavigation.PerformLayout()
        Me.tblNavigation.ResumeLayout(False)
        CType(Me.pnlValidation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlValidation.ResumeLayout(False)
        Me.pnlValidation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected WithEvents btnNavigate As DevExpress.XtraEditors.DropDownButton
    Protected WithEvents lblTitle As System.Windows.Forms.Label
    Protected WithEvents btnAnalyze As DevExpress.XtraEditors.SimpleButton
    Protected WithEvents tblNavigation As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents pnlNavigation As DevExpress.XtraEditors.PanelControl
    Private WithEvents pnlValidation As DevExpress.XtraEditors.PanelControl
    Private WithEvents txtValidation As System.Windows.Forms.TextBox
    Protected WithEvents pnlContent As System.Windows.Forms.Panel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
    Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
    Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
    Me.txtProjectPath = New DevExpress.XtraEditors.TextEdit()
    Me.ddDefaultFileType = New ZaldaTix.WinForms.DXComboBox3()
    Me.chkMetric = New DevExpress.XtraEditors.CheckEdit()
    Me.chkShowOnline = New DevExpress.XtraEditors.CheckEdit()
    Me.btnProjectPathBrowse = New DevExpress.XtraEditors.SimpleButton()
    Me.lblSelectedAnalyses = New System.Windows.Forms.Label()
    Me.ddDefaultAnalysis = New ZaldaTix.WinForms.DXComboBox3()
    Me.lblDefaultAnalysis = New System.Windows.Forms.Label()
    Me.tabOptions = New DevExpress.XtraTab.XtraTabControl()
    Me.tbpGeneral = New DevExpress.XtraTab.XtraTabPage()
    Me.chkAllowAnalytics = New DevExpress.XtraEditors.CheckEdit()
    Me.chkAltChartTemplateForPrinting = New DevExpress.XtraEditors.CheckEdit()
    Me.lblProjectPath = New System.Windows.Forms.Label()
    Me.lblDefaultFileType = New System.Windows.Forms.Label()
    Me.tbpAnalysis = New DevExpress.XtraTab.XtraTabPage()
    Me.lboxSelectedAnalyses = New System.Windows.Forms.CheckedListBox()
    Me.tbpGrinders = New DevExpress.XtraTab.XtraTabPage()
    Me.ucGrinders = New ZaldaTix.WinForms.OptionsGrindersV()
    Me.tbpDefaultChartColors = New DevExpress.XtraTab.XtraTabPage()
    Me.ucDefaultChartColors = New ZaldaTix.WinForms.ucChartTemplate()
    Me.tbpAltChartColors = New DevExpress.XtraTab.XtraTabPage()
    Me.ucAltChartColors = New ZaldaTix.WinForms.ucChartTemplate()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    CType(Me.txtProjectPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chkShowOnline.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.ddDefaultAnalysis.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.tabOptions, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tabOptions.SuspendLayout()
    Me.tbpGeneral.SuspendLayout()
    CType(Me.chkAllowAnalytics.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chkAltChartTemplateForPrinting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.tbpAnalysis.SuspendLayout()
    Me.tbpGrinders.SuspendLayout()
    Me.tbpDefaultChartColors.SuspendLayout()
    Me.tbpAltChartColors.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(466, 3)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 24
    Me.btnCancel.Text = "btnCancel"
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.Enabled = False
    Me.btnOK.Location = New System.Drawing.Point(385, 3)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.TabIndex = 23
    Me.btnOK.Text = "btnOK"
    '
    'txtProjectPath
    '
    Me.txtProjectPath.Location = New System.Drawing.Point(137, 129)
    Me.txtProjectPath.Name = "txtProjectPath"
    Me.txtProjectPath.Properties.ReadOnly = True
    Me.txtProjectPath.Size = New System.Drawing.Size(287, 20)
    Me.txtProjectPath.TabIndex = 8
    '
    'ddDefaultFileType
    '
    Me.ddDefaultFileType.Location = New System.Drawing.Point(137, 103)
    Me.ddDefaultFileType.Name = "ddDefaultFileType"
    Me.ddDefaultFileType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
    Me.ddDefaultFileType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.ddDefaultFileType.Properties.DropDownRows = 8
    Me.ddDefaultFileType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.ddDefaultFileType.Size = New System.Drawing.Size(149, 20)
    Me.ddDefaultFileType.TabIndex = 6
    '
    'chkMetric
    '
    Me.chkMetric.Location = New System.Drawing.Point(11, 3)
    Me.chkMetric.Name = "chkMetric"
    Me.chkMetric.Properties.AutoWidth = True
    Me.chkMetric.Properties.Caption = "chkMetric"
    Me.chkMetric.Size = New System.Drawing.Size(68, 19)
    Me.chkMetric.TabIndex = 0
    '
    'chkShowOnline
    '
    Me.chkShowOnline.Location = New System.Drawing.Point(11, 53)
    Me.chkShowOnline.Name = "chkShowOnline"
    Me.chkShowOnline.Properties.AutoWidth = True
    Me.chkShowOnline.Properties.Caption = "chkShowOnline"
    Me.chkShowOnline.Size = New System.Drawing.Size(95, 19)
    Me.chkShowOnline.TabIndex = 3
    '
    'btnProjectPathBrowse
    '
    Me.btnProjectPathBrowse.Location = New System.Drawing.Point(430, 127)
    Me.btnProjectPathBrowse.Name = "btnProjectPathBrowse"
    Me.btnProjectPathBrowse.Size = New System.Drawing.Size(80, 22)
    Me.btnProjectPathBrowse.TabIndex = 9
    Me.btnProjectPathBrowse.Text = "btnProjectPathBrowse"
    '
    'lblSelectedAnalyses
    '
    Me.lblSelectedAnalyses.AutoSize = True
    Me.lblSelectedAnalyses.Location = New System.Drawing.Point(3, 3)
    Me.lblSelectedAnalyses.Name = "lblSelectedAnalyses"
    Me.lblSelectedAnalyses.Size = New System.Drawing.Size(94, 13)
    Me.lblSelectedAnalyses.TabIndex = 0
    Me.lblSelectedAnalyses.Text = "lblSelectedAnalyses"
    '
    'ddDefaultAnalysis
    '
    Me.ddDefaultAnalysis.Location = New System.Drawing.Point(209, 22)
    Me.ddDefaultAnalysis.Name = "ddDefaultAnalysis"
    Me.ddDefaultAnalysis.Properties.AccessibleName = ""
    Me.ddDefaultAnalysis.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
    Me.ddDefaultAnalysis.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.ddDefaultAnalysis.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    Me.ddDefaultAnalysis.Size = New System.Drawing.Size(200, 20)
    Me.ddDefaultAnalysis.TabIndex = 3
    '
    'lblDefaultAnalysis
    '
    Me.lblDefaultAnalysis.AutoSize = True
    Me.lblDefaultAnalysis.Location = New System.Drawing.Point(209, 3)
    Me.lblDefaultAnalysis.Name = "lblDefaultAnalysis"
    Me.lblDefaultAnalysis.Size = New System.Drawing.Size(84, 13)
    Me.lblDefaultAnalysis.TabIndex = 2
    Me.lblDefaultAnalysis.Text = "lblDefaultAnalysis"
    '
    'tabOptions
    '
    Me.tabOptions.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tabOptions.Location = New System.Drawing.Point(0, 0)
    Me.tabOptions.Name = "tabOptions"
    Me.tabOptions.SelectedTabPage = Me.tbpGeneral
    Me.tabOptions.Size = New System.Drawing.Size(544, 456)
    Me.tabOptions.TabIndex = 0
    Me.tabOptions.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tbpGeneral, Me.tbpAnalysis, Me.tbpGrinders, Me.tbpDefaultChartColors, Me.tbpAltChartColors})
    '
    'tbpGeneral
    '
    Me.tbpGeneral.Appearance.PageClient.BackColor = System.Drawing.SystemColors.Control
    Me.tbpGeneral.Appearance.PageClient.Options.UseBackColor = True
    Me.tbpGeneral.Controls.Add(Me.chkAllowAnalytics)
    Me.tbpGeneral.Controls.Add(Me.chkAltChartTemplateForPrinting)
    Me.tbpGeneral.Controls.Add(Me.lblProjectPath)
    Me.tbpGeneral.Controls.Add(Me.lblDefaultFileType)
    Me.tbpGeneral.Controls.Add(Me.btnProjectPathBrowse)
    Me.tbpGeneral.Controls.Add(Me.txtProjectPath)
    Me.tbpGeneral.Controls.Add(Me.chkMetric)
    Me.tbpGeneral.Controls.Add(Me.ddDefaultFileType)
    Me.tbpGeneral.Controls.Add(Me.chkShowOnline)
    Me.tbpGeneral.Name = "tbpGeneral"
    Me.tbpGeneral.Size = New System.Drawing.Size(538, 428)
    Me.tbpGeneral.Text = "tbpGeneral"
    '
    'chkAllowAnalytics
    '
    Me.chkAllowAnalytics.Location = New System.Drawing.Point(11, 28)
    Me.chkAllowAnalytics.Name = "chkAllowAnalytics"
    Me.chkAllowAnalytics.Properties.AutoWidth = True
    Me.chkAllowAnalytics.Properties.Caption = "chkAllowAnalytics"
    Me.chkAllowAnalytics.Size = New System.Drawing.Size(107, 19)
    Me.chkAllowAnalytics.TabIndex = 2
    '
    'chkAltChartTemplateForPrinting
    '
    Me.chkAltChartTemplateForPrinting.Location = New System.Drawing.Point(11, 78)
    Me.chkAltChartTemplateForPrinting.Name = "chkAltChartTemplateForPrinting"
    Me.chkAltChartTemplateForPrinting.Properties.AutoWidth = True
    Me.chkAltChartTemplateForPrinting.Properties.Caption = "chkAltChartTemplateForPrinting"
    Me.chkAltChartTemplateForPrinting.Size = New System.Drawing.Size(175, 19)
    Me.chkAltChartTemplateForPrinting.TabIndex = 4
    '
    'lblProjectPath
    '
    Me.lblProjectPath.AutoSize = True
    Me.lblProjectPath.Location = New System.Drawing.Point(13, 132)
    Me.lblProjectPath.Name = "lblProjectPath"
    Me.lblProjectPath.Size = New System.Drawing.Size(66, 13)
    Me.lblProjectPath.TabIndex = 7
    Me.lblProjectPath.Text = "lblProjectPath"
    '
    'lblDefaultFileType
    '
    Me.lblDefaultFileType.AutoSize = True
    Me.lblDefaultFileType.Location = New System.Drawing.Point(13, 106)
    Me.lblDefaultFileType.Name = "lblDefaultFileType"
    Me.lblDefaultFileType.Size = New System.Drawing.Size(85, 13)
    Me.lblDefaultFileType.TabIndex = 5
    Me.lblDefaultFileType.Text = "lblDefaultFileType"
    '
    'tbpAnalysis
    '
    Me.tbpAnalysis.Controls.Add(Me.lboxSelectedAnalyses)
    Me.tbpAnalysis.Controls.Add(Me.lblDefaultAnalysis)
    Me.tbpAnalysis.Controls.Add(Me.lblSelectedAnalyses)
    Me.tbpAnalysis.Controls.Add(Me.ddDefaultAnalysis)
    Me.tbpAnalysis.Name = "tbpAnalysis"
    Me.tbpAnalysis.Size = New System.Drawing.Size(538, 428)
    Me.tbpAnalysis.Text = "tbpAnalysis"
    '
    'lboxSelectedAnalyses
    '
    Me.lboxSelectedAnalyses.CheckOnClick = True
    Me.lboxSelectedAnalyses.Location = New System.Drawing.Point(3, 22)
    Me.lboxSelectedAnalyses.Name = "lboxSelectedAnalyses"
    Me.lboxSelectedAnalyses.SelectionMode = System.Windows.Forms.SelectionMode.One
    Me.lboxSelectedAnalyses.Size = New System.Drawing.Size(200, 212)
    Me.lboxSelectedAnalyses.TabIndex = 1
    '
    'tbpGrinders
    '
    Me.tbpGrinders.Controls.Add(Me.ucGrinders)
    Me.tbpGrinders.Name = "tbpGrinders"
    Me.tbpGrinders.Size = New System.Drawing.Size(538, 428)
    Me.tbpGrinders.Text = "tbpGrinders"
    '
    'ucGrinders
    '
    Me.ucGrinders.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucGrinders.Location = New System.Drawing.Point(0, 0)
    Me.ucGrinders.Name = "ucGrinders"
    Me.ucGrinders.Size = New System.Drawing.Size(538, 428)
    Me.ucGrinders.TabIndex = 0
    Me.ucGrinders.ViewModel = Nothing
    '
    'tbpDefaultChartColors
    '
    Me.tbpDefaultChartColors.Controls.Add(Me.ucDefaultChartColors)
    Me.tbpDefaultChartColors.Name = "tbpDefaultChartColors"
    Me.tbpDefaultChartColors.Size = New System.Drawing.Size(538, 428)
    Me.tbpDefaultChartColors.Text = "tbpDefaultChartColors"
    '
    'ucDefaultChartColors
    '
    Me.ucDefaultChartColors.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucDefaultChartColors.Font = New System.Drawing.Font("Segoe UI", 9.0!)
    Me.ucDefaultChartColors.Location = New System.Drawing.Point(0, 0)
    Me.ucDefaultChartColors.Name = "ucDefaultChartColors"
    Me.ucDefaultChartColors.Size = New System.Drawing.Size(538, 428)
    Me.ucDefaultChartColors.TabIndex = 20
    '
    'tbpAltChartColors
    '
    Me.tbpAltChartColors.Controls.Add(Me.ucAltChartColors)
    Me.tbpAltChartColors.Name = "tbpAltChartColors"
    Me.tbpAltChartColors.Size = New System.Drawing.Size(538, 428)
    Me.tbpAltChartColors.Text = "tbpAltChartColors"
    '
    'ucAltChartColors
    '
    Me.ucAltChartColors.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ucAltChartColors.Font = New System.Drawing.Font("Segoe UI", 9.0!)
    Me.ucAltChartColors.Location = New System.Drawing.Point(0, 0)
    Me.ucAltChartColors.Name = "ucAltChartColors"
    Me.ucAltChartColors.Size = New System.Drawing.Size(538, 428)
    Me.ucAltChartColors.TabIndex = 22
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.AutoSize = True
    Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 456)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 1
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(544, 29)
    Me.TableLayoutPanel1.TabIndex = 5
    '
    'frmOptions
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(544, 485)
    Me.ControlBox = False
    Me.Controls.Add(Me.tabOptions)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmOptions"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "frmOptions"
    CType(Me.txtProjectPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chkShowOnline.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.ddDefaultAnalysis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.tabOptions, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tabOptions.ResumeLayout(False)
    Me.tbpGeneral.ResumeLayout(False)
    Me.tbpGeneral.PerformLayout()
    CType(Me.chkAllowAnalytics.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chkAltChartTemplateForPrinting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.tbpAnalysis.ResumeLayout(False)
    Me.tbpAnalysis.PerformLayout()
    Me.tbpGrinders.ResumeLayout(False)
    Me.tbpDefaultChartColors.ResumeLayout(False)
    Me.tbpAltChartColors.ResumeLayout(False)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

    End Sub
    Private WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents lblDefaultAnalysis As System.Windows.Forms.Label
    Private WithEvents ddDefaultAnalysis As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents tbpGeneral As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpAnalysis As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpDefaultChartColors As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpAltChartColors As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tabOptions As DevExpress.XtraTab.XtraTabControl
    Private WithEvents ucDefaultChartColors As ucChartTemplate
    Private WithEvents ucAltChartColors As ucChartTemplate
    Private WithEvents txtProjectPath As DevExpress.XtraEditors.TextEdit
    Private WithEvents ddDefaultFileType As DXComboBox3
    Private WithEvents btnProjectPathBrowse As DevExpress.XtraEditors.SimpleButton
    Private WithEvents chkMetric As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkShowOnline As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblSelectedAnalyses As System.Windows.Forms.Label
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblProjectPath As System.Windows.Forms.Label
    Private WithEvents lblDefaultFileType As System.Windows.Forms.Label
    Private WithEvents chkAltChartTemplateForPrinting As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkAllowAnalytics As DevExpress.XtraEditors.CheckEdit
    Private WithEvents tbpGrinders As DevExpress.XtraTab.XtraTabPage
    Private WithEvents ucGrinders As OptionsGrindersV
    Private WithEvents lboxSelectedAnalyses As System.Windows.Forms.CheckedListBox
End Class

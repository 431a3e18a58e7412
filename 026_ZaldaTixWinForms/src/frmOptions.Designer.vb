Namespace ZaldaTix.WinForms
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
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton
        Me.btnSpreadsheetPath = New DevExpress.XtraEditors.SimpleButton
        Me.txtSpreadsheetPath = New DevExpress.XtraEditors.TextEdit
        Me.txtProjectPath = New DevExpress.XtraEditors.TextEdit
        Me.ddDefaultFileType = New LORDATIX.UI.Win.DXComboBox3
        Me.chkLeftRightWarning = New DevExpress.XtraEditors.CheckEdit
        Me.btnProjectPathBrowse = New DevExpress.XtraEditors.SimpleButton
        Me.chkRecordingLog = New DevExpress.XtraEditors.CheckEdit
        Me.chkMetric = New DevExpress.XtraEditors.CheckEdit
        Me.chkShowOnline = New DevExpress.XtraEditors.CheckEdit
        Me.ddDefaultAnalysis = New LORDATIX.UI.Win.DXComboBox3
        Me.lblSelectedAnalyses = New DevExpress.XtraEditors.LabelControl
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.lblProjectPath = New DevExpress.XtraEditors.LabelControl
        Me.lblSpreadsheetPath = New DevExpress.XtraEditors.LabelControl
        Me.lblDefaultFileType = New DevExpress.XtraEditors.LabelControl
        Me.lboxSelectedAnalyses = New LORDATIX.UI.Win.DXCheckedListBox
        Me.chkAltChartTemplateForPrinting = New DevExpress.XtraEditors.CheckEdit
        Me.lblMapBingLicense = New DevExpress.XtraEditors.LabelControl
        Me.txtMapBingLicense = New DevExpress.XtraEditors.TextEdit
        Me.tbpGeneral = New DevExpress.XtraTab.XtraTabPage
        Me.lblDefaultAnalysis = New DevExpress.XtraEditors.LabelControl
        Me.tbpAnalysis = New DevExpress.XtraTab.XtraTabPage
        Me.tbpDefaultChartColors = New DevExpress.XtraTab.XtraTabPage
        Me.ucDefaultChartColors = New ucChartTemplate
        Me.tbpAltChartColors = New DevExpress.XtraTab.XtraTabPage
        Me.ucAltChartColors = New ucChartTemplate
        Me.tabOptions = New DevExpress.XtraTab.XtraTabControl
        CType(Me.txtSpreadsheetPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLeftRightWarning.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRecordingLog.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkShowOnline.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDefaultAnalysis.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOptions.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        CType(Me.chkAltChartTemplateForPrinting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMapBingLicense.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpAnalysis.SuspendLayout()
        CType(Me.lboxSelectedAnalyses, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'btnSpreadsheetPath
        '
        Me.btnSpreadsheetPath.Location = New System.Drawing.Point(430, 127)
        Me.btnSpreadsheetPath.Name = "btnSpreadsheetPath"
        Me.btnSpreadsheetPath.Size = New System.Drawing.Size(100, 22)
        Me.btnSpreadsheetPath.TabIndex = 10
        Me.btnSpreadsheetPath.Text = "btnSpreadsheetPath"
        '
        'txtSpreadsheetPath
        '
        Me.txtSpreadsheetPath.Location = New System.Drawing.Point(137, 129)
        Me.txtSpreadsheetPath.Name = "txtSpreadsheetPath"
        Me.txtSpreadsheetPath.Properties.ReadOnly = True
        Me.txtSpreadsheetPath.Size = New System.Drawing.Size(287, 20)
        Me.txtSpreadsheetPath.TabIndex = 9
        '
        'txtProjectPath
        '
        Me.txtProjectPath.Location = New System.Drawing.Point(137, 155)
        Me.txtProjectPath.Name = "txtProjectPath"
        Me.txtProjectPath.Properties.ReadOnly = True
        Me.txtProjectPath.Size = New System.Drawing.Size(287, 20)
        Me.txtProjectPath.TabIndex = 12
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
        Me.ddDefaultFileType.TabIndex = 7
        '
        'chkLeftRightWarning
        '
        Me.chkLeftRightWarning.Location = New System.Drawing.Point(3, 400)
        Me.chkLeftRightWarning.Name = "chkLeftRightWarning"
        Me.chkLeftRightWarning.Properties.AutoWidth = True
        Me.chkLeftRightWarning.Properties.Caption = "chkLeftRightWarning"
        Me.chkLeftRightWarning.Size = New System.Drawing.Size(123, 19)
        Me.chkLeftRightWarning.TabIndex = 3
        Me.chkLeftRightWarning.Visible = False
        '
        'btnProjectPathBrowse
        '
        Me.btnProjectPathBrowse.Location = New System.Drawing.Point(430, 153)
        Me.btnProjectPathBrowse.Name = "btnProjectPathBrowse"
        Me.btnProjectPathBrowse.Size = New System.Drawing.Size(100, 22)
        Me.btnProjectPathBrowse.TabIndex = 13
        Me.btnProjectPathBrowse.Text = "btnProjectPathBrowse"
        '
        'chkRecordingLog
        '
        Me.chkRecordingLog.Location = New System.Drawing.Point(11, 28)
        Me.chkRecordingLog.Name = "chkRecordingLog"
        Me.chkRecordingLog.Properties.AutoWidth = True
        Me.chkRecordingLog.Properties.Caption = "chkRecordingLog"
        Me.chkRecordingLog.Size = New System.Drawing.Size(104, 19)
        Me.chkRecordingLog.TabIndex = 1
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
        Me.chkShowOnline.TabIndex = 4
        '
        'ddDefaultAnalysis
        '
        Me.ddDefaultAnalysis.Location = New System.Drawing.Point(209, 22)
        Me.ddDefaultAnalysis.Name = "ddDefaultAnalysis"
        Me.ddDefaultAnalysis.Properties.AccessibleName = Global.Microsoft.VisualBasic.ChrW(0) & "?????????????????????"
        Me.ddDefaultAnalysis.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.ComboBox
        Me.ddDefaultAnalysis.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDefaultAnalysis.Properties.DropDownRows = 10
        Me.ddDefaultAnalysis.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddDefaultAnalysis.Size = New System.Drawing.Size(200, 20)
        Me.ddDefaultAnalysis.TabIndex = 3
        '
        'lblSelectedAnalyses
        '
        Me.lblSelectedAnalyses.Location = New System.Drawing.Point(3, 3)
        Me.lblSelectedAnalyses.Name = "lblSelectedAnalyses"
        Me.lblSelectedAnalyses.Size = New System.Drawing.Size(94, 13)
        Me.lblSelectedAnalyses.TabIndex = 0
        Me.lblSelectedAnalyses.Text = "lblSelectedAnalyses"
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
        'lblProjectPath
        '
        Me.lblProjectPath.Location = New System.Drawing.Point(13, 158)
        Me.lblProjectPath.Name = "lblProjectPath"
        Me.lblProjectPath.Size = New System.Drawing.Size(66, 13)
        Me.lblProjectPath.TabIndex = 11
        Me.lblProjectPath.Text = "lblProjectPath"
        '
        'lblSpreadsheetPath
        '
        Me.lblSpreadsheetPath.Location = New System.Drawing.Point(13, 132)
        Me.lblSpreadsheetPath.Name = "lblSpreadsheetPath"
        Me.lblSpreadsheetPath.Size = New System.Drawing.Size(93, 13)
        Me.lblSpreadsheetPath.TabIndex = 8
        Me.lblSpreadsheetPath.Text = "lblSpreadsheetPath"
        '
        'lblDefaultFileType
        '
        Me.lblDefaultFileType.Location = New System.Drawing.Point(13, 106)
        Me.lblDefaultFileType.Name = "lblDefaultFileType"
        Me.lblDefaultFileType.Size = New System.Drawing.Size(85, 13)
        Me.lblDefaultFileType.TabIndex = 6
        Me.lblDefaultFileType.Text = "lblDefaultFileType"
        '
        'lboxSelectedAnalyses
        '
        Me.lboxSelectedAnalyses.CheckOnClick = True
        Me.lboxSelectedAnalyses.Location = New System.Drawing.Point(3, 22)
        Me.lboxSelectedAnalyses.Name = "lboxSelectedAnalyses"
        Me.lboxSelectedAnalyses.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lboxSelectedAnalyses.Size = New System.Drawing.Size(200, 220)
        Me.lboxSelectedAnalyses.TabIndex = 1
        '
        'chkAltChartTemplateForPrinting
        '
        Me.chkAltChartTemplateForPrinting.Location = New System.Drawing.Point(11, 78)
        Me.chkAltChartTemplateForPrinting.Name = "chkAltChartTemplateForPrinting"
        Me.chkAltChartTemplateForPrinting.Properties.AutoWidth = True
        Me.chkAltChartTemplateForPrinting.Properties.Caption = "chkAltChartTemplateForPrinting"
        Me.chkAltChartTemplateForPrinting.Size = New System.Drawing.Size(175, 19)
        Me.chkAltChartTemplateForPrinting.TabIndex = 5
        '
        'lblMapBingLicense
        '
        Me.lblMapBingLicense.Location = New System.Drawing.Point(13, 184)
        Me.lblMapBingLicense.Name = "lblMapBingLicense"
        Me.lblMapBingLicense.Size = New System.Drawing.Size(85, 13)
        Me.lblMapBingLicense.TabIndex = 14
        Me.lblMapBingLicense.Text = "lblMapBingLicense"
        '
        'txtMapBingLicense
        '
        Me.txtMapBingLicense.Location = New System.Drawing.Point(137, 181)
        Me.txtMapBingLicense.Name = "txtMapBingLicense"
        Me.txtMapBingLicense.Size = New System.Drawing.Size(287, 20)
        Me.txtMapBingLicense.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.lblMapBingLicense)
        Me.tbpGeneral.Controls.Add(Me.txtMapBingLicense)
        Me.tbpGeneral.Controls.Add(Me.chkAltChartTemplateForPrinting)
        Me.tbpGeneral.Controls.Add(Me.lblProjectPath)
        Me.tbpGeneral.Controls.Add(Me.lblSpreadsheetPath)
        Me.tbpGeneral.Controls.Add(Me.lblDefaultFileType)
        Me.tbpGeneral.Controls.Add(Me.btnProjectPathBrowse)
        Me.tbpGeneral.Controls.Add(Me.txtProjectPath)
        Me.tbpGeneral.Controls.Add(Me.btnSpreadsheetPath)
        Me.tbpGeneral.Controls.Add(Me.chkMetric)
        Me.tbpGeneral.Controls.Add(Me.chkRecordingLog)
        Me.tbpGeneral.Controls.Add(Me.txtSpreadsheetPath)
        Me.tbpGeneral.Controls.Add(Me.chkLeftRightWarning)
        Me.tbpGeneral.Controls.Add(Me.ddDefaultFileType)
        Me.tbpGeneral.Controls.Add(Me.chkShowOnline)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(538, 418)
        Me.tbpGeneral.Text = "tbpGeneral"
        '
        'lblDefaultAnalysis
        '
        Me.lblDefaultAnalysis.Location = New System.Drawing.Point(209, 3)
        Me.lblDefaultAnalysis.Name = "lblDefaultAnalysis"
        Me.lblDefaultAnalysis.Size = New System.Drawing.Size(84, 13)
        Me.lblDefaultAnalysis.TabIndex = 2
        Me.lblDefaultAnalysis.Text = "lblDefaultAnalysis"
        '
        'tbpAnalysis
        '
        Me.tbpAnalysis.Controls.Add(Me.lboxSelectedAnalyses)
        Me.tbpAnalysis.Controls.Add(Me.lblDefaultAnalysis)
        Me.tbpAnalysis.Controls.Add(Me.lblSelectedAnalyses)
        Me.tbpAnalysis.Controls.Add(Me.ddDefaultAnalysis)
        Me.tbpAnalysis.Name = "tbpAnalysis"
        Me.tbpAnalysis.Size = New System.Drawing.Size(538, 418)
        Me.tbpAnalysis.Text = "tbpAnalysis"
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
        Me.ucDefaultChartColors.Location = New System.Drawing.Point(0, 0)
        Me.ucDefaultChartColors.Name = "ucDefaultChartColors"
        Me.ucDefaultChartColors.Size = New System.Drawing.Size(538, 428)
        Me.ucDefaultChartColors.TabIndex = 20
        '
        'tbpAltChartColors
        '
        Me.tbpAltChartColors.Controls.Add(Me.ucAltChartColors)
        Me.tbpAltChartColors.Name = "tbpAltChartColors"
        Me.tbpAltChartColors.Size = New System.Drawing.Size(538, 418)
        Me.tbpAltChartColors.Text = "tbpAltChartColors"
        '
        'ucAltChartColors
        '
        Me.ucAltChartColors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucAltChartColors.Location = New System.Drawing.Point(0, 0)
        Me.ucAltChartColors.Name = "ucAltChartColors"
        Me.ucAltChartColors.Size = New System.Drawing.Size(538, 418)
        Me.ucAltChartColors.TabIndex = 22
        '
        'tabOptions
        '
        Me.tabOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabOptions.Location = New System.Drawing.Point(0, 0)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedTabPage = Me.tbpGeneral
        Me.tabOptions.Size = New System.Drawing.Size(544, 456)
        Me.tabOptions.TabIndex = 0
        Me.tabOptions.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tbpGeneral, Me.tbpAnalysis, Me.tbpDefaultChartColors, Me.tbpAltChartColors})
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
        CType(Me.txtSpreadsheetPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDefaultFileType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLeftRightWarning.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRecordingLog.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMetric.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkShowOnline.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDefaultAnalysis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOptions.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        CType(Me.chkAltChartTemplateForPrinting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMapBingLicense.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpAnalysis.ResumeLayout(False)
        Me.tbpAnalysis.PerformLayout()
        CType(Me.lboxSelectedAnalyses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpDefaultChartColors.ResumeLayout(False)
        Me.tbpAltChartColors.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents lblDefaultAnalysis As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddDefaultAnalysis As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents tbpGeneral As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpAnalysis As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpDefaultChartColors As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tbpAltChartColors As DevExpress.XtraTab.XtraTabPage
    Private WithEvents tabOptions As DevExpress.XtraTab.XtraTabControl
    Private WithEvents ucDefaultChartColors As ucChartTemplate
    Private WithEvents ucAltChartColors As ucChartTemplate
    Private WithEvents btnSpreadsheetPath As DevExpress.XtraEditors.SimpleButton
    Private WithEvents txtSpreadsheetPath As DevExpress.XtraEditors.TextEdit
    Private WithEvents txtProjectPath As DevExpress.XtraEditors.TextEdit
    Private WithEvents ddDefaultFileType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents chkLeftRightWarning As DevExpress.XtraEditors.CheckEdit
    Private WithEvents btnProjectPathBrowse As DevExpress.XtraEditors.SimpleButton
    Private WithEvents chkRecordingLog As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkMetric As DevExpress.XtraEditors.CheckEdit
    Private WithEvents chkShowOnline As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblSelectedAnalyses As DevExpress.XtraEditors.LabelControl
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblProjectPath As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblSpreadsheetPath As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblDefaultFileType As DevExpress.XtraEditors.LabelControl
    Private WithEvents lboxSelectedAnalyses As LORDATIX.UI.Win.DXCheckedListBox
    Private WithEvents chkAltChartTemplateForPrinting As DevExpress.XtraEditors.CheckEdit
    Private WithEvents lblMapBingLicense As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtMapBingLicense As DevExpress.XtraEditors.TextEdit
End Class
End Namespace

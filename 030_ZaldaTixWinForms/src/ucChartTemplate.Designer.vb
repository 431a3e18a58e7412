<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChartTemplate
    Inherits System.Windows.Forms.UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChartTemplate))
        Me.lblBackgroundColor = New System.Windows.Forms.Label()
        Me.ddBackgroundColor = New DevExpress.XtraEditors.ColorEdit()
        Me.lboxStyles = New DevExpress.XtraEditors.ImageListBoxControl()
        Me.ddLineColor = New DevExpress.XtraEditors.ColorEdit()
        Me.lblLineColor = New System.Windows.Forms.Label()
        Me.lblLinePattern = New System.Windows.Forms.Label()
        Me.lblLineThickness = New System.Windows.Forms.Label()
        Me.udLineThickness = New DevExpress.XtraEditors.SpinEdit()
        Me.dlgFont = New System.Windows.Forms.FontDialog()
        Me.btnAxisFont = New DevExpress.XtraEditors.SimpleButton()
        Me.ddLinePattern = New ZaldaTix.WinForms.DXComboBox3()
        Me.chartTemplate = New LORDATIX.UI.Win.ChartEx()
        Me.btnLegendFont = New DevExpress.XtraEditors.SimpleButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.ddBackgroundColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lboxStyles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddLineColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udLineThickness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddLinePattern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chartTemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblBackgroundColor
        '
        Me.lblBackgroundColor.AutoSize = True
        Me.lblBackgroundColor.Location = New System.Drawing.Point(2, 38)
        Me.lblBackgroundColor.Name = "lblBackgroundColor"
        Me.lblBackgroundColor.Size = New System.Drawing.Size(91, 13)
        Me.lblBackgroundColor.TabIndex = 2
        Me.lblBackgroundColor.Text = "lblBackgroundColor"
        '
        'ddBackgroundColor
        '
        Me.ddBackgroundColor.EditValue = System.Drawing.Color.Empty
        Me.ddBackgroundColor.Location = New System.Drawing.Point(100, 35)
        Me.ddBackgroundColor.Name = "ddBackgroundColor"
        Me.ddBackgroundColor.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddBackgroundColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddBackgroundColor.Properties.ShowCustomColors = False
        Me.ddBackgroundColor.Properties.ShowSystemColors = False
        Me.ddBackgroundColor.Size = New System.Drawing.Size(156, 20)
        Me.ddBackgroundColor.TabIndex = 3
        '
        'lboxStyles
        '
        Me.lboxStyles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lboxStyles.HighlightedItemStyle = DevExpress.XtraEditors.HighlightStyle.Skinned
        Me.lboxStyles.HotTrackSelectMode = DevExpress.XtraEditors.HotTrackSelectMode.SelectItemOnHotTrackEx
        Me.lboxStyles.Location = New System.Drawing.Point(454, 67)
        Me.lboxStyles.Name = "lboxStyles"
        Me.lboxStyles.Size = New System.Drawing.Size(244, 336)
        Me.lboxStyles.TabIndex = 7
        '
        'ddLineColor
        '
        Me.ddLineColor.EditValue = System.Drawing.Color.Empty
        Me.ddLineColor.Location = New System.Drawing.Point(91, 3)
        Me.ddLineColor.Name = "ddLineColor"
        Me.ddLineColor.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddLineColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddLineColor.Properties.ShowCustomColors = False
        Me.ddLineColor.Properties.ShowSystemColors = False
        Me.ddLineColor.Size = New System.Drawing.Size(156, 20)
        Me.ddLineColor.TabIndex = 9
        '
        'lblLineColor
        '
        Me.lblLineColor.AutoSize = True
        Me.lblLineColor.Location = New System.Drawing.Point(5, 6)
        Me.lblLineColor.Name = "lblLineColor"
        Me.lblLineColor.Size = New System.Drawing.Size(54, 13)
        Me.lblLineColor.TabIndex = 8
        Me.lblLineColor.Text = "lblLineColor"
        '
        'lblLinePattern
        '
        Me.lblLinePattern.AutoSize = True
        Me.lblLinePattern.Location = New System.Drawing.Point(5, 32)
        Me.lblLinePattern.Name = "lblLinePattern"
        Me.lblLinePattern.Size = New System.Drawing.Size(65, 13)
        Me.lblLinePattern.TabIndex = 10
        Me.lblLinePattern.Text = "lblLinePattern"
        '
        'lblLineThickness
        '
        Me.lblLineThickness.AutoSize = True
        Me.lblLineThickness.Location = New System.Drawing.Point(5, 58)
        Me.lblLineThickness.Name = "lblLineThickness"
        Me.lblLineThickness.Size = New System.Drawing.Size(75, 13)
        Me.lblLineThickness.TabIndex = 12
        Me.lblLineThickness.Text = "lblLineThickness"
        '
        'udLineThickness
        '
        Me.udLineThickness.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udLineThickness.Location = New System.Drawing.Point(167, 55)
        Me.udLineThickness.Name = "udLineThickness"
        Me.udLineThickness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.udLineThickness.Properties.DisplayFormat.FormatString = "0"
        Me.udLineThickness.Properties.EditFormat.FormatString = "0"
        Me.udLineThickness.Properties.IsFloatValue = False
        Me.udLineThickness.Properties.Mask.EditMask = "N00"
        Me.udLineThickness.Properties.MaxValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.udLineThickness.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udLineThickness.Size = New System.Drawing.Size(80, 20)
        Me.udLineThickness.TabIndex = 13
        '
        'dlgFont
        '
        Me.dlgFont.AllowScriptChange = False
        Me.dlgFont.AllowVerticalFonts = False
        Me.dlgFont.FontMustExist = True
        Me.dlgFont.ScriptsOnly = True
        Me.dlgFont.ShowColor = True
        Me.dlgFont.ShowEffects = False
        '
        'btnAxisFont
        '
        Me.btnAxisFont.Location = New System.Drawing.Point(3, 3)
        Me.btnAxisFont.Name = "btnAxisFont"
        Me.btnAxisFont.Size = New System.Drawing.Size(90, 23)
        Me.btnAxisFont.TabIndex = 0
        Me.btnAxisFont.Text = "btnAxisFont"
        '
        'ddLinePattern
        '
        Me.ddLinePattern.Location = New System.Drawing.Point(91, 29)
        Me.ddLinePattern.Name = "ddLinePattern"
        Me.ddLinePattern.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddLinePattern.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddLinePattern.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddLinePattern.Size = New System.Drawing.Size(156, 20)
        Me.ddLinePattern.TabIndex = 11
        '
        'chartTemplate
        '
        Me.chartTemplate.ChartTemplate = Nothing
        Me.chartTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartTemplate.Location = New System.Drawing.Point(3, 67)
        Me.chartTemplate.Name = "chartTemplate"
        Me.chartTemplate.PropBag = resources.GetString("chartTemplate.PropBag")
        Me.TableLayoutPanel1.SetRowSpan(Me.chartTemplate, 2)
        Me.chartTemplate.Size = New System.Drawing.Size(445, 414)
        Me.chartTemplate.TabIndex = 4
        Me.chartTemplate.TabStop = False
        Me.chartTemplate.UseDoubleBuffer = True
        Me.chartTemplate.Visible = True
        '
        'btnLegendFont
        '
        Me.btnLegendFont.Location = New System.Drawing.Point(99, 3)
        Me.btnLegendFont.Name = "btnLegendFont"
        Me.btnLegendFont.Size = New System.Drawing.Size(90, 23)
        Me.btnLegendFont.TabIndex = 1
        Me.btnLegendFont.Text = "btnLegendFont"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ddLineColor)
        Me.Panel1.Controls.Add(Me.lblLineColor)
        Me.Panel1.Controls.Add(Me.lblLinePattern)
        Me.Panel1.Controls.Add(Me.lblLineThickness)
        Me.Panel1.Controls.Add(Me.udLineThickness)
        Me.Panel1.Controls.Add(Me.ddLinePattern)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(451, 406)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(250, 78)
        Me.Panel1.TabIndex = 15
        '
        'Panel2
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel2, 2)
        Me.Panel2.Controls.Add(Me.btnAxisFont)
        Me.Panel2.Controls.Add(Me.lblBackgroundColor)
        Me.Panel2.Controls.Add(Me.btnLegendFont)
        Me.Panel2.Controls.Add(Me.ddBackgroundColor)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(695, 58)
        Me.Panel2.TabIndex = 15
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.lboxStyles, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.chartTemplate, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(701, 484)
        Me.TableLayoutPanel1.TabIndex = 17
        '
        'ucChartTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.DoubleBuffered = True
        Me.Name = "ucChartTemplate"
        Me.Size = New System.Drawing.Size(701, 484)
        CType(Me.ddBackgroundColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lboxStyles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddLineColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udLineThickness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddLinePattern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chartTemplate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblBackgroundColor As Label
    Private WithEvents chartTemplate As LORDATIX.UI.Win.ChartEx
    Private WithEvents ddBackgroundColor As DevExpress.XtraEditors.ColorEdit
    Private WithEvents lboxStyles As DevExpress.XtraEditors.ImageListBoxControl
    Private WithEvents ddLineColor As DevExpress.XtraEditors.ColorEdit
    Private WithEvents lblLineColor As Label
    Private WithEvents lblLinePattern As Label
    Private WithEvents lblLineThickness As Label
    Private WithEvents ddLinePattern As DXComboBox3
    Private WithEvents udLineThickness As DevExpress.XtraEditors.SpinEdit
    Private WithEvents btnAxisFont As DevExpress.XtraEditors.SimpleButton
    Private WithEvents dlgFont As System.Windows.Forms.FontDialog
    Private WithEvents btnLegendFont As DevExpress.XtraEditors.SimpleButton
    Private WithEvents TableLayoutPanel1 As TableLayoutPanel
    Private WithEvents Panel1 As Panel
    Private WithEvents Panel2 As Panel
End Class

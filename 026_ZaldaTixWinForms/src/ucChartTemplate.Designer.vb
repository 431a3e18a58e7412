Namespace ZaldaTix.WinForms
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChartTemplate))
        Me.lblBackgroundColor = New DevExpress.XtraEditors.LabelControl()
        Me.btnAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.btnRemove = New DevExpress.XtraEditors.SimpleButton()
        Me.ddBackgroundColor = New DevExpress.XtraEditors.ColorEdit()
        Me.lboxStyles = New DevExpress.XtraEditors.ImageListBoxControl()
        Me.ddLineColor = New DevExpress.XtraEditors.ColorEdit()
        Me.lblLineColor = New DevExpress.XtraEditors.LabelControl()
        Me.lblLinePattern = New DevExpress.XtraEditors.LabelControl()
        Me.lblLineThickness = New DevExpress.XtraEditors.LabelControl()
        Me.udLineThickness = New DevExpress.XtraEditors.SpinEdit()
        Me.dlgAxisFont = New System.Windows.Forms.FontDialog()
        Me.btnAxisFont = New DevExpress.XtraEditors.SimpleButton()
        Me.ddLinePattern = New LORDATIX.UI.Win.DXComboBox3()
        Me.chartTemplate = New LORDATIX.UI.Win.ChartEx()
        CType(Me.ddBackgroundColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lboxStyles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddLineColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udLineThickness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddLinePattern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chartTemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblBackgroundColor
        '
        Me.lblBackgroundColor.Location = New System.Drawing.Point(3, 40)
        Me.lblBackgroundColor.Name = "lblBackgroundColor"
        Me.lblBackgroundColor.Size = New System.Drawing.Size(91, 13)
        Me.lblBackgroundColor.TabIndex = 1
        Me.lblBackgroundColor.Text = "lblBackgroundColor"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(286, 5)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 4
        Me.btnAdd.Text = "btnAdd"
        Me.btnAdd.Visible = False
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(366, 5)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRemove.TabIndex = 5
        Me.btnRemove.Text = "btnRemove"
        Me.btnRemove.Visible = False
        '
        'ddBackgroundColor
        '
        Me.ddBackgroundColor.EditValue = System.Drawing.Color.Empty
        Me.ddBackgroundColor.Location = New System.Drawing.Point(124, 37)
        Me.ddBackgroundColor.Name = "ddBackgroundColor"
        Me.ddBackgroundColor.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddBackgroundColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddBackgroundColor.Properties.ShowCustomColors = False
        Me.ddBackgroundColor.Properties.ShowSystemColors = False
        Me.ddBackgroundColor.Size = New System.Drawing.Size(156, 20)
        Me.ddBackgroundColor.TabIndex = 2
        '
        'lboxStyles
        '
        Me.lboxStyles.HighlightedItemStyle = DevExpress.XtraEditors.HighlightStyle.Standard
        Me.lboxStyles.HotTrackSelectMode = DevExpress.XtraEditors.HotTrackSelectMode.SelectItemOnHotTrackEx
        Me.lboxStyles.Location = New System.Drawing.Point(286, 63)
        Me.lboxStyles.Name = "lboxStyles"
        Me.lboxStyles.Size = New System.Drawing.Size(236, 250)
        Me.lboxStyles.TabIndex = 6
        '
        'ddLineColor
        '
        Me.ddLineColor.EditValue = System.Drawing.Color.Empty
        Me.ddLineColor.Location = New System.Drawing.Point(366, 319)
        Me.ddLineColor.Name = "ddLineColor"
        Me.ddLineColor.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddLineColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddLineColor.Properties.ShowCustomColors = False
        Me.ddLineColor.Properties.ShowSystemColors = False
        Me.ddLineColor.Size = New System.Drawing.Size(156, 20)
        Me.ddLineColor.TabIndex = 8
        '
        'lblLineColor
        '
        Me.lblLineColor.Location = New System.Drawing.Point(286, 322)
        Me.lblLineColor.Name = "lblLineColor"
        Me.lblLineColor.Size = New System.Drawing.Size(54, 13)
        Me.lblLineColor.TabIndex = 7
        Me.lblLineColor.Text = "lblLineColor"
        '
        'lblLinePattern
        '
        Me.lblLinePattern.Location = New System.Drawing.Point(286, 348)
        Me.lblLinePattern.Name = "lblLinePattern"
        Me.lblLinePattern.Size = New System.Drawing.Size(65, 13)
        Me.lblLinePattern.TabIndex = 9
        Me.lblLinePattern.Text = "lblLinePattern"
        '
        'lblLineThickness
        '
        Me.lblLineThickness.Location = New System.Drawing.Point(286, 374)
        Me.lblLineThickness.Name = "lblLineThickness"
        Me.lblLineThickness.Size = New System.Drawing.Size(75, 13)
        Me.lblLineThickness.TabIndex = 11
        Me.lblLineThickness.Text = "lblLineThickness"
        '
        'udLineThickness
        '
        Me.udLineThickness.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udLineThickness.Location = New System.Drawing.Point(442, 371)
        Me.udLineThickness.Name = "udLineThickness"
        Me.udLineThickness.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.udLineThickness.Properties.DisplayFormat.FormatString = "{0:d}"
        Me.udLineThickness.Properties.EditFormat.FormatString = "{0:d}"
        Me.udLineThickness.Properties.IsFloatValue = False
        Me.udLineThickness.Properties.Mask.EditMask = "d"
        Me.udLineThickness.Properties.MaxValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.udLineThickness.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udLineThickness.Size = New System.Drawing.Size(80, 20)
        Me.udLineThickness.TabIndex = 12
        '
        'dlgAxisFont
        '
        Me.dlgAxisFont.AllowScriptChange = False
        Me.dlgAxisFont.AllowVerticalFonts = False
        Me.dlgAxisFont.FontMustExist = True
        Me.dlgAxisFont.ScriptsOnly = True
        Me.dlgAxisFont.ShowColor = True
        Me.dlgAxisFont.ShowEffects = False
        '
        'btnAxisFont
        '
        Me.btnAxisFont.Location = New System.Drawing.Point(0, 5)
        Me.btnAxisFont.Name = "btnAxisFont"
        Me.btnAxisFont.Size = New System.Drawing.Size(90, 23)
        Me.btnAxisFont.TabIndex = 0
        Me.btnAxisFont.Text = "btnAxisFont"
        '
        'ddLinePattern
        '
        Me.ddLinePattern.Location = New System.Drawing.Point(366, 345)
        Me.ddLinePattern.Name = "ddLinePattern"
        Me.ddLinePattern.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddLinePattern.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddLinePattern.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddLinePattern.Size = New System.Drawing.Size(156, 20)
        Me.ddLinePattern.TabIndex = 10
        '
        'chartTemplate
        '
        Me.chartTemplate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chartTemplate.ChartTemplate = Nothing
        Me.chartTemplate.Location = New System.Drawing.Point(0, 63)
        Me.chartTemplate.Name = "chartTemplate"
        Me.chartTemplate.PropBag = resources.GetString("chartTemplate.PropBag")
        Me.chartTemplate.Size = New System.Drawing.Size(280, 390)
        Me.chartTemplate.TabIndex = 3
        Me.chartTemplate.TabStop = False
        Me.chartTemplate.UseDoubleBuffer = True
        '
        'ucChartTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnAxisFont)
        Me.Controls.Add(Me.udLineThickness)
        Me.Controls.Add(Me.ddLinePattern)
        Me.Controls.Add(Me.lblLineThickness)
        Me.Controls.Add(Me.lblLinePattern)
        Me.Controls.Add(Me.ddLineColor)
        Me.Controls.Add(Me.lblLineColor)
        Me.Controls.Add(Me.lboxStyles)
        Me.Controls.Add(Me.ddBackgroundColor)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.chartTemplate)
        Me.Controls.Add(Me.lblBackgroundColor)
        Me.DoubleBuffered = True
        Me.Name = "ucChartTemplate"
        Me.Size = New System.Drawing.Size(524, 453)
        CType(Me.ddBackgroundColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lboxStyles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddLineColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udLineThickness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddLinePattern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chartTemplate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblBackgroundColor As DevExpress.XtraEditors.LabelControl
    Private WithEvents chartTemplate As LORDATIX.UI.Win.ChartEx
    Private WithEvents btnAdd As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnRemove As DevExpress.XtraEditors.SimpleButton
    Private WithEvents ddBackgroundColor As DevExpress.XtraEditors.ColorEdit
    Private WithEvents lboxStyles As DevExpress.XtraEditors.ImageListBoxControl
    Private WithEvents ddLineColor As DevExpress.XtraEditors.ColorEdit
    Private WithEvents lblLineColor As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblLinePattern As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblLineThickness As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddLinePattern As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents udLineThickness As DevExpress.XtraEditors.SpinEdit
    Private WithEvents btnAxisFont As DevExpress.XtraEditors.SimpleButton
    Private WithEvents dlgAxisFont As System.Windows.Forms.FontDialog

End Class
End Namespace

Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisRQMain
    Inherits IAnalysisControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.ddRQIndex = New LORDATIX.UI.Win.DXComboBox3()
        Me.txtThreshold = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.pnlInputs = New DevExpress.XtraEditors.PanelControl()
        Me.txtBaselength = New LORDATIX.UI.Win.DxNumericTextBox()
        Me.lblBaselength = New DevExpress.XtraEditors.LabelControl()
        Me.lblThreshold = New DevExpress.XtraEditors.LabelControl()
        Me.lblRQIndex = New DevExpress.XtraEditors.LabelControl()
        Me.lblAnalyisType = New DevExpress.XtraEditors.LabelControl()
        Me.ddAnalysisType = New LORDATIX.UI.Win.DXComboBox3()
        Me.chkExcludeLeaveOuts = New DevExpress.XtraEditors.CheckEdit()
        Me.pnlResults = New DevExpress.XtraEditors.PanelControl()
        CType(Me.pnlTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlParent.SuspendLayout()
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInputs.SuspendLayout()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddAnalysisType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeLeaveOuts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitle
        '
        Me.pnlTitle.Size = New System.Drawing.Size(673, 33)
        Me.pnlTitle.TabIndex = 0
        '
        'pnlParent
        '
        Me.pnlParent.Controls.Add(Me.pnlResults)
        Me.pnlParent.Controls.Add(Me.pnlInputs)
        Me.pnlParent.Controls.Add(Me.ucProfiles)
        Me.pnlParent.Size = New System.Drawing.Size(673, 432)
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultiSelection = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(250, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(423, 133)
        Me.ucProfiles.TabIndex = 2
        '
        'ddRQIndex
        '
        Me.ddRQIndex.Location = New System.Drawing.Point(143, 31)
        Me.ddRQIndex.MaximumSize = New System.Drawing.Size(100, 0)
        Me.ddRQIndex.MinimumSize = New System.Drawing.Size(100, 0)
        Me.ddRQIndex.Name = "ddRQIndex"
        Me.ddRQIndex.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddRQIndex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddRQIndex.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddRQIndex.Size = New System.Drawing.Size(100, 20)
        Me.ddRQIndex.TabIndex = 3
        '
        'txtThreshold
        '
        Me.txtThreshold.CausesValidation = False
        Me.txtThreshold.EnterMoveNextControl = True
        Me.txtThreshold.Location = New System.Drawing.Point(143, 57)
        Me.txtThreshold.Name = "txtThreshold"
        Me.txtThreshold.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        Me.txtThreshold.Properties.Appearance.Options.UseTextOptions = True
        Me.txtThreshold.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtThreshold.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtThreshold.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtThreshold.Properties.Mask.ShowPlaceHolders = False
        Me.txtThreshold.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtThreshold.Size = New System.Drawing.Size(100, 20)
        Me.txtThreshold.TabIndex = 5
        '
        'pnlInputs
        '
        Me.pnlInputs.Controls.Add(Me.txtBaselength)
        Me.pnlInputs.Controls.Add(Me.lblBaselength)
        Me.pnlInputs.Controls.Add(Me.lblThreshold)
        Me.pnlInputs.Controls.Add(Me.lblRQIndex)
        Me.pnlInputs.Controls.Add(Me.lblAnalyisType)
        Me.pnlInputs.Controls.Add(Me.ddAnalysisType)
        Me.pnlInputs.Controls.Add(Me.txtThreshold)
        Me.pnlInputs.Controls.Add(Me.ddRQIndex)
        Me.pnlInputs.Location = New System.Drawing.Point(0, 2)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Size = New System.Drawing.Size(248, 133)
        Me.pnlInputs.TabIndex = 1
        '
        'txtBaselength
        '
        Me.txtBaselength.CausesValidation = False
        Me.txtBaselength.EnterMoveNextControl = True
        Me.txtBaselength.Location = New System.Drawing.Point(143, 83)
        Me.txtBaselength.Name = "txtBaselength"
        Me.txtBaselength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        Me.txtBaselength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBaselength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBaselength.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.txtBaselength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtBaselength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtBaselength.Properties.Mask.ShowPlaceHolders = False
        Me.txtBaselength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtBaselength.Size = New System.Drawing.Size(100, 20)
        Me.txtBaselength.TabIndex = 7
        '
        'lblBaselength
        '
        Me.lblBaselength.Location = New System.Drawing.Point(5, 86)
        Me.lblBaselength.Name = "lblBaselength"
        Me.lblBaselength.Size = New System.Drawing.Size(63, 13)
        Me.lblBaselength.TabIndex = 6
        Me.lblBaselength.Text = "lblBaselength"
        '
        'lblThreshold
        '
        Me.lblThreshold.Location = New System.Drawing.Point(7, 60)
        Me.lblThreshold.Name = "lblThreshold"
        Me.lblThreshold.Size = New System.Drawing.Size(57, 13)
        Me.lblThreshold.TabIndex = 4
        Me.lblThreshold.Text = "lblThreshold"
        '
        'lblRQIndex
        '
        Me.lblRQIndex.Location = New System.Drawing.Point(7, 34)
        Me.lblRQIndex.Name = "lblRQIndex"
        Me.lblRQIndex.Size = New System.Drawing.Size(53, 13)
        Me.lblRQIndex.TabIndex = 2
        Me.lblRQIndex.Text = "lblRQIndex"
        '
        'lblAnalyisType
        '
        Me.lblAnalyisType.Location = New System.Drawing.Point(7, 8)
        Me.lblAnalyisType.Name = "lblAnalyisType"
        Me.lblAnalyisType.Size = New System.Drawing.Size(68, 13)
        Me.lblAnalyisType.TabIndex = 0
        Me.lblAnalyisType.Text = "lblAnalyisType"
        '
        'ddAnalysisType
        '
        Me.ddAnalysisType.Location = New System.Drawing.Point(143, 5)
        Me.ddAnalysisType.MaximumSize = New System.Drawing.Size(100, 0)
        Me.ddAnalysisType.MinimumSize = New System.Drawing.Size(100, 0)
        Me.ddAnalysisType.Name = "ddAnalysisType"
        Me.ddAnalysisType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddAnalysisType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddAnalysisType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddAnalysisType.Size = New System.Drawing.Size(100, 20)
        Me.ddAnalysisType.TabIndex = 1
        '
        'chkExcludeLeaveOuts
        '
        Me.chkExcludeLeaveOuts.Location = New System.Drawing.Point(164, 89)
        Me.chkExcludeLeaveOuts.Name = "chkExcludeLeaveOuts"
        Me.chkExcludeLeaveOuts.Properties.Caption = "chkExcludeLeaveOuts"
        Me.chkExcludeLeaveOuts.Size = New System.Drawing.Size(140, 19)
        Me.chkExcludeLeaveOuts.TabIndex = 0
        Me.chkExcludeLeaveOuts.Visible = False
        '
        'pnlResults
        '
        Me.pnlResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlResults.Controls.Add(Me.chkExcludeLeaveOuts)
        Me.pnlResults.Location = New System.Drawing.Point(0, 135)
        Me.pnlResults.Name = "pnlResults"
        Me.pnlResults.Size = New System.Drawing.Size(673, 297)
        Me.pnlResults.TabIndex = 3
        '
        'ucAnalysisRQMain
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAnalysisRQMain"
        Me.Size = New System.Drawing.Size(673, 487)
        CType(Me.pnlTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlParent.ResumeLayout(False)
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddAnalysisType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeLeaveOuts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlResults.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents txtThreshold As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents ddRQIndex As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents pnlInputs As DevExpress.XtraEditors.PanelControl
    Private WithEvents chkExcludeLeaveOuts As DevExpress.XtraEditors.CheckEdit
    Private WithEvents pnlResults As DevExpress.XtraEditors.PanelControl
    Private WithEvents lblBaselength As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblThreshold As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblRQIndex As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblAnalyisType As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddAnalysisType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents txtBaselength As LORDATIX.UI.Win.DxNumericTextBox

End Class
End Namespace

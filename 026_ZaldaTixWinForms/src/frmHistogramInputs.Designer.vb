Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHistogramInputs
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
        Me.lblLower = New DevExpress.XtraEditors.LabelControl
        Me.lblUpper = New DevExpress.XtraEditors.LabelControl
        Me.lblInterval = New DevExpress.XtraEditors.LabelControl
        Me.txtLower = New LORDATIX.UI.Win.DxNumericTextBox
        Me.txtUpper = New LORDATIX.UI.Win.DxNumericTextBox
        Me.txtInterval = New LORDATIX.UI.Win.DxNumericTextBox
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton
        CType(Me.txtLower.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUpper.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInterval.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLower
        '
        Me.lblLower.Location = New System.Drawing.Point(12, 15)
        Me.lblLower.Name = "lblLower"
        Me.lblLower.Size = New System.Drawing.Size(39, 13)
        Me.lblLower.TabIndex = 0
        Me.lblLower.Text = "lblLower"
        '
        'lblUpper
        '
        Me.lblUpper.Location = New System.Drawing.Point(12, 41)
        Me.lblUpper.Name = "lblUpper"
        Me.lblUpper.Size = New System.Drawing.Size(39, 13)
        Me.lblUpper.TabIndex = 2
        Me.lblUpper.Text = "lblUpper"
        '
        'lblInterval
        '
        Me.lblInterval.Location = New System.Drawing.Point(12, 67)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.Size = New System.Drawing.Size(48, 13)
        Me.lblInterval.TabIndex = 4
        Me.lblInterval.Text = "lblInterval"
        '
        'txtLower
        '
        Me.txtLower.CausesValidation = False
        Me.txtLower.EnterMoveNextControl = True
        Me.txtLower.Location = New System.Drawing.Point(150, 12)
        Me.txtLower.Name = "txtLower"
        Me.txtLower.Properties.Appearance.Options.UseTextOptions = True
        Me.txtLower.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtLower.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtLower.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtLower.Properties.Mask.ShowPlaceHolders = False
        Me.txtLower.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtLower.Size = New System.Drawing.Size(70, 20)
        Me.txtLower.TabIndex = 1
        '
        'txtUpper
        '
        Me.txtUpper.CausesValidation = False
        Me.txtUpper.EnterMoveNextControl = True
        Me.txtUpper.Location = New System.Drawing.Point(150, 38)
        Me.txtUpper.Name = "txtUpper"
        Me.txtUpper.Properties.Appearance.Options.UseTextOptions = True
        Me.txtUpper.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtUpper.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtUpper.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtUpper.Properties.Mask.ShowPlaceHolders = False
        Me.txtUpper.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtUpper.Size = New System.Drawing.Size(70, 20)
        Me.txtUpper.TabIndex = 3
        '
        'txtInterval
        '
        Me.txtInterval.CausesValidation = False
        Me.txtInterval.EnterMoveNextControl = True
        Me.txtInterval.Location = New System.Drawing.Point(150, 64)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Properties.Appearance.Options.UseTextOptions = True
        Me.txtInterval.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtInterval.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtInterval.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtInterval.Properties.Mask.ShowPlaceHolders = False
        Me.txtInterval.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtInterval.Size = New System.Drawing.Size(70, 20)
        Me.txtInterval.TabIndex = 5
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(150, 103)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "btnCancel"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(74, 103)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "btnOK"
        '
        'frmHistogramInputs
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(234, 138)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtInterval)
        Me.Controls.Add(Me.txtUpper)
        Me.Controls.Add(Me.txtLower)
        Me.Controls.Add(Me.lblInterval)
        Me.Controls.Add(Me.lblUpper)
        Me.Controls.Add(Me.lblLower)
        Me.DoubleBuffered = True
        Me.Name = "frmStatChartWizardDataHistogramInputs"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmStatChartWizardDataHistogramInputs"
        CType(Me.txtLower.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUpper.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInterval.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblLower As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblUpper As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblInterval As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtLower As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtUpper As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents txtInterval As LORDATIX.UI.Win.DxNumericTextBox
    Private WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
End Class
End Namespace

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class ucAnalysisRQMain
    Inherits IAnalysisControl

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Me.moUCFull IsNot Nothing Then
                Me.moUCFull.Dispose()
            End If
            If Me.moUCFixed IsNot Nothing Then
                Me.moUCFixed.Dispose()
            End If
            If Me.moUCContinuous IsNot Nothing Then
                Me.moUCContinuous.Dispose()
            End If

            If (Me.components IsNot Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'IMPORTANT: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.ddRQIndex = New ZaldaTix.WinForms.DXComboBox3()
        Me.txtThreshold = New ZaldaTix.WinForms.DxNumericTextBox()
        Me.pnlInputs = New DevExpress.XtraEditors.PanelControl()
        Me.txtBaselength = New ZaldaTix.WinForms.DxNumericTextBox()
        Me.lblBaselength = New System.Windows.Forms.Label()
        Me.lblThreshold = New System.Windows.Forms.Label()
        Me.lblRQIndex = New System.Windows.Forms.Label()
        Me.lblAnalyisType = New System.Windows.Forms.Label()
        Me.ddAnalysisType = New ZaldaTix.WinForms.DXComboBox3()
        Me.pnlResults = New DevExpress.XtraEditors.PanelControl()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContent.SuspendLayout()
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInputs.SuspendLayout()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddAnalysisType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        Me.pnlNavigation.Size = New System.Drawing.Size(1069, 33)
        Me.pnlNavigation.TabIndex = 0
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.pnlResults)
        Me.pnlContent.Controls.Add(Me.pnlInputs)
        Me.pnlContent.Controls.Add(Me.ucProfiles)
        Me.pnlContent.Size = New System.Drawing.Size(1069, 678)
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.AllowStandalone250Filter = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(304, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(764, 206)
        Me.ucProfiles.TabIndex = 2
        '
        'ddRQIndex
        '
        Me.ddRQIndex.Location = New System.Drawing.Point(173, 33)
        Me.ddRQIndex.MaximumSize = New System.Drawing.Size(159, 0)
        Me.ddRQIndex.Name = "ddRQIndex"
        Me.ddRQIndex.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddRQIndex.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddRQIndex.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddRQIndex.Size = New System.Drawing.Size(120, 20)
        Me.ddRQIndex.TabIndex = 3
        '
        'txtThreshold
        '
        Me.txtThreshold.CausesValidation = False
        Me.txtThreshold.EnterMoveNextControl = True
        Me.txtThreshold.Location = New System.Drawing.Point(173, 59)
        Me.txtThreshold.Name = "txtThreshold"
        Me.txtThreshold.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtThreshold.Properties.Appearance.Options.UseTextOptions = True
        Me.txtThreshold.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtThreshold.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtThreshold.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtThreshold.Properties.Mask.ShowPlaceHolders = False
        Me.txtThreshold.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtThreshold.Size = New System.Drawing.Size(120, 20)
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
        Me.pnlInputs.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlInputs.Size = New System.Drawing.Size(300, 206)
        Me.pnlInputs.TabIndex = 1
        '
        'txtBaselength
        '
        Me.txtBaselength.CausesValidation = False
        Me.txtBaselength.EnterMoveNextControl = True
        Me.txtBaselength.Location = New System.Drawing.Point(173, 85)
        Me.txtBaselength.Name = "txtBaselength"
        Me.txtBaselength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtBaselength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtBaselength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtBaselength.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.txtBaselength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtBaselength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtBaselength.Properties.Mask.ShowPlaceHolders = False
        Me.txtBaselength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtBaselength.Size = New System.Drawing.Size(120, 20)
        Me.txtBaselength.TabIndex = 7
        '
        'lblBaselength
        '
        Me.lblBaselength.AutoSize = True
        Me.lblBaselength.Location = New System.Drawing.Point(7, 88)
        Me.lblBaselength.Name = "lblBaselength"
        Me.lblBaselength.Size = New System.Drawing.Size(63, 13)
        Me.lblBaselength.TabIndex = 6
        Me.lblBaselength.Text = "lblBaselength"
        '
        'lblThreshold
        '
        Me.lblThreshold.AutoSize = True
        Me.lblThreshold.Location = New System.Drawing.Point(7, 62)
        Me.lblThreshold.Name = "lblThreshold"
        Me.lblThreshold.Size = New System.Drawing.Size(57, 13)
        Me.lblThreshold.TabIndex = 4
        Me.lblThreshold.Text = "lblThreshold"
        '
        'lblRQIndex
        '
        Me.lblRQIndex.AutoSize = True
        Me.lblRQIndex.Location = New System.Drawing.Point(7, 36)
        Me.lblRQIndex.Name = "lblRQIndex"
        Me.lblRQIndex.Size = New System.Drawing.Size(53, 13)
        Me.lblRQIndex.TabIndex = 2
        Me.lblRQIndex.Text = "lblRQIndex"
        '
        'lblAnalyisType
        '
        Me.lblAnalyisType.AutoSize = True
        Me.lblAnalyisType.Location = New System.Drawing.Point(7, 10)
        Me.lblAnalyisType.Name = "lblAnalyisType"
        Me.lblAnalyisType.Size = New System.Drawing.Size(68, 13)
        Me.lblAnalyisType.TabIndex = 0
        Me.lblAnalyisType.Text = "lblAnalyisType"
        '
        'ddAnalysisType
        '
        Me.ddAnalysisType.Location = New System.Drawing.Point(173, 7)
        Me.ddAnalysisType.MaximumSize = New System.Drawing.Size(159, 0)
        Me.ddAnalysisType.Name = "ddAnalysisType"
        Me.ddAnalysisType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddAnalysisType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddAnalysisType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddAnalysisType.Size = New System.Drawing.Size(120, 20)
        Me.ddAnalysisType.TabIndex = 1
        '
        'pnlResults
        '
        Me.pnlResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlResults.Location = New System.Drawing.Point(0, 208)
        Me.pnlResults.Name = "pnlResults"
        Me.pnlResults.Size = New System.Drawing.Size(1069, 471)
        Me.pnlResults.TabIndex = 3
        '
        'ucAnalysisRQMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "ucAnalysisRQMain"
        Me.Size = New System.Drawing.Size(1069, 733)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContent.ResumeLayout(False)
        CType(Me.ddRQIndex.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInputs.ResumeLayout(False)
        Me.pnlInputs.PerformLayout()
        CType(Me.txtBaselength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddAnalysisType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents txtThreshold As ZaldaTix.WinForms.DxNumericTextBox
    Private WithEvents ddRQIndex As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents ucProfiles As ProfileSelector
    Private WithEvents pnlInputs As DevExpress.XtraEditors.PanelControl
    Private WithEvents pnlResults As DevExpress.XtraEditors.PanelControl
    Private WithEvents lblBaselength As System.Windows.Forms.Label
    Private WithEvents lblThreshold As System.Windows.Forms.Label
    Private WithEvents lblRQIndex As System.Windows.Forms.Label
    Private WithEvents lblAnalyisType As System.Windows.Forms.Label
    Private WithEvents ddAnalysisType As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents txtBaselength As ZaldaTix.WinForms.DxNumericTextBox
End Class

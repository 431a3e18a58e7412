<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class ucAnalysisRSEMain
    Inherits ZaldaTix.WinForms.IAnalysisControl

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
        Me.ddResultsProfile = New ZaldaTix.WinForms.DXComboBox3()
        Me.chartResults = New ZaldaTix.WinForms.ucChart()
        Me.grdResults = New ZaldaTix.WinForms.DXGridEx()
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colStart = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStop = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDeviation = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        Me.txtThreshold = New ZaldaTix.WinForms.DxNumericTextBox()
        Me.txtStraightedgeLength = New ZaldaTix.WinForms.DxNumericTextBox()
        Me.grpInputs = New DevExpress.XtraEditors.GroupControl()
        Me.lblThreshold = New System.Windows.Forms.Label()
        Me.lblStraightedgeLength = New System.Windows.Forms.Label()
        Me.grpResults = New DevExpress.XtraEditors.GroupControl()
        Me.txtPercentOutOfSpec = New System.Windows.Forms.TextBox()
        Me.lblPercentOutOfSpec = New System.Windows.Forms.Label()
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContent.SuspendLayout()
        CType(Me.ddResultsProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStraightedgeLength.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpInputs.SuspendLayout()
        CType(Me.grpResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlNavigation
        '
        Me.pnlNavigation.Size = New System.Drawing.Size(718, 33)
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.grpResults)
        Me.pnlContent.Controls.Add(Me.grpInputs)
        Me.pnlContent.Controls.Add(Me.ucProfiles)
        Me.pnlContent.Size = New System.Drawing.Size(718, 447)
        '
        'ddResultsProfile
        '
        Me.ddResultsProfile.Location = New System.Drawing.Point(2, 20)
        Me.ddResultsProfile.Name = "ddResultsProfile"
        Me.ddResultsProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddResultsProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddResultsProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddResultsProfile.Size = New System.Drawing.Size(241, 20)
        Me.ddResultsProfile.TabIndex = 0
        '
        'chartResults
        '
        Me.chartResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.chartResults.AutoFormatAxisY = True
        Me.chartResults.InteractionEnabled = False
        Me.chartResults.Location = New System.Drawing.Point(251, 20)
        Me.chartResults.Name = "chartResults"
        Me.chartResults.ShowLogScale = False
        Me.chartResults.ShowNavControls = True
        Me.chartResults.ShowSync = False
        Me.chartResults.Size = New System.Drawing.Size(465, 289)
        Me.chartResults.SyncEnabled = False
        Me.chartResults.TabIndex = 2
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdResults.Location = New System.Drawing.Point(2, 73)
        Me.grdResults.MainView = Me.gvResults
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(241, 236)
        Me.grdResults.TabIndex = 3
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Appearance.Empty.BackColor = System.Drawing.Color.Transparent
        Me.gvResults.Appearance.Empty.Options.UseBackColor = True
        Me.gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvResults.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvResults.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.gvResults.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStart, Me.colStop, Me.colDeviation})
        Me.gvResults.GridControl = Me.grdResults
        Me.gvResults.Name = "gvResults"
        Me.gvResults.OptionsBehavior.Editable = False
        Me.gvResults.OptionsCustomization.AllowColumnMoving = False
        Me.gvResults.OptionsCustomization.AllowFilter = False
        Me.gvResults.OptionsCustomization.AllowGroup = False
        Me.gvResults.OptionsCustomization.AllowSort = False
        Me.gvResults.OptionsFind.AllowFindPanel = False
        Me.gvResults.OptionsMenu.EnableColumnMenu = False
        Me.gvResults.OptionsNavigation.UseTabKey = False
        Me.gvResults.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvResults.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvResults.OptionsView.ShowGroupPanel = False
        Me.gvResults.OptionsView.ShowIndicator = False
        '
        'colStart
        '
        Me.colStart.AppearanceCell.Options.UseTextOptions = True
        Me.colStart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStart.Caption = "colStart"
        Me.colStart.FieldName = "StartLocation"
        Me.colStart.Name = "colStart"
        Me.colStart.Visible = True
        Me.colStart.VisibleIndex = 0
        '
        'colStop
        '
        Me.colStop.AppearanceCell.Options.UseTextOptions = True
        Me.colStop.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colStop.Caption = "colStop"
        Me.colStop.FieldName = "StopLocation"
        Me.colStop.Name = "colStop"
        Me.colStop.Visible = True
        Me.colStop.VisibleIndex = 1
        '
        'colDeviation
        '
        Me.colDeviation.AppearanceCell.Options.UseTextOptions = True
        Me.colDeviation.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colDeviation.Caption = "colDeviation"
        Me.colDeviation.FieldName = "Deviation"
        Me.colDeviation.Name = "colDeviation"
        Me.colDeviation.Visible = True
        Me.colDeviation.VisibleIndex = 2
        '
        'ucProfiles
        '
        Me.ucProfiles.AllowMultipleBasis = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(250, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(468, 133)
        Me.ucProfiles.TabIndex = 1
        '
        'txtThreshold
        '
        Me.txtThreshold.CausesValidation = False
        Me.txtThreshold.EnterMoveNextControl = True
        Me.txtThreshold.Location = New System.Drawing.Point(163, 31)
        Me.txtThreshold.MaximumSize = New System.Drawing.Size(100, 0)
        Me.txtThreshold.Name = "txtThreshold"
        Me.txtThreshold.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtThreshold.Properties.Appearance.Options.UseTextOptions = True
        Me.txtThreshold.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtThreshold.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtThreshold.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtThreshold.Properties.Mask.ShowPlaceHolders = False
        Me.txtThreshold.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtThreshold.Size = New System.Drawing.Size(80, 20)
        Me.txtThreshold.TabIndex = 3
        '
        'txtStraightedgeLength
        '
        Me.txtStraightedgeLength.CausesValidation = False
        Me.txtStraightedgeLength.EnterMoveNextControl = True
        Me.txtStraightedgeLength.Location = New System.Drawing.Point(163, 5)
        Me.txtStraightedgeLength.MaximumSize = New System.Drawing.Size(100, 0)
        Me.txtStraightedgeLength.Name = "txtStraightedgeLength"
        Me.txtStraightedgeLength.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[False]
        Me.txtStraightedgeLength.Properties.Appearance.Options.UseTextOptions = True
        Me.txtStraightedgeLength.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.txtStraightedgeLength.Properties.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtStraightedgeLength.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtStraightedgeLength.Properties.Mask.ShowPlaceHolders = False
        Me.txtStraightedgeLength.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.txtStraightedgeLength.Size = New System.Drawing.Size(80, 20)
        Me.txtStraightedgeLength.TabIndex = 1
        '
        'grpInputs
        '
        Me.grpInputs.Controls.Add(Me.lblThreshold)
        Me.grpInputs.Controls.Add(Me.lblStraightedgeLength)
        Me.grpInputs.Controls.Add(Me.txtStraightedgeLength)
        Me.grpInputs.Controls.Add(Me.txtThreshold)
        Me.grpInputs.Location = New System.Drawing.Point(0, 2)
        Me.grpInputs.Name = "grpInputs"
        Me.grpInputs.ShowCaption = False
        Me.grpInputs.Size = New System.Drawing.Size(248, 133)
        Me.grpInputs.TabIndex = 0
        Me.grpInputs.Text = "grpInputs"
        '
        'lblThreshold
        '
        Me.lblThreshold.AutoSize = True
        Me.lblThreshold.Location = New System.Drawing.Point(5, 34)
        Me.lblThreshold.Name = "lblThreshold"
        Me.lblThreshold.Size = New System.Drawing.Size(57, 13)
        Me.lblThreshold.TabIndex = 2
        Me.lblThreshold.Text = "lblThreshold"
        '
        'lblStraightedgeLength
        '
        Me.lblStraightedgeLength.AutoSize = True
        Me.lblStraightedgeLength.Location = New System.Drawing.Point(5, 8)
        Me.lblStraightedgeLength.Name = "lblStraightedgeLength"
        Me.lblStraightedgeLength.Size = New System.Drawing.Size(105, 13)
        Me.lblStraightedgeLength.TabIndex = 0
        Me.lblStraightedgeLength.Text = "lblStraightedgeLength"
        '
        'grpResults
        '
        Me.grpResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpResults.Appearance.BackColor = System.Drawing.Color.White
        Me.grpResults.Appearance.Options.UseBackColor = True
        Me.grpResults.Controls.Add(Me.txtPercentOutOfSpec)
        Me.grpResults.Controls.Add(Me.lblPercentOutOfSpec)
        Me.grpResults.Controls.Add(Me.chartResults)
        Me.grpResults.Controls.Add(Me.grdResults)
        Me.grpResults.Controls.Add(Me.ddResultsProfile)
        Me.grpResults.Location = New System.Drawing.Point(0, 135)
        Me.grpResults.Name = "grpResults"
        Me.grpResults.Size = New System.Drawing.Size(718, 312)
        Me.grpResults.TabIndex = 2
        Me.grpResults.Text = "grpResults"
        '
        'txtPercentOutOfSpec
        '
        Me.txtPercentOutOfSpec.Location = New System.Drawing.Point(163, 46)
        Me.txtPercentOutOfSpec.Name = "txtPercentOutOfSpec"
        Me.txtPercentOutOfSpec.ReadOnly = True
        Me.txtPercentOutOfSpec.Size = New System.Drawing.Size(80, 21)
        Me.txtPercentOutOfSpec.TabIndex = 2
        Me.txtPercentOutOfSpec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPercentOutOfSpec
        '
        Me.lblPercentOutOfSpec.AutoSize = True
        Me.lblPercentOutOfSpec.BackColor = System.Drawing.Color.Transparent
        Me.lblPercentOutOfSpec.Location = New System.Drawing.Point(2, 49)
        Me.lblPercentOutOfSpec.Name = "lblPercentOutOfSpec"
        Me.lblPercentOutOfSpec.Size = New System.Drawing.Size(107, 13)
        Me.lblPercentOutOfSpec.TabIndex = 1
        Me.lblPercentOutOfSpec.Text = "lblPercentOutOfSpec"
        '
        'ucAnalysisRSEMain
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ucAnalysisRSEMain"
        Me.Size = New System.Drawing.Size(718, 502)
        CType(Me.pnlNavigation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContent.ResumeLayout(False)
        CType(Me.ddResultsProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThreshold.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStraightedgeLength.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpInputs.ResumeLayout(False)
        Me.grpInputs.PerformLayout()
        CType(Me.grpResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpResults.ResumeLayout(False)
        Me.grpResults.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents txtStraightedgeLength As ZaldaTix.WinForms.DxNumericTextBox
    Private WithEvents txtThreshold As ZaldaTix.WinForms.DxNumericTextBox
    Private WithEvents grdResults As ZaldaTix.WinForms.DXGridEx
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents colStart As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colStop As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colDeviation As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents ucProfiles As ZaldaTix.WinForms.ProfileSelector
    Private WithEvents ddResultsProfile As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents chartResults As ZaldaTix.WinForms.ucChart
    Private WithEvents grpInputs As DevExpress.XtraEditors.GroupControl
    Private WithEvents lblThreshold As System.Windows.Forms.Label
    Private WithEvents lblStraightedgeLength As System.Windows.Forms.Label
    Private WithEvents grpResults As DevExpress.XtraEditors.GroupControl
    Private WithEvents txtPercentOutOfSpec As System.Windows.Forms.TextBox
    Private WithEvents lblPercentOutOfSpec As System.Windows.Forms.Label
End Class

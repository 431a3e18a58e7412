Namespace Global.ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditorInformation
    Inherits IContentControl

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
        Me.grdProperties = New ZaldaTix.WinForms.DXGridEx()
        Me.gvProperties = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.ddProfilerType = New ZaldaTix.WinForms.DXComboBox3()
        Me.lblProfilerType = New DevExpress.XtraEditors.LabelControl()
        Me.ddClimateType = New ZaldaTix.WinForms.DXComboBox3()
        Me.lblClimateType = New DevExpress.XtraEditors.LabelControl()
        Me.ddSurfaceType = New ZaldaTix.WinForms.DXComboBox3()
        Me.lblSurfaceType = New DevExpress.XtraEditors.LabelControl()
        Me.ddTemperatureUnit = New ZaldaTix.WinForms.DXComboBox3()
        Me.ddSpeedUnit = New ZaldaTix.WinForms.DXComboBox3()
        Me.lblTemperatureUnit = New DevExpress.XtraEditors.LabelControl()
        Me.lblSpeedUnit = New DevExpress.XtraEditors.LabelControl()
        Me.txtHistory = New DevExpress.XtraEditors.MemoEdit()
        Me.txtComments = New DevExpress.XtraEditors.MemoEdit()
        Me.btnSaveComments = New DevExpress.XtraEditors.SimpleButton()
        Me.grpComments = New DevExpress.XtraEditors.GroupControl()
        Me.grpHistory = New DevExpress.XtraEditors.GroupControl()
        Me.grpSensorLocations = New DevExpress.XtraEditors.GroupControl()
        Me.lblCenterProfile = New DevExpress.XtraEditors.LabelControl()
        Me.lblRightProfile = New DevExpress.XtraEditors.LabelControl()
        Me.lblLeftProfile = New DevExpress.XtraEditors.LabelControl()
        Me.ddLeftProfile = New ZaldaTix.WinForms.DXComboBox3()
        Me.ddRightProfile = New ZaldaTix.WinForms.DXComboBox3()
        Me.ddCenterProfile = New ZaldaTix.WinForms.DXComboBox3()
        CType(Me.grdProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.ddProfilerType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddClimateType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddSurfaceType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddTemperatureUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddSpeedUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHistory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpComments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpComments.SuspendLayout()
        CType(Me.grpHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpHistory.SuspendLayout()
        CType(Me.grpSensorLocations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSensorLocations.SuspendLayout()
        CType(Me.ddLeftProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddRightProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddCenterProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdProperties
        '
        Me.grdProperties.AllowCopy = True
        Me.grdProperties.AllowPaste = False
        Me.grdProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdProperties.Location = New System.Drawing.Point(302, 0)
        Me.grdProperties.MainView = Me.gvProperties
        Me.grdProperties.Name = "grdProperties"
        Me.grdProperties.Size = New System.Drawing.Size(346, 136)
        Me.grdProperties.TabIndex = 3
        Me.grdProperties.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvProperties})
        '
        'gvProperties
        '
        Me.gvProperties.GridControl = Me.grdProperties
        Me.gvProperties.Name = "gvProperties"
        Me.gvProperties.OptionsBehavior.AutoPopulateColumns = False
        Me.gvProperties.OptionsCustomization.AllowColumnMoving = False
        Me.gvProperties.OptionsCustomization.AllowFilter = False
        Me.gvProperties.OptionsCustomization.AllowGroup = False
        Me.gvProperties.OptionsCustomization.AllowSort = False
        Me.gvProperties.OptionsFind.AllowFindPanel = False
        Me.gvProperties.OptionsMenu.EnableColumnMenu = False
        Me.gvProperties.OptionsNavigation.UseTabKey = False
        Me.gvProperties.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvProperties.OptionsSelection.UseIndicatorForSelection = False
        Me.gvProperties.OptionsView.ColumnAutoWidth = False
        Me.gvProperties.OptionsView.ShowGroupPanel = False
        Me.gvProperties.OptionsView.ShowIndicator = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ddProfilerType)
        Me.PanelControl1.Controls.Add(Me.lblProfilerType)
        Me.PanelControl1.Controls.Add(Me.ddClimateType)
        Me.PanelControl1.Controls.Add(Me.lblClimateType)
        Me.PanelControl1.Controls.Add(Me.ddSurfaceType)
        Me.PanelControl1.Controls.Add(Me.lblSurfaceType)
        Me.PanelControl1.Controls.Add(Me.ddTemperatureUnit)
        Me.PanelControl1.Controls.Add(Me.ddSpeedUnit)
        Me.PanelControl1.Controls.Add(Me.lblTemperatureUnit)
        Me.PanelControl1.Controls.Add(Me.lblSpeedUnit)
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(300, 136)
        Me.PanelControl1.TabIndex = 0
        '
        'ddProfilerType
        '
        Me.ddProfilerType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddProfilerType.Location = New System.Drawing.Point(150, 109)
        Me.ddProfilerType.Name = "ddProfilerType"
        Me.ddProfilerType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddProfilerType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddProfilerType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddProfilerType.Size = New System.Drawing.Size(145, 20)
        Me.ddProfilerType.TabIndex = 9
        '
        'lblProfilerType
        '
        Me.lblProfilerType.Location = New System.Drawing.Point(5, 112)
        Me.lblProfilerType.Name = "lblProfilerType"
        Me.lblProfilerType.Size = New System.Drawing.Size(68, 13)
        Me.lblProfilerType.TabIndex = 8
        Me.lblProfilerType.Text = "XXXXXXXXXXX"
        '
        'ddClimateType
        '
        Me.ddClimateType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddClimateType.Location = New System.Drawing.Point(150, 83)
        Me.ddClimateType.Name = "ddClimateType"
        Me.ddClimateType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddClimateType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddClimateType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddClimateType.Size = New System.Drawing.Size(145, 20)
        Me.ddClimateType.TabIndex = 7
        '
        'lblClimateType
        '
        Me.lblClimateType.Location = New System.Drawing.Point(5, 86)
        Me.lblClimateType.Name = "lblClimateType"
        Me.lblClimateType.Size = New System.Drawing.Size(69, 13)
        Me.lblClimateType.TabIndex = 6
        Me.lblClimateType.Text = "XXXXXXXXXXX"
        '
        'ddSurfaceType
        '
        Me.ddSurfaceType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddSurfaceType.Location = New System.Drawing.Point(150, 57)
        Me.ddSurfaceType.Name = "ddSurfaceType"
        Me.ddSurfaceType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddSurfaceType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddSurfaceType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddSurfaceType.Size = New System.Drawing.Size(145, 20)
        Me.ddSurfaceType.TabIndex = 5
        '
        'lblSurfaceType
        '
        Me.lblSurfaceType.Location = New System.Drawing.Point(5, 60)
        Me.lblSurfaceType.Name = "lblSurfaceType"
        Me.lblSurfaceType.Size = New System.Drawing.Size(71, 13)
        Me.lblSurfaceType.TabIndex = 4
        Me.lblSurfaceType.Text = "XXXXXXXXXX"
        '
        'ddTemperatureUnit
        '
        Me.ddTemperatureUnit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddTemperatureUnit.Location = New System.Drawing.Point(150, 31)
        Me.ddTemperatureUnit.Name = "ddTemperatureUnit"
        Me.ddTemperatureUnit.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddTemperatureUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddTemperatureUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddTemperatureUnit.Size = New System.Drawing.Size(145, 20)
        Me.ddTemperatureUnit.TabIndex = 3
        '
        'ddSpeedUnit
        '
        Me.ddSpeedUnit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddSpeedUnit.Location = New System.Drawing.Point(150, 5)
        Me.ddSpeedUnit.Name = "ddSpeedUnit"
        Me.ddSpeedUnit.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddSpeedUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddSpeedUnit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddSpeedUnit.Size = New System.Drawing.Size(145, 20)
        Me.ddSpeedUnit.TabIndex = 1
        '
        'lblTemperatureUnit
        '
        Me.lblTemperatureUnit.Location = New System.Drawing.Point(5, 34)
        Me.lblTemperatureUnit.Name = "lblTemperatureUnit"
        Me.lblTemperatureUnit.Size = New System.Drawing.Size(91, 13)
        Me.lblTemperatureUnit.TabIndex = 2
        Me.lblTemperatureUnit.Text = "XXXXXXXXFX"
        '
        'lblSpeedUnit
        '
        Me.lblSpeedUnit.Location = New System.Drawing.Point(5, 8)
        Me.lblSpeedUnit.Name = "lblSpeedUnit"
        Me.lblSpeedUnit.Size = New System.Drawing.Size(59, 13)
        Me.lblSpeedUnit.TabIndex = 0
        Me.lblSpeedUnit.Text = "XXXXXXXXXX"
        '
        'txtHistory
        '
        Me.txtHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtHistory.Location = New System.Drawing.Point(2, 21)
        Me.txtHistory.Name = "txtHistory"
        Me.txtHistory.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.txtHistory.Properties.ReadOnly = True
        Me.txtHistory.Size = New System.Drawing.Size(342, 399)
        Me.txtHistory.TabIndex = 0
        '
        'txtComments
        '
        Me.txtComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComments.Location = New System.Drawing.Point(2, 22)
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(296, 262)
        Me.txtComments.TabIndex = 0
        '
        'btnSaveComments
        '
        Me.btnSaveComments.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveComments.Enabled = False
        Me.btnSaveComments.Location = New System.Drawing.Point(195, 289)
        Me.btnSaveComments.Name = "btnSaveComments"
        Me.btnSaveComments.Size = New System.Drawing.Size(100, 23)
        Me.btnSaveComments.TabIndex = 1
        Me.btnSaveComments.Text = "btnSaveComments"
        '
        'grpComments
        '
        Me.grpComments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpComments.Controls.Add(Me.txtComments)
        Me.grpComments.Controls.Add(Me.btnSaveComments)
        Me.grpComments.Location = New System.Drawing.Point(0, 243)
        Me.grpComments.Name = "grpComments"
        Me.grpComments.Size = New System.Drawing.Size(300, 317)
        Me.grpComments.TabIndex = 2
        Me.grpComments.Text = " XXXXXX "
        '
        'grpHistory
        '
        Me.grpHistory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpHistory.Controls.Add(Me.txtHistory)
        Me.grpHistory.Location = New System.Drawing.Point(302, 138)
        Me.grpHistory.Name = "grpHistory"
        Me.grpHistory.Size = New System.Drawing.Size(346, 422)
        Me.grpHistory.TabIndex = 4
        Me.grpHistory.Text = "XXXXXX"
        '
        'grpSensorLocations
        '
        Me.grpSensorLocations.Controls.Add(Me.lblCenterProfile)
        Me.grpSensorLocations.Controls.Add(Me.lblRightProfile)
        Me.grpSensorLocations.Controls.Add(Me.lblLeftProfile)
        Me.grpSensorLocations.Controls.Add(Me.ddLeftProfile)
        Me.grpSensorLocations.Controls.Add(Me.ddRightProfile)
        Me.grpSensorLocations.Controls.Add(Me.ddCenterProfile)
        Me.grpSensorLocations.Location = New System.Drawing.Point(0, 138)
        Me.grpSensorLocations.Name = "grpSensorLocations"
        Me.grpSensorLocations.Size = New System.Drawing.Size(300, 103)
        Me.grpSensorLocations.TabIndex = 1
        Me.grpSensorLocations.Text = " XXXXXX "
        '
        'lblCenterProfile
        '
        Me.lblCenterProfile.Location = New System.Drawing.Point(5, 54)
        Me.lblCenterProfile.Name = "lblCenterProfile"
        Me.lblCenterProfile.Size = New System.Drawing.Size(73, 13)
        Me.lblCenterProfile.TabIndex = 2
        Me.lblCenterProfile.Text = "XXXXXXXXXXX"
        '
        'lblRightProfile
        '
        Me.lblRightProfile.Location = New System.Drawing.Point(5, 80)
        Me.lblRightProfile.Name = "lblRightProfile"
        Me.lblRightProfile.Size = New System.Drawing.Size(65, 13)
        Me.lblRightProfile.TabIndex = 4
        Me.lblRightProfile.Text = "XXXXXXXXXX"
        '
        'lblLeftProfile
        '
        Me.lblLeftProfile.Location = New System.Drawing.Point(5, 28)
        Me.lblLeftProfile.Name = "lblLeftProfile"
        Me.lblLeftProfile.Size = New System.Drawing.Size(59, 13)
        Me.lblLeftProfile.TabIndex = 0
        Me.lblLeftProfile.Text = "XXXXXXXXXX"
        '
        'ddLeftProfile
        '
        Me.ddLeftProfile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddLeftProfile.Location = New System.Drawing.Point(155, 25)
        Me.ddLeftProfile.Name = "ddLeftProfile"
        Me.ddLeftProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddLeftProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddLeftProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddLeftProfile.Size = New System.Drawing.Size(140, 20)
        Me.ddLeftProfile.TabIndex = 1
        '
        'ddRightProfile
        '
        Me.ddRightProfile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddRightProfile.Location = New System.Drawing.Point(155, 77)
        Me.ddRightProfile.Name = "ddRightProfile"
        Me.ddRightProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddRightProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddRightProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddRightProfile.Size = New System.Drawing.Size(140, 20)
        Me.ddRightProfile.TabIndex = 5
        '
        'ddCenterProfile
        '
        Me.ddCenterProfile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ddCenterProfile.Location = New System.Drawing.Point(155, 51)
        Me.ddCenterProfile.Name = "ddCenterProfile"
        Me.ddCenterProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddCenterProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddCenterProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddCenterProfile.Size = New System.Drawing.Size(140, 20)
        Me.ddCenterProfile.TabIndex = 3
        '
        'ucEditorInformation
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpSensorLocations)
        Me.Controls.Add(Me.grpHistory)
        Me.Controls.Add(Me.grpComments)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.grdProperties)
        Me.Name = "ucEditorInformation"
        Me.Size = New System.Drawing.Size(648, 560)
        CType(Me.grdProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.ddProfilerType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddClimateType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddSurfaceType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddTemperatureUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddSpeedUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHistory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpComments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpComments.ResumeLayout(False)
        CType(Me.grpHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpHistory.ResumeLayout(False)
        CType(Me.grpSensorLocations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSensorLocations.ResumeLayout(False)
        Me.grpSensorLocations.PerformLayout()
        CType(Me.ddLeftProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddRightProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddCenterProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grdProperties As ZaldaTix.WinForms.DXGridEx
    Private WithEvents gvProperties As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents ddTemperatureUnit As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents ddSpeedUnit As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents lblTemperatureUnit As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblSpeedUnit As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddProfilerType As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents lblProfilerType As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddClimateType As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents lblClimateType As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddSurfaceType As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents lblSurfaceType As DevExpress.XtraEditors.LabelControl
    Private WithEvents txtComments As DevExpress.XtraEditors.MemoEdit
    Private WithEvents btnSaveComments As DevExpress.XtraEditors.SimpleButton
    Private WithEvents txtHistory As DevExpress.XtraEditors.MemoEdit
    Private WithEvents grpComments As DevExpress.XtraEditors.GroupControl
    Private WithEvents grpHistory As DevExpress.XtraEditors.GroupControl
    Private WithEvents grpSensorLocations As DevExpress.XtraEditors.GroupControl
    Private WithEvents lblCenterProfile As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblRightProfile As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblLeftProfile As DevExpress.XtraEditors.LabelControl
    Private WithEvents ddLeftProfile As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents ddRightProfile As ZaldaTix.WinForms.DXComboBox3
    Private WithEvents ddCenterProfile As ZaldaTix.WinForms.DXComboBox3

End Class
End Namespace

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class OwlGrindingV
    Inherits IContentControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Chart?.Dispose()
            Locations?.Dispose()
            tbbAutoGrind?.Dispose()
            tbbStrategy?.Dispose()
            tbbGrinder?.Dispose()
            tbbLocations?.Dispose()
            txtGrindingLocation?.Dispose()
            txtHeadHeight?.Dispose()
            tbbAddLocation?.Dispose()
            tbbRemoveLocation?.Dispose()
            tbbToggleLocations?.Dispose()
            tbbLocationsBlanket?.Dispose()
            tbbLocationsRefresh?.Dispose()
            components?.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OwlGrindingV))
        Me.grdLocations = New ZaldaTix.WinForms.DXGridEx()
        Me.gvLocations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ddDirection = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.chkEnabled = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.txtTotalGround = New System.Windows.Forms.TextBox()
        Me.lblTotalGround = New System.Windows.Forms.Label()
        Me.ucGrinderInputs = New ZaldaTix.WinForms.GrinderV()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlTotal = New System.Windows.Forms.Panel()
        Me.pnlInputs = New System.Windows.Forms.Panel()
        Me.grpRecommended = New System.Windows.Forms.GroupBox()
        Me.chkMinGroundLength = New System.Windows.Forms.CheckBox()
        Me.txtMinGroundGap = New System.Windows.Forms.TextBox()
        Me.chkAvoidDeepGrinding = New System.Windows.Forms.CheckBox()
        Me.txtMinGroundLength = New System.Windows.Forms.TextBox()
        Me.chkMinGroundGap = New System.Windows.Forms.CheckBox()
        Me.grpGrinder = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblMaxGrindingDepth = New System.Windows.Forms.Label()
        Me.txtMaxGrindingDepth = New System.Windows.Forms.TextBox()
        Me.pnlVisualization = New System.Windows.Forms.Panel()
        Me.tspVisualization = New ZaldaTix.WinForms.ToolStripPanel2()
        Me.tsVisualization = New System.Windows.Forms.ToolStrip()
        Me.tsbProfileChart = New System.Windows.Forms.ToolStripButton()
        Me.tsbWimChart = New System.Windows.Forms.ToolStripButton()
        Me.Errors = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.grdLocations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLocations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDirection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlTotal.SuspendLayout()
        Me.pnlInputs.SuspendLayout()
        Me.grpRecommended.SuspendLayout()
        Me.grpGrinder.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tspVisualization.SuspendLayout()
        Me.tsVisualization.SuspendLayout()
        CType(Me.Errors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdLocations
        '
        Me.grdLocations.AllowCopy = True
        Me.grdLocations.AllowPaste = False
        Me.grdLocations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdLocations.Location = New System.Drawing.Point(268, 25)
        Me.grdLocations.MainView = Me.gvLocations
        Me.grdLocations.Name = "grdLocations"
        Me.grdLocations.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ddDirection, Me.chkEnabled})
        Me.grdLocations.Size = New System.Drawing.Size(532, 325)
        Me.grdLocations.TabIndex = 0
        Me.grdLocations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLocations})
        '
        'gvLocations
        '
        Me.gvLocations.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvLocations.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvLocations.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvLocations.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvLocations.GridControl = Me.grdLocations
        Me.gvLocations.Name = "gvLocations"
        Me.gvLocations.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLocations.OptionsCustomization.AllowColumnMoving = False
        Me.gvLocations.OptionsCustomization.AllowFilter = False
        Me.gvLocations.OptionsCustomization.AllowGroup = False
        Me.gvLocations.OptionsFind.AllowFindPanel = False
        Me.gvLocations.OptionsMenu.EnableColumnMenu = False
        Me.gvLocations.OptionsNavigation.UseTabKey = False
        Me.gvLocations.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvLocations.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvLocations.OptionsView.ColumnAutoWidth = False
        Me.gvLocations.OptionsView.ShowGroupPanel = False
        '
        'ddDirection
        '
        Me.ddDirection.AutoHeight = False
        Me.ddDirection.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDirection.Name = "ddDirection"
        Me.ddDirection.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoHeight = False
        Me.chkEnabled.Name = "chkEnabled"
        '
        'txtTotalGround
        '
        Me.txtTotalGround.Location = New System.Drawing.Point(122, 3)
        Me.txtTotalGround.Name = "txtTotalGround"
        Me.txtTotalGround.ReadOnly = True
        Me.txtTotalGround.Size = New System.Drawing.Size(80, 20)
        Me.txtTotalGround.TabIndex = 2
        Me.txtTotalGround.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTotalGround
        '
        Me.lblTotalGround.AutoSize = True
        Me.lblTotalGround.Location = New System.Drawing.Point(3, 6)
        Me.lblTotalGround.Name = "lblTotalGround"
        Me.lblTotalGround.Size = New System.Drawing.Size(76, 13)
        Me.lblTotalGround.TabIndex = 1
        Me.lblTotalGround.Text = "lblTotalGround"
        '
        'ucGrinderInputs
        '
        Me.ucGrinderInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGrinderInputs.DataSource = Nothing
        Me.ucGrinderInputs.Location = New System.Drawing.Point(6, 20)
        Me.ucGrinderInputs.Name = "ucGrinderInputs"
        Me.ucGrinderInputs.Size = New System.Drawing.Size(248, 99)
        Me.ucGrinderInputs.TabIndex = 3
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.grdLocations)
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlTotal)
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlInputs)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlVisualization)
        Me.SplitContainer1.Panel2.Controls.Add(Me.tspVisualization)
        Me.SplitContainer1.Size = New System.Drawing.Size(800, 500)
        Me.SplitContainer1.SplitterDistance = 350
        Me.SplitContainer1.TabIndex = 5
        '
        'pnlTotal
        '
        Me.pnlTotal.BackColor = System.Drawing.SystemColors.Control
        Me.pnlTotal.Controls.Add(Me.txtTotalGround)
        Me.pnlTotal.Controls.Add(Me.lblTotalGround)
        Me.pnlTotal.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTotal.Location = New System.Drawing.Point(268, 0)
        Me.pnlTotal.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.pnlTotal.Name = "pnlTotal"
        Me.pnlTotal.Size = New System.Drawing.Size(532, 25)
        Me.pnlTotal.TabIndex = 7
        '
        'pnlInputs
        '
        Me.pnlInputs.AutoScroll = True
        Me.pnlInputs.BackColor = System.Drawing.SystemColors.Control
        Me.pnlInputs.Controls.Add(Me.grpRecommended)
        Me.pnlInputs.Controls.Add(Me.grpGrinder)
        Me.pnlInputs.Controls.Add(Me.GroupBox2)
        Me.pnlInputs.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlInputs.Location = New System.Drawing.Point(0, 0)
        Me.pnlInputs.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlInputs.Name = "pnlInputs"
        Me.pnlInputs.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.pnlInputs.Size = New System.Drawing.Size(268, 350)
        Me.pnlInputs.TabIndex = 0
        '
        'grpRecommended
        '
        Me.grpRecommended.Controls.Add(Me.chkMinGroundLength)
        Me.grpRecommended.Controls.Add(Me.txtMinGroundGap)
        Me.grpRecommended.Controls.Add(Me.chkAvoidDeepGrinding)
        Me.grpRecommended.Controls.Add(Me.txtMinGroundLength)
        Me.grpRecommended.Controls.Add(Me.chkMinGroundGap)
        Me.grpRecommended.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpRecommended.Location = New System.Drawing.Point(4, 172)
        Me.grpRecommended.Name = "grpRecommended"
        Me.grpRecommended.Size = New System.Drawing.Size(260, 100)
        Me.grpRecommended.TabIndex = 2
        Me.grpRecommended.TabStop = False
        Me.grpRecommended.Text = "grpRecommended"
        '
        'chkMinGroundLength
        '
        Me.chkMinGroundLength.AutoSize = True
        Me.chkMinGroundLength.Location = New System.Drawing.Point(6, 45)
        Me.chkMinGroundLength.Name = "chkMinGroundLength"
        Me.chkMinGroundLength.Size = New System.Drawing.Size(129, 17)
        Me.chkMinGroundLength.TabIndex = 1
        Me.chkMinGroundLength.Text = "chkMinGroundLength"
        Me.chkMinGroundLength.UseVisualStyleBackColor = True
        '
        'txtMinGroundGap
        '
        Me.txtMinGroundGap.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinGroundGap.Enabled = False
        Me.txtMinGroundGap.Location = New System.Drawing.Point(174, 70)
        Me.txtMinGroundGap.Name = "txtMinGroundGap"
        Me.txtMinGroundGap.Size = New System.Drawing.Size(80, 20)
        Me.txtMinGroundGap.TabIndex = 4
        Me.txtMinGroundGap.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkAvoidDeepGrinding
        '
        Me.chkAvoidDeepGrinding.AutoSize = True
        Me.chkAvoidDeepGrinding.Location = New System.Drawing.Point(6, 20)
        Me.chkAvoidDeepGrinding.Name = "chkAvoidDeepGrinding"
        Me.chkAvoidDeepGrinding.Size = New System.Drawing.Size(136, 17)
        Me.chkAvoidDeepGrinding.TabIndex = 0
        Me.chkAvoidDeepGrinding.Text = "chkAvoidDeepGrinding"
        Me.chkAvoidDeepGrinding.UseVisualStyleBackColor = True
        '
        'txtMinGroundLength
        '
        Me.txtMinGroundLength.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinGroundLength.Enabled = False
        Me.txtMinGroundLength.Location = New System.Drawing.Point(174, 43)
        Me.txtMinGroundLength.Name = "txtMinGroundLength"
        Me.txtMinGroundLength.Size = New System.Drawing.Size(80, 20)
        Me.txtMinGroundLength.TabIndex = 2
        Me.txtMinGroundLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkMinGroundGap
        '
        Me.chkMinGroundGap.AutoSize = True
        Me.chkMinGroundGap.Location = New System.Drawing.Point(6, 72)
        Me.chkMinGroundGap.Name = "chkMinGroundGap"
        Me.chkMinGroundGap.Size = New System.Drawing.Size(116, 17)
        Me.chkMinGroundGap.TabIndex = 3
        Me.chkMinGroundGap.Text = "chkMinGroundGap"
        Me.chkMinGroundGap.UseVisualStyleBackColor = True
        '
        'grpGrinder
        '
        Me.grpGrinder.Controls.Add(Me.ucGrinderInputs)
        Me.grpGrinder.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpGrinder.Location = New System.Drawing.Point(4, 44)
        Me.grpGrinder.Name = "grpGrinder"
        Me.grpGrinder.Size = New System.Drawing.Size(260, 128)
        Me.grpGrinder.TabIndex = 1
        Me.grpGrinder.TabStop = False
        Me.grpGrinder.Text = "grpGrinder"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblMaxGrindingDepth)
        Me.GroupBox2.Controls.Add(Me.txtMaxGrindingDepth)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(260, 44)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'lblMaxGrindingDepth
        '
        Me.lblMaxGrindingDepth.AutoSize = True
        Me.lblMaxGrindingDepth.Location = New System.Drawing.Point(6, 17)
        Me.lblMaxGrindingDepth.Name = "lblMaxGrindingDepth"
        Me.lblMaxGrindingDepth.Size = New System.Drawing.Size(105, 13)
        Me.lblMaxGrindingDepth.TabIndex = 0
        Me.lblMaxGrindingDepth.Text = "lblMaxGrindingDepth"
        '
        'txtMaxGrindingDepth
        '
        Me.txtMaxGrindingDepth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Errors.SetIconAlignment(Me.txtMaxGrindingDepth, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.txtMaxGrindingDepth.Location = New System.Drawing.Point(174, 14)
        Me.txtMaxGrindingDepth.Name = "txtMaxGrindingDepth"
        Me.txtMaxGrindingDepth.Size = New System.Drawing.Size(80, 20)
        Me.txtMaxGrindingDepth.TabIndex = 1
        Me.txtMaxGrindingDepth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'pnlVisualization
        '
        Me.pnlVisualization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlVisualization.Location = New System.Drawing.Point(0, 25)
        Me.pnlVisualization.Name = "pnlVisualization"
        Me.pnlVisualization.Size = New System.Drawing.Size(800, 121)
        Me.pnlVisualization.TabIndex = 1
        '
        'tspVisualization
        '
        Me.tspVisualization.Controls.Add(Me.tsVisualization)
        Me.tspVisualization.Dock = System.Windows.Forms.DockStyle.Top
        Me.tspVisualization.Location = New System.Drawing.Point(0, 0)
        Me.tspVisualization.Name = "tspVisualization"
        Me.tspVisualization.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.tspVisualization.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.tspVisualization.Size = New System.Drawing.Size(800, 25)
        '
        'tsVisualization
        '
        Me.tsVisualization.CanOverflow = False
        Me.tsVisualization.Dock = System.Windows.Forms.DockStyle.None
        Me.tsVisualization.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsVisualization.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbProfileChart, Me.tsbWimChart})
        Me.tsVisualization.Location = New System.Drawing.Point(3, 0)
        Me.tsVisualization.Name = "tsVisualization"
        Me.tsVisualization.Size = New System.Drawing.Size(174, 25)
        Me.tsVisualization.TabIndex = 0
        Me.tsVisualization.Text = "ToolStrip1"
        '
        'tsbProfileChart
        '
        Me.tsbProfileChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbProfileChart.Image = CType(resources.GetObject("tsbProfileChart.Image"), System.Drawing.Image)
        Me.tsbProfileChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProfileChart.Name = "tsbProfileChart"
        Me.tsbProfileChart.Size = New System.Drawing.Size(90, 22)
        Me.tsbProfileChart.Text = "tsbProfileChart"
        Me.tsbProfileChart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsbWimChart
        '
        Me.tsbWimChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbWimChart.Image = CType(resources.GetObject("tsbWimChart.Image"), System.Drawing.Image)
        Me.tsbWimChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWimChart.Name = "tsbWimChart"
        Me.tsbWimChart.Size = New System.Drawing.Size(81, 22)
        Me.tsbWimChart.Text = "tsbWimChart"
        Me.tsbWimChart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Errors
        '
        Me.Errors.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.Errors.ContainerControl = Me
        '
        'OwlGrindingV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "OwlGrindingV"
        Me.Size = New System.Drawing.Size(800, 500)
        CType(Me.grdLocations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLocations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDirection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlTotal.ResumeLayout(False)
        Me.pnlTotal.PerformLayout()
        Me.pnlInputs.ResumeLayout(False)
        Me.grpRecommended.ResumeLayout(False)
        Me.grpRecommended.PerformLayout()
        Me.grpGrinder.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tspVisualization.ResumeLayout(False)
        Me.tspVisualization.PerformLayout()
        Me.tsVisualization.ResumeLayout(False)
        Me.tsVisualization.PerformLayout()
        CType(Me.Errors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grdLocations As DXGridEx
    Private WithEvents gvLocations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents ddDirection As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Private WithEvents chkEnabled As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private WithEvents txtTotalGround As System.Windows.Forms.TextBox
    Private WithEvents lblTotalGround As System.Windows.Forms.Label
    Private WithEvents ucGrinderInputs As GrinderV
    Private WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Private WithEvents lblMaxGrindingDepth As System.Windows.Forms.Label
    Private WithEvents txtMaxGrindingDepth As System.Windows.Forms.TextBox
    Private WithEvents chkMinGroundGap As System.Windows.Forms.CheckBox
    Private WithEvents txtMinGroundGap As System.Windows.Forms.TextBox
    Private WithEvents chkMinGroundLength As System.Windows.Forms.CheckBox
    Private WithEvents txtMinGroundLength As System.Windows.Forms.TextBox
    Private WithEvents chkAvoidDeepGrinding As System.Windows.Forms.CheckBox
    Private WithEvents Errors As System.Windows.Forms.ErrorProvider
    Private WithEvents pnlInputs As System.Windows.Forms.Panel
    Private WithEvents pnlTotal As System.Windows.Forms.Panel
    Private WithEvents grpGrinder As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents grpRecommended As System.Windows.Forms.GroupBox
    Private WithEvents tsbProfileChart As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbWimChart As System.Windows.Forms.ToolStripButton
    Private WithEvents tsVisualization As System.Windows.Forms.ToolStrip
    Private WithEvents pnlVisualization As Panel
    Private WithEvents tspVisualization As ToolStripPanel2
End Class

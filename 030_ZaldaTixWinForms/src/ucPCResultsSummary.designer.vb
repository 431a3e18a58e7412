<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPCResultsSummary
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Me.pnlContent = New DevExpress.XtraEditors.PanelControl()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.grdAccuracy = New ZaldaTix.WinForms.DXGridEx()
        Me.gvAccuracy = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdLeftCorrelations = New ZaldaTix.WinForms.DXGridEx()
        Me.gvLeftCorrelations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdLeftOffsets = New ZaldaTix.WinForms.DXGridEx()
        Me.gvLeftOffsets = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdRightCorrelations = New ZaldaTix.WinForms.DXGridEx()
        Me.gvRightCorrelations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdRightOffsets = New ZaldaTix.WinForms.DXGridEx()
        Me.gvRightOffsets = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdAdjustedIntervalAccuracy = New ZaldaTix.WinForms.DXGridEx()
        Me.gvAdjustedIntervalAccuracy = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdStats = New ZaldaTix.WinForms.DXGridEx()
        Me.gvStats = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdLeftAdjustedIntervals = New ZaldaTix.WinForms.DXGridEx()
        Me.gvLeftAdjustedIntervals = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdRightAdjustedIntervals = New ZaldaTix.WinForms.DXGridEx()
        Me.gvRightAdjustedIntervals = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.pnlContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContent.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.grdAccuracy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAccuracy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdLeftCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLeftCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdLeftOffsets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLeftOffsets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdRightCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvRightCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdRightOffsets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvRightOffsets, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAdjustedIntervalAccuracy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAdjustedIntervalAccuracy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdStats, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvStats, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdLeftAdjustedIntervals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLeftAdjustedIntervals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdRightAdjustedIntervals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvRightAdjustedIntervals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlContent.Controls.Add(Me.grdStats)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(1041, 856)
        Me.pnlContent.TabIndex = 1
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.grdAccuracy)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdAdjustedIntervalAccuracy)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdLeftCorrelations)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdLeftOffsets)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdLeftAdjustedIntervals)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdRightCorrelations)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdRightOffsets)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdRightAdjustedIntervals)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(2, 202)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(1037, 652)
        Me.FlowLayoutPanel1.TabIndex = 12
        '
        'grdAccuracy
        '
        Me.grdAccuracy.AllowCopy = True
        Me.grdAccuracy.AllowPaste = False
        Me.grdAccuracy.Location = New System.Drawing.Point(1, 3)
        Me.grdAccuracy.MainView = Me.gvAccuracy
        Me.grdAccuracy.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.grdAccuracy.Name = "grdAccuracy"
        Me.grdAccuracy.Size = New System.Drawing.Size(233, 200)
        Me.grdAccuracy.TabIndex = 0
        Me.grdAccuracy.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAccuracy})
        '
        'gvAccuracy
        '
        Me.gvAccuracy.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvAccuracy.Appearance.ViewCaption.Options.UseFont = True
        Me.gvAccuracy.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvAccuracy.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvAccuracy.GridControl = Me.grdAccuracy
        Me.gvAccuracy.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvAccuracy.Name = "gvAccuracy"
        Me.gvAccuracy.OptionsBehavior.AutoPopulateColumns = False
        Me.gvAccuracy.OptionsBehavior.Editable = False
        Me.gvAccuracy.OptionsCustomization.AllowColumnMoving = False
        Me.gvAccuracy.OptionsCustomization.AllowFilter = False
        Me.gvAccuracy.OptionsCustomization.AllowGroup = False
        Me.gvAccuracy.OptionsCustomization.AllowSort = False
        Me.gvAccuracy.OptionsFind.AllowFindPanel = False
        Me.gvAccuracy.OptionsMenu.EnableColumnMenu = False
        Me.gvAccuracy.OptionsNavigation.UseTabKey = False
        Me.gvAccuracy.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvAccuracy.OptionsView.ColumnAutoWidth = False
        Me.gvAccuracy.OptionsView.ShowGroupPanel = False
        Me.gvAccuracy.OptionsView.ShowIndicator = False
        Me.gvAccuracy.OptionsView.ShowViewCaption = True
        Me.gvAccuracy.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdLeftCorrelations
        '
        Me.grdLeftCorrelations.AllowCopy = True
        Me.grdLeftCorrelations.AllowPaste = False
        Me.grdLeftCorrelations.Location = New System.Drawing.Point(579, 3)
        Me.grdLeftCorrelations.MainView = Me.gvLeftCorrelations
        Me.grdLeftCorrelations.Name = "grdLeftCorrelations"
        Me.grdLeftCorrelations.Size = New System.Drawing.Size(286, 192)
        Me.grdLeftCorrelations.TabIndex = 2
        Me.grdLeftCorrelations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLeftCorrelations})
        '
        'gvLeftCorrelations
        '
        Me.gvLeftCorrelations.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvLeftCorrelations.Appearance.ViewCaption.Options.UseFont = True
        Me.gvLeftCorrelations.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvLeftCorrelations.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvLeftCorrelations.GridControl = Me.grdLeftCorrelations
        Me.gvLeftCorrelations.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvLeftCorrelations.Name = "gvLeftCorrelations"
        Me.gvLeftCorrelations.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLeftCorrelations.OptionsBehavior.Editable = False
        Me.gvLeftCorrelations.OptionsCustomization.AllowColumnMoving = False
        Me.gvLeftCorrelations.OptionsCustomization.AllowFilter = False
        Me.gvLeftCorrelations.OptionsCustomization.AllowGroup = False
        Me.gvLeftCorrelations.OptionsCustomization.AllowSort = False
        Me.gvLeftCorrelations.OptionsFind.AllowFindPanel = False
        Me.gvLeftCorrelations.OptionsMenu.EnableColumnMenu = False
        Me.gvLeftCorrelations.OptionsNavigation.UseTabKey = False
        Me.gvLeftCorrelations.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvLeftCorrelations.OptionsView.ColumnAutoWidth = False
        Me.gvLeftCorrelations.OptionsView.ShowGroupPanel = False
        Me.gvLeftCorrelations.OptionsView.ShowIndicator = False
        Me.gvLeftCorrelations.OptionsView.ShowViewCaption = True
        Me.gvLeftCorrelations.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdLeftOffsets
        '
        Me.grdLeftOffsets.AllowCopy = True
        Me.grdLeftOffsets.AllowPaste = False
        Me.grdLeftOffsets.Location = New System.Drawing.Point(3, 209)
        Me.grdLeftOffsets.MainView = Me.gvLeftOffsets
        Me.grdLeftOffsets.Name = "grdLeftOffsets"
        Me.grdLeftOffsets.Size = New System.Drawing.Size(286, 192)
        Me.grdLeftOffsets.TabIndex = 3
        Me.grdLeftOffsets.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLeftOffsets})
        '
        'gvLeftOffsets
        '
        Me.gvLeftOffsets.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvLeftOffsets.Appearance.ViewCaption.Options.UseFont = True
        Me.gvLeftOffsets.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvLeftOffsets.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvLeftOffsets.GridControl = Me.grdLeftOffsets
        Me.gvLeftOffsets.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvLeftOffsets.Name = "gvLeftOffsets"
        Me.gvLeftOffsets.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLeftOffsets.OptionsBehavior.Editable = False
        Me.gvLeftOffsets.OptionsCustomization.AllowColumnMoving = False
        Me.gvLeftOffsets.OptionsCustomization.AllowFilter = False
        Me.gvLeftOffsets.OptionsCustomization.AllowGroup = False
        Me.gvLeftOffsets.OptionsCustomization.AllowSort = False
        Me.gvLeftOffsets.OptionsFind.AllowFindPanel = False
        Me.gvLeftOffsets.OptionsMenu.EnableColumnMenu = False
        Me.gvLeftOffsets.OptionsNavigation.UseTabKey = False
        Me.gvLeftOffsets.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvLeftOffsets.OptionsView.ColumnAutoWidth = False
        Me.gvLeftOffsets.OptionsView.ShowGroupPanel = False
        Me.gvLeftOffsets.OptionsView.ShowIndicator = False
        Me.gvLeftOffsets.OptionsView.ShowViewCaption = True
        Me.gvLeftOffsets.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdRightCorrelations
        '
        Me.grdRightCorrelations.AllowCopy = True
        Me.grdRightCorrelations.AllowPaste = False
        Me.grdRightCorrelations.Location = New System.Drawing.Point(587, 209)
        Me.grdRightCorrelations.MainView = Me.gvRightCorrelations
        Me.grdRightCorrelations.Name = "grdRightCorrelations"
        Me.grdRightCorrelations.Size = New System.Drawing.Size(333, 192)
        Me.grdRightCorrelations.TabIndex = 5
        Me.grdRightCorrelations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvRightCorrelations})
        '
        'gvRightCorrelations
        '
        Me.gvRightCorrelations.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvRightCorrelations.Appearance.ViewCaption.Options.UseFont = True
        Me.gvRightCorrelations.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvRightCorrelations.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvRightCorrelations.GridControl = Me.grdRightCorrelations
        Me.gvRightCorrelations.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvRightCorrelations.Name = "gvRightCorrelations"
        Me.gvRightCorrelations.OptionsBehavior.AutoPopulateColumns = False
        Me.gvRightCorrelations.OptionsBehavior.Editable = False
        Me.gvRightCorrelations.OptionsCustomization.AllowColumnMoving = False
        Me.gvRightCorrelations.OptionsCustomization.AllowFilter = False
        Me.gvRightCorrelations.OptionsCustomization.AllowGroup = False
        Me.gvRightCorrelations.OptionsCustomization.AllowSort = False
        Me.gvRightCorrelations.OptionsFind.AllowFindPanel = False
        Me.gvRightCorrelations.OptionsMenu.EnableColumnMenu = False
        Me.gvRightCorrelations.OptionsNavigation.UseTabKey = False
        Me.gvRightCorrelations.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvRightCorrelations.OptionsView.ColumnAutoWidth = False
        Me.gvRightCorrelations.OptionsView.ShowGroupPanel = False
        Me.gvRightCorrelations.OptionsView.ShowIndicator = False
        Me.gvRightCorrelations.OptionsView.ShowViewCaption = True
        Me.gvRightCorrelations.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdRightOffsets
        '
        Me.grdRightOffsets.AllowCopy = True
        Me.grdRightOffsets.AllowPaste = False
        Me.grdRightOffsets.Location = New System.Drawing.Point(3, 407)
        Me.grdRightOffsets.MainView = Me.gvRightOffsets
        Me.grdRightOffsets.Name = "grdRightOffsets"
        Me.grdRightOffsets.Size = New System.Drawing.Size(333, 192)
        Me.grdRightOffsets.TabIndex = 6
        Me.grdRightOffsets.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvRightOffsets})
        '
        'gvRightOffsets
        '
        Me.gvRightOffsets.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvRightOffsets.Appearance.ViewCaption.Options.UseFont = True
        Me.gvRightOffsets.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvRightOffsets.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvRightOffsets.GridControl = Me.grdRightOffsets
        Me.gvRightOffsets.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvRightOffsets.Name = "gvRightOffsets"
        Me.gvRightOffsets.OptionsBehavior.AutoPopulateColumns = False
        Me.gvRightOffsets.OptionsBehavior.Editable = False
        Me.gvRightOffsets.OptionsCustomization.AllowColumnMoving = False
        Me.gvRightOffsets.OptionsCustomization.AllowFilter = False
        Me.gvRightOffsets.OptionsCustomization.AllowGroup = False
        Me.gvRightOffsets.OptionsCustomization.AllowSort = False
        Me.gvRightOffsets.OptionsFind.AllowFindPanel = False
        Me.gvRightOffsets.OptionsMenu.EnableColumnMenu = False
        Me.gvRightOffsets.OptionsNavigation.UseTabKey = False
        Me.gvRightOffsets.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvRightOffsets.OptionsView.ColumnAutoWidth = False
        Me.gvRightOffsets.OptionsView.ShowGroupPanel = False
        Me.gvRightOffsets.OptionsView.ShowIndicator = False
        Me.gvRightOffsets.OptionsView.ShowViewCaption = True
        Me.gvRightOffsets.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdAdjustedIntervalAccuracy
        '
        Me.grdAdjustedIntervalAccuracy.AllowCopy = True
        Me.grdAdjustedIntervalAccuracy.AllowPaste = False
        Me.grdAdjustedIntervalAccuracy.Location = New System.Drawing.Point(240, 3)
        Me.grdAdjustedIntervalAccuracy.MainView = Me.gvAdjustedIntervalAccuracy
        Me.grdAdjustedIntervalAccuracy.Name = "grdAdjustedIntervalAccuracy"
        Me.grdAdjustedIntervalAccuracy.Size = New System.Drawing.Size(333, 192)
        Me.grdAdjustedIntervalAccuracy.TabIndex = 1
        Me.grdAdjustedIntervalAccuracy.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAdjustedIntervalAccuracy})
        '
        'gvAdjustedIntervalAccuracy
        '
        Me.gvAdjustedIntervalAccuracy.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvAdjustedIntervalAccuracy.Appearance.ViewCaption.Options.UseFont = True
        Me.gvAdjustedIntervalAccuracy.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvAdjustedIntervalAccuracy.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvAdjustedIntervalAccuracy.GridControl = Me.grdAdjustedIntervalAccuracy
        Me.gvAdjustedIntervalAccuracy.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvAdjustedIntervalAccuracy.Name = "gvAdjustedIntervalAccuracy"
        Me.gvAdjustedIntervalAccuracy.OptionsBehavior.AutoPopulateColumns = False
        Me.gvAdjustedIntervalAccuracy.OptionsBehavior.Editable = False
        Me.gvAdjustedIntervalAccuracy.OptionsCustomization.AllowColumnMoving = False
        Me.gvAdjustedIntervalAccuracy.OptionsCustomization.AllowFilter = False
        Me.gvAdjustedIntervalAccuracy.OptionsCustomization.AllowGroup = False
        Me.gvAdjustedIntervalAccuracy.OptionsCustomization.AllowSort = False
        Me.gvAdjustedIntervalAccuracy.OptionsFind.AllowFindPanel = False
        Me.gvAdjustedIntervalAccuracy.OptionsMenu.EnableColumnMenu = False
        Me.gvAdjustedIntervalAccuracy.OptionsNavigation.UseTabKey = False
        Me.gvAdjustedIntervalAccuracy.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvAdjustedIntervalAccuracy.OptionsView.ColumnAutoWidth = False
        Me.gvAdjustedIntervalAccuracy.OptionsView.ShowGroupPanel = False
        Me.gvAdjustedIntervalAccuracy.OptionsView.ShowIndicator = False
        Me.gvAdjustedIntervalAccuracy.OptionsView.ShowViewCaption = True
        Me.gvAdjustedIntervalAccuracy.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdStats
        '
        Me.grdStats.AllowCopy = True
        Me.grdStats.AllowPaste = False
        Me.grdStats.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdStats.Location = New System.Drawing.Point(2, 2)
        Me.grdStats.MainView = Me.gvStats
        Me.grdStats.Name = "grdStats"
        Me.grdStats.Size = New System.Drawing.Size(1037, 200)
        Me.grdStats.TabIndex = 11
        Me.grdStats.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvStats})
        '
        'gvStats
        '
        Me.gvStats.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvStats.Appearance.ViewCaption.Options.UseFont = True
        Me.gvStats.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvStats.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvStats.GridControl = Me.grdStats
        Me.gvStats.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvStats.Name = "gvStats"
        Me.gvStats.OptionsBehavior.AutoPopulateColumns = False
        Me.gvStats.OptionsBehavior.Editable = False
        Me.gvStats.OptionsCustomization.AllowColumnMoving = False
        Me.gvStats.OptionsCustomization.AllowFilter = False
        Me.gvStats.OptionsCustomization.AllowGroup = False
        Me.gvStats.OptionsCustomization.AllowSort = False
        Me.gvStats.OptionsFind.AllowFindPanel = False
        Me.gvStats.OptionsMenu.EnableColumnMenu = False
        Me.gvStats.OptionsNavigation.UseTabKey = False
        Me.gvStats.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvStats.OptionsView.ColumnAutoWidth = False
        Me.gvStats.OptionsView.ShowGroupPanel = False
        Me.gvStats.OptionsView.ShowIndicator = False
        Me.gvStats.OptionsView.ShowViewCaption = True
        Me.gvStats.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdLeftAdjustedIntervals
        '
        Me.grdLeftAdjustedIntervals.AllowCopy = True
        Me.grdLeftAdjustedIntervals.AllowPaste = False
        Me.grdLeftAdjustedIntervals.Location = New System.Drawing.Point(295, 209)
        Me.grdLeftAdjustedIntervals.MainView = Me.gvLeftAdjustedIntervals
        Me.grdLeftAdjustedIntervals.Name = "grdLeftAdjustedIntervals"
        Me.grdLeftAdjustedIntervals.Size = New System.Drawing.Size(286, 192)
        Me.grdLeftAdjustedIntervals.TabIndex = 4
        Me.grdLeftAdjustedIntervals.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLeftAdjustedIntervals})
        '
        'gvLeftAdjustedIntervals
        '
        Me.gvLeftAdjustedIntervals.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvLeftAdjustedIntervals.Appearance.ViewCaption.Options.UseFont = True
        Me.gvLeftAdjustedIntervals.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvLeftAdjustedIntervals.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvLeftAdjustedIntervals.GridControl = Me.grdLeftAdjustedIntervals
        Me.gvLeftAdjustedIntervals.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvLeftAdjustedIntervals.Name = "gvLeftAdjustedIntervals"
        Me.gvLeftAdjustedIntervals.OptionsBehavior.AutoPopulateColumns = False
        Me.gvLeftAdjustedIntervals.OptionsBehavior.Editable = False
        Me.gvLeftAdjustedIntervals.OptionsCustomization.AllowColumnMoving = False
        Me.gvLeftAdjustedIntervals.OptionsCustomization.AllowFilter = False
        Me.gvLeftAdjustedIntervals.OptionsCustomization.AllowGroup = False
        Me.gvLeftAdjustedIntervals.OptionsCustomization.AllowSort = False
        Me.gvLeftAdjustedIntervals.OptionsFind.AllowFindPanel = False
        Me.gvLeftAdjustedIntervals.OptionsMenu.EnableColumnMenu = False
        Me.gvLeftAdjustedIntervals.OptionsNavigation.UseTabKey = False
        Me.gvLeftAdjustedIntervals.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvLeftAdjustedIntervals.OptionsView.ColumnAutoWidth = False
        Me.gvLeftAdjustedIntervals.OptionsView.ShowGroupPanel = False
        Me.gvLeftAdjustedIntervals.OptionsView.ShowIndicator = False
        Me.gvLeftAdjustedIntervals.OptionsView.ShowViewCaption = True
        Me.gvLeftAdjustedIntervals.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'grdRightAdjustedIntervals
        '
        Me.grdRightAdjustedIntervals.AllowCopy = True
        Me.grdRightAdjustedIntervals.AllowPaste = False
        Me.grdRightAdjustedIntervals.Location = New System.Drawing.Point(342, 407)
        Me.grdRightAdjustedIntervals.MainView = Me.gvRightAdjustedIntervals
        Me.grdRightAdjustedIntervals.Name = "grdRightAdjustedIntervals"
        Me.grdRightAdjustedIntervals.Size = New System.Drawing.Size(286, 192)
        Me.grdRightAdjustedIntervals.TabIndex = 7
        Me.grdRightAdjustedIntervals.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvRightAdjustedIntervals})
        '
        'gvRightAdjustedIntervals
        '
        Me.gvRightAdjustedIntervals.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gvRightAdjustedIntervals.Appearance.ViewCaption.Options.UseFont = True
        Me.gvRightAdjustedIntervals.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.gvRightAdjustedIntervals.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.gvRightAdjustedIntervals.GridControl = Me.grdRightAdjustedIntervals
        Me.gvRightAdjustedIntervals.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.gvRightAdjustedIntervals.Name = "gvRightAdjustedIntervals"
        Me.gvRightAdjustedIntervals.OptionsBehavior.AutoPopulateColumns = False
        Me.gvRightAdjustedIntervals.OptionsBehavior.Editable = False
        Me.gvRightAdjustedIntervals.OptionsCustomization.AllowColumnMoving = False
        Me.gvRightAdjustedIntervals.OptionsCustomization.AllowFilter = False
        Me.gvRightAdjustedIntervals.OptionsCustomization.AllowGroup = False
        Me.gvRightAdjustedIntervals.OptionsCustomization.AllowSort = False
        Me.gvRightAdjustedIntervals.OptionsFind.AllowFindPanel = False
        Me.gvRightAdjustedIntervals.OptionsMenu.EnableColumnMenu = False
        Me.gvRightAdjustedIntervals.OptionsNavigation.UseTabKey = False
        Me.gvRightAdjustedIntervals.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvRightAdjustedIntervals.OptionsView.ColumnAutoWidth = False
        Me.gvRightAdjustedIntervals.OptionsView.ShowGroupPanel = False
        Me.gvRightAdjustedIntervals.OptionsView.ShowIndicator = False
        Me.gvRightAdjustedIntervals.OptionsView.ShowViewCaption = True
        Me.gvRightAdjustedIntervals.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'ucPCResultsSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlContent)
        Me.DoubleBuffered = True
        Me.Name = "ucPCResultsSummary"
        Me.Size = New System.Drawing.Size(1041, 856)
        CType(Me.pnlContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContent.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.grdAccuracy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAccuracy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdLeftCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLeftCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdLeftOffsets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLeftOffsets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdRightCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvRightCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdRightOffsets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvRightOffsets, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAdjustedIntervalAccuracy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAdjustedIntervalAccuracy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdStats, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvStats, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdLeftAdjustedIntervals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLeftAdjustedIntervals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdRightAdjustedIntervals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvRightAdjustedIntervals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grdAccuracy As DXGridEx
    Private WithEvents gvAccuracy As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdLeftCorrelations As DXGridEx
    Private WithEvents gvLeftCorrelations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdRightOffsets As DXGridEx
    Private WithEvents gvRightOffsets As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdLeftOffsets As DXGridEx
    Private WithEvents gvLeftOffsets As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdRightCorrelations As DXGridEx
    Private WithEvents gvRightCorrelations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdStats As DXGridEx
    Private WithEvents gvStats As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents pnlContent As DevExpress.XtraEditors.PanelControl
    Private WithEvents grdAdjustedIntervalAccuracy As DXGridEx
    Private WithEvents gvAdjustedIntervalAccuracy As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdLeftAdjustedIntervals As DXGridEx
    Private WithEvents gvLeftAdjustedIntervals As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdRightAdjustedIntervals As DXGridEx
    Private WithEvents gvRightAdjustedIntervals As DevExpress.XtraGrid.Views.Grid.GridView
End Class

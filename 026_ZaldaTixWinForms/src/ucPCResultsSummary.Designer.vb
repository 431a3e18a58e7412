Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucPCResultsSummary
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlContent = New DevExpress.XtraEditors.PanelControl()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.grdAccuracy = New LORDATIX.UI.Win.DXGridEx()
        Me.gvAccuracy = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdLeftCorrelations = New LORDATIX.UI.Win.DXGridEx()
        Me.gvLeftCorrelations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdLeftOffsets = New LORDATIX.UI.Win.DXGridEx()
        Me.gvLeftOffsets = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdRightCorrelations = New LORDATIX.UI.Win.DXGridEx()
        Me.gvRightCorrelations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdRightOffsets = New LORDATIX.UI.Win.DXGridEx()
        Me.gvRightOffsets = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grdStats = New LORDATIX.UI.Win.DXGridEx()
        Me.gvStats = New DevExpress.XtraGrid.Views.Grid.GridView()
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
        CType(Me.grdStats, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvStats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlContent.Controls.Add(Me.grdStats)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(768, 453)
        Me.pnlContent.TabIndex = 1
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoScroll = True
        Me.FlowLayoutPanel1.Controls.Add(Me.grdAccuracy)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdLeftCorrelations)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdLeftOffsets)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdRightCorrelations)
        Me.FlowLayoutPanel1.Controls.Add(Me.grdRightOffsets)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(2, 202)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(764, 249)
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
        Me.grdAccuracy.TabIndex = 9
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
        Me.grdLeftCorrelations.Location = New System.Drawing.Point(240, 3)
        Me.grdLeftCorrelations.MainView = Me.gvLeftCorrelations
        Me.grdLeftCorrelations.Name = "grdLeftCorrelations"
        Me.grdLeftCorrelations.Size = New System.Drawing.Size(286, 192)
        Me.grdLeftCorrelations.TabIndex = 1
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
        Me.grdLeftOffsets.TabIndex = 5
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
        Me.grdRightCorrelations.Location = New System.Drawing.Point(295, 209)
        Me.grdRightCorrelations.MainView = Me.gvRightCorrelations
        Me.grdRightCorrelations.Name = "grdRightCorrelations"
        Me.grdRightCorrelations.Size = New System.Drawing.Size(333, 192)
        Me.grdRightCorrelations.TabIndex = 3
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
        Me.grdRightOffsets.TabIndex = 7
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
        'grdStats
        '
        Me.grdStats.AllowCopy = True
        Me.grdStats.AllowPaste = False
        Me.grdStats.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdStats.Location = New System.Drawing.Point(2, 2)
        Me.grdStats.MainView = Me.gvStats
        Me.grdStats.Name = "grdStats"
        Me.grdStats.Size = New System.Drawing.Size(764, 200)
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
        'ucPCResultsSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlContent)
        Me.DoubleBuffered = True
        Me.Name = "ucPCResultsSummary"
        Me.Size = New System.Drawing.Size(768, 453)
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
        CType(Me.grdStats, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvStats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents grdAccuracy As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvAccuracy As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdLeftCorrelations As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvLeftCorrelations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdRightOffsets As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvRightOffsets As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdLeftOffsets As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvLeftOffsets As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdRightCorrelations As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvRightCorrelations As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdStats As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvStats As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents pnlContent As DevExpress.XtraEditors.PanelControl
End Class
End Namespace

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPCResultsDetails
  Inherits DevExpress.XtraEditors.XtraUserControl

  'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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

  'Requise par le Concepteur de composants
  Private components As System.ComponentModel.IContainer

  'REMARQUE : la procédure suivante est requise par le Concepteur de formulaires Windows
  'Elle peut être modifiée à l'aide du Concepteur de formulaires Windows.  
  'Ne la modifiez pas à l'aide de l'éditeur de code.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim pnlContent As DevExpress.XtraEditors.PanelControl
    Me.pnlResults = New System.Windows.Forms.FlowLayoutPanel()
    Me.grdPrecisionLeft = New DXGridEx()
    Me.gvPrecisionLeft = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.grdPrecisionRight = New DXGridEx()
    Me.gvPrecisionRight = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.grdAccuracyLeft = New DXGridEx()
    Me.gvAccuracyLeft = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.grdAccuracyRight = New DXGridEx()
    Me.gvAccuracyRight = New DevExpress.XtraGrid.Views.Grid.GridView()
    pnlContent = New DevExpress.XtraEditors.PanelControl()
    CType(pnlContent, System.ComponentModel.ISupportInitialize).BeginInit()
    pnlContent.SuspendLayout()
    Me.pnlResults.SuspendLayout()
    CType(Me.grdPrecisionLeft, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.gvPrecisionLeft, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdPrecisionRight, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.gvPrecisionRight, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdAccuracyLeft, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.gvAccuracyLeft, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.grdAccuracyRight, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.gvAccuracyRight, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'pnlContent
    '
    pnlContent.Controls.Add(Me.pnlResults)
    pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
    pnlContent.Location = New System.Drawing.Point(0, 0)
    pnlContent.Name = "pnlContent"
    pnlContent.Size = New System.Drawing.Size(399, 822)
    pnlContent.TabIndex = 2
    '
    'pnlResults
    '
    Me.pnlResults.AutoScroll = True
    Me.pnlResults.Controls.Add(Me.grdPrecisionLeft)
    Me.pnlResults.Controls.Add(Me.grdPrecisionRight)
    Me.pnlResults.Controls.Add(Me.grdAccuracyLeft)
    Me.pnlResults.Controls.Add(Me.grdAccuracyRight)
    Me.pnlResults.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlResults.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
    Me.pnlResults.Location = New System.Drawing.Point(2, 2)
    Me.pnlResults.Name = "pnlResults"
    Me.pnlResults.Size = New System.Drawing.Size(395, 818)
    Me.pnlResults.TabIndex = 1
    Me.pnlResults.WrapContents = False
    '
    'grdPrecisionLeft
    '
    Me.grdPrecisionLeft.AllowCopy = True
    Me.grdPrecisionLeft.AllowPaste = False
    Me.grdPrecisionLeft.Location = New System.Drawing.Point(3, 3)
    Me.grdPrecisionLeft.MainView = Me.gvPrecisionLeft
    Me.grdPrecisionLeft.Name = "grdPrecisionLeft"
    Me.grdPrecisionLeft.Size = New System.Drawing.Size(344, 192)
    Me.grdPrecisionLeft.TabIndex = 1
    Me.grdPrecisionLeft.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvPrecisionLeft})
    '
    'gvPrecisionLeft
    '
    Me.gvPrecisionLeft.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.gvPrecisionLeft.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.gvPrecisionLeft.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.gvPrecisionLeft.Appearance.ViewCaption.Options.UseFont = True
    Me.gvPrecisionLeft.Appearance.ViewCaption.Options.UseTextOptions = True
    Me.gvPrecisionLeft.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.gvPrecisionLeft.GridControl = Me.grdPrecisionLeft
    Me.gvPrecisionLeft.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    Me.gvPrecisionLeft.Name = "gvPrecisionLeft"
    Me.gvPrecisionLeft.OptionsBehavior.AutoPopulateColumns = False
    Me.gvPrecisionLeft.OptionsBehavior.Editable = False
    Me.gvPrecisionLeft.OptionsCustomization.AllowColumnMoving = False
    Me.gvPrecisionLeft.OptionsCustomization.AllowFilter = False
    Me.gvPrecisionLeft.OptionsCustomization.AllowGroup = False
    Me.gvPrecisionLeft.OptionsCustomization.AllowSort = False
    Me.gvPrecisionLeft.OptionsFind.AllowFindPanel = False
    Me.gvPrecisionLeft.OptionsMenu.EnableColumnMenu = False
    Me.gvPrecisionLeft.OptionsNavigation.UseTabKey = False
    Me.gvPrecisionLeft.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.gvPrecisionLeft.OptionsView.AllowHtmlDrawHeaders = True
    Me.gvPrecisionLeft.OptionsView.ColumnAutoWidth = False
    Me.gvPrecisionLeft.OptionsView.ShowGroupPanel = False
    Me.gvPrecisionLeft.OptionsView.ShowIndicator = False
    Me.gvPrecisionLeft.OptionsView.ShowViewCaption = True
    Me.gvPrecisionLeft.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    '
    'grdPrecisionRight
    '
    Me.grdPrecisionRight.AllowCopy = True
    Me.grdPrecisionRight.AllowPaste = False
    Me.grdPrecisionRight.Location = New System.Drawing.Point(3, 201)
    Me.grdPrecisionRight.MainView = Me.gvPrecisionRight
    Me.grdPrecisionRight.Name = "grdPrecisionRight"
    Me.grdPrecisionRight.Size = New System.Drawing.Size(344, 192)
    Me.grdPrecisionRight.TabIndex = 3
    Me.grdPrecisionRight.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvPrecisionRight})
    '
    'gvPrecisionRight
    '
    Me.gvPrecisionRight.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.gvPrecisionRight.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.gvPrecisionRight.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.gvPrecisionRight.Appearance.ViewCaption.Options.UseFont = True
    Me.gvPrecisionRight.Appearance.ViewCaption.Options.UseTextOptions = True
    Me.gvPrecisionRight.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.gvPrecisionRight.GridControl = Me.grdPrecisionRight
    Me.gvPrecisionRight.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    Me.gvPrecisionRight.Name = "gvPrecisionRight"
    Me.gvPrecisionRight.OptionsBehavior.AutoPopulateColumns = False
    Me.gvPrecisionRight.OptionsBehavior.Editable = False
    Me.gvPrecisionRight.OptionsCustomization.AllowColumnMoving = False
    Me.gvPrecisionRight.OptionsCustomization.AllowFilter = False
    Me.gvPrecisionRight.OptionsCustomization.AllowGroup = False
    Me.gvPrecisionRight.OptionsCustomization.AllowSort = False
    Me.gvPrecisionRight.OptionsFind.AllowFindPanel = False
    Me.gvPrecisionRight.OptionsMenu.EnableColumnMenu = False
    Me.gvPrecisionRight.OptionsNavigation.UseTabKey = False
    Me.gvPrecisionRight.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.gvPrecisionRight.OptionsView.AllowHtmlDrawHeaders = True
    Me.gvPrecisionRight.OptionsView.ColumnAutoWidth = False
    Me.gvPrecisionRight.OptionsView.ShowGroupPanel = False
    Me.gvPrecisionRight.OptionsView.ShowIndicator = False
    Me.gvPrecisionRight.OptionsView.ShowViewCaption = True
    Me.gvPrecisionRight.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    '
    'grdAccuracyLeft
    '
    Me.grdAccuracyLeft.AllowCopy = True
    Me.grdAccuracyLeft.AllowPaste = False
    Me.grdAccuracyLeft.Location = New System.Drawing.Point(3, 399)
    Me.grdAccuracyLeft.MainView = Me.gvAccuracyLeft
    Me.grdAccuracyLeft.Name = "grdAccuracyLeft"
    Me.grdAccuracyLeft.Size = New System.Drawing.Size(344, 192)
    Me.grdAccuracyLeft.TabIndex = 5
    Me.grdAccuracyLeft.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAccuracyLeft})
    '
    'gvAccuracyLeft
    '
    Me.gvAccuracyLeft.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.gvAccuracyLeft.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.gvAccuracyLeft.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.gvAccuracyLeft.Appearance.ViewCaption.Options.UseFont = True
    Me.gvAccuracyLeft.Appearance.ViewCaption.Options.UseTextOptions = True
    Me.gvAccuracyLeft.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.gvAccuracyLeft.GridControl = Me.grdAccuracyLeft
    Me.gvAccuracyLeft.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    Me.gvAccuracyLeft.Name = "gvAccuracyLeft"
    Me.gvAccuracyLeft.OptionsBehavior.AutoPopulateColumns = False
    Me.gvAccuracyLeft.OptionsBehavior.Editable = False
    Me.gvAccuracyLeft.OptionsCustomization.AllowColumnMoving = False
    Me.gvAccuracyLeft.OptionsCustomization.AllowFilter = False
    Me.gvAccuracyLeft.OptionsCustomization.AllowGroup = False
    Me.gvAccuracyLeft.OptionsCustomization.AllowSort = False
    Me.gvAccuracyLeft.OptionsFind.AllowFindPanel = False
    Me.gvAccuracyLeft.OptionsMenu.EnableColumnMenu = False
    Me.gvAccuracyLeft.OptionsNavigation.UseTabKey = False
    Me.gvAccuracyLeft.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.gvAccuracyLeft.OptionsView.AllowHtmlDrawHeaders = True
    Me.gvAccuracyLeft.OptionsView.ColumnAutoWidth = False
    Me.gvAccuracyLeft.OptionsView.ShowGroupPanel = False
    Me.gvAccuracyLeft.OptionsView.ShowIndicator = False
    Me.gvAccuracyLeft.OptionsView.ShowViewCaption = True
    Me.gvAccuracyLeft.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    '
    'grdAccuracyRight
    '
    Me.grdAccuracyRight.AllowCopy = True
    Me.grdAccuracyRight.AllowPaste = False
    Me.grdAccuracyRight.Location = New System.Drawing.Point(3, 597)
    Me.grdAccuracyRight.MainView = Me.gvAccuracyRight
    Me.grdAccuracyRight.Name = "grdAccuracyRight"
    Me.grdAccuracyRight.Size = New System.Drawing.Size(344, 192)
    Me.grdAccuracyRight.TabIndex = 7
    Me.grdAccuracyRight.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAccuracyRight})
    '
    'gvAccuracyRight
    '
    Me.gvAccuracyRight.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.gvAccuracyRight.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
    Me.gvAccuracyRight.Appearance.ViewCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.gvAccuracyRight.Appearance.ViewCaption.Options.UseFont = True
    Me.gvAccuracyRight.Appearance.ViewCaption.Options.UseTextOptions = True
    Me.gvAccuracyRight.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
    Me.gvAccuracyRight.GridControl = Me.grdAccuracyRight
    Me.gvAccuracyRight.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    Me.gvAccuracyRight.Name = "gvAccuracyRight"
    Me.gvAccuracyRight.OptionsBehavior.AutoPopulateColumns = False
    Me.gvAccuracyRight.OptionsBehavior.Editable = False
    Me.gvAccuracyRight.OptionsCustomization.AllowColumnMoving = False
    Me.gvAccuracyRight.OptionsCustomization.AllowFilter = False
    Me.gvAccuracyRight.OptionsCustomization.AllowGroup = False
    Me.gvAccuracyRight.OptionsCustomization.AllowSort = False
    Me.gvAccuracyRight.OptionsFind.AllowFindPanel = False
    Me.gvAccuracyRight.OptionsMenu.EnableColumnMenu = False
    Me.gvAccuracyRight.OptionsNavigation.UseTabKey = False
    Me.gvAccuracyRight.OptionsSelection.EnableAppearanceFocusedRow = False
    Me.gvAccuracyRight.OptionsView.AllowHtmlDrawHeaders = True
    Me.gvAccuracyRight.OptionsView.ColumnAutoWidth = False
    Me.gvAccuracyRight.OptionsView.ShowGroupPanel = False
    Me.gvAccuracyRight.OptionsView.ShowIndicator = False
    Me.gvAccuracyRight.OptionsView.ShowViewCaption = True
    Me.gvAccuracyRight.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
    '
    'ucPCResultsDetails
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(pnlContent)
    Me.LookAndFeel.UseDefaultLookAndFeel = False
    Me.Name = "ucPCResultsDetails"
    Me.Size = New System.Drawing.Size(399, 822)
    CType(pnlContent, System.ComponentModel.ISupportInitialize).EndInit()
    pnlContent.ResumeLayout(False)
    Me.pnlResults.ResumeLayout(False)
    CType(Me.grdPrecisionLeft, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.gvPrecisionLeft, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdPrecisionRight, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.gvPrecisionRight, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdAccuracyLeft, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.gvAccuracyLeft, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.grdAccuracyRight, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.gvAccuracyRight, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Private WithEvents grdAccuracyRight As DXGridEx
  Private WithEvents gvAccuracyRight As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents grdAccuracyLeft As DXGridEx
  Private WithEvents gvAccuracyLeft As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents grdPrecisionRight As DXGridEx
  Private WithEvents gvPrecisionRight As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents grdPrecisionLeft As DXGridEx
  Private WithEvents gvPrecisionLeft As DevExpress.XtraGrid.Views.Grid.GridView
  Private WithEvents pnlResults As System.Windows.Forms.FlowLayoutPanel

End Class

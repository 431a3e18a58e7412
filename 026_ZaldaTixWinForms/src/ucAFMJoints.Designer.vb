Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAFMJoints
    Inherits ZaldaTix.WinForms.IContentControl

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.tvSelections = New System.Windows.Forms.TreeView()
        Me.grdJoints = New LORDATIX.UI.Win.DXGridEx()
        Me.gvJoints = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.chkEnabled = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.ddDescription = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.txtLocation = New LORDATIX.UI.Win.RepositoryItemDxNumericTextBox()
        Me.chartSpacing = New ZaldaTix.WinForms.ucChart()
        Me.chartJoints = New ZaldaTix.WinForms.ucChart()
        Me.pnlLayout.SuspendLayout()
        CType(Me.grdJoints, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvJoints, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLocation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlLayout
        '
        Me.pnlLayout.BackColor = System.Drawing.Color.White
        Me.pnlLayout.ColumnCount = 2
        Me.pnlLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.pnlLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlLayout.Controls.Add(Me.tvSelections, 0, 0)
        Me.pnlLayout.Controls.Add(Me.grdJoints, 0, 1)
        Me.pnlLayout.Controls.Add(Me.chartSpacing, 1, 0)
        Me.pnlLayout.Controls.Add(Me.chartJoints, 1, 1)
        Me.pnlLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLayout.Location = New System.Drawing.Point(0, 0)
        Me.pnlLayout.Name = "pnlLayout"
        Me.pnlLayout.RowCount = 2
        Me.pnlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.pnlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.pnlLayout.Size = New System.Drawing.Size(948, 485)
        Me.pnlLayout.TabIndex = 1
        '
        'tvSelections
        '
        Me.tvSelections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSelections.HideSelection = False
        Me.tvSelections.Location = New System.Drawing.Point(0, 0)
        Me.tvSelections.Margin = New System.Windows.Forms.Padding(0, 0, 1, 2)
        Me.tvSelections.Name = "tvSelections"
        Me.tvSelections.Size = New System.Drawing.Size(299, 216)
        Me.tvSelections.TabIndex = 0
        '
        'grdJoints
        '
        Me.grdJoints.AllowCopy = True
        Me.grdJoints.AllowPaste = False
        Me.grdJoints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdJoints.Location = New System.Drawing.Point(0, 218)
        Me.grdJoints.MainView = Me.gvJoints
        Me.grdJoints.Margin = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.grdJoints.Name = "grdJoints"
        Me.grdJoints.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkEnabled, Me.ddDescription, Me.txtLocation})
        Me.grdJoints.Size = New System.Drawing.Size(299, 267)
        Me.grdJoints.TabIndex = 1
        Me.grdJoints.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvJoints})
        '
        'gvJoints
        '
        Me.gvJoints.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvJoints.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvJoints.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.gvJoints.GridControl = Me.grdJoints
        Me.gvJoints.Name = "gvJoints"
        Me.gvJoints.OptionsCustomization.AllowColumnMoving = False
        Me.gvJoints.OptionsCustomization.AllowFilter = False
        Me.gvJoints.OptionsCustomization.AllowGroup = False
        Me.gvJoints.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvJoints.OptionsCustomization.AllowSort = False
        Me.gvJoints.OptionsFind.AllowFindPanel = False
        Me.gvJoints.OptionsMenu.EnableColumnMenu = False
        Me.gvJoints.OptionsMenu.EnableFooterMenu = False
        Me.gvJoints.OptionsMenu.EnableGroupPanelMenu = False
        Me.gvJoints.OptionsNavigation.UseTabKey = False
        Me.gvJoints.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvJoints.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvJoints.OptionsView.ColumnAutoWidth = False
        Me.gvJoints.OptionsView.ShowGroupPanel = False
        Me.gvJoints.OptionsView.ShowIndicator = False
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoHeight = False
        Me.chkEnabled.Name = "chkEnabled"
        '
        'ddDescription
        '
        Me.ddDescription.AutoHeight = False
        Me.ddDescription.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDescription.Name = "ddDescription"
        Me.ddDescription.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'txtLocation
        '
        Me.txtLocation.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        Me.txtLocation.AutoHeight = False
        Me.txtLocation.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtLocation.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtLocation.Mask.ShowPlaceHolders = False
        Me.txtLocation.Mask.UseMaskAsDisplayFormat = True
        Me.txtLocation.Name = "txtLocation"
        '
        'chartSpacing
        '
        Me.chartSpacing.AllowCopy = True
        Me.chartSpacing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartSpacing.EnableZoom = False
        Me.chartSpacing.Location = New System.Drawing.Point(301, 0)
        Me.chartSpacing.Margin = New System.Windows.Forms.Padding(1, 0, 0, 2)
        Me.chartSpacing.Name = "chartSpacing"
        Me.chartSpacing.ShowExportButton = False
        Me.chartSpacing.ShowPrintButton = False
        Me.chartSpacing.ShowSaveButton = False
        Me.chartSpacing.Size = New System.Drawing.Size(647, 216)
        Me.chartSpacing.SmallMargins = True
        Me.chartSpacing.TabIndex = 0
        '
        'chartJoints
        '
        Me.chartJoints.AllowCopy = True
        Me.chartJoints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartJoints.EnableZoom = False
        Me.chartJoints.Location = New System.Drawing.Point(301, 218)
        Me.chartJoints.Margin = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.chartJoints.Name = "chartJoints"
        Me.chartJoints.ShowExportButton = False
        Me.chartJoints.ShowPrintButton = False
        Me.chartJoints.ShowSaveButton = False
        Me.chartJoints.Size = New System.Drawing.Size(647, 267)
        Me.chartJoints.SmallMargins = False
        Me.chartJoints.TabIndex = 2
        '
        'ucAFMJoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlLayout)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAFMJoints"
        Me.Size = New System.Drawing.Size(948, 485)
        Me.pnlLayout.ResumeLayout(False)
        CType(Me.grdJoints, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvJoints, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLocation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents chartJoints As ucChart
    Private WithEvents grdJoints As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvJoints As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents chkEnabled As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private WithEvents tvSelections As System.Windows.Forms.TreeView
    Private WithEvents chartSpacing As ucChart
    Private WithEvents ddDescription As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Private WithEvents txtLocation As LORDATIX.UI.Win.RepositoryItemDxNumericTextBox
End Class
End Namespace

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAFMResults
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
        Me.chartFirst = New ZaldaTix.WinForms.ucChart()
        Me.tvSelections = New System.Windows.Forms.TreeView()
        Me.chartSecond = New ZaldaTix.WinForms.ucChart()
        Me.grdResults = New ZaldaTix.WinForms.DXGridEx()
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlLayout.SuspendLayout()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlLayout
        '
        Me.pnlLayout.ColumnCount = 2
        Me.pnlLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.pnlLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlLayout.Controls.Add(Me.chartFirst, 1, 0)
        Me.pnlLayout.Controls.Add(Me.tvSelections, 0, 0)
        Me.pnlLayout.Controls.Add(Me.chartSecond, 1, 1)
        Me.pnlLayout.Controls.Add(Me.grdResults, 0, 1)
        Me.pnlLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLayout.Location = New System.Drawing.Point(0, 0)
        Me.pnlLayout.Name = "pnlLayout"
        Me.pnlLayout.RowCount = 2
        Me.pnlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.pnlLayout.Size = New System.Drawing.Size(535, 485)
        Me.pnlLayout.TabIndex = 0
        '
        'chartFirst
        '
        Me.chartFirst.AutoFormatAxisY = True
        Me.chartFirst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartFirst.InteractionEnabled = False
        Me.chartFirst.Location = New System.Drawing.Point(302, 0)
        Me.chartFirst.Margin = New System.Windows.Forms.Padding(1, 0, 0, 1)
        Me.chartFirst.Name = "chartFirst"
        Me.chartFirst.ShowLogScale = False
        Me.chartFirst.ShowNavControls = False
        Me.chartFirst.ShowSync = False
        Me.chartFirst.Size = New System.Drawing.Size(233, 241)
        Me.chartFirst.SyncEnabled = False
        Me.chartFirst.TabIndex = 2
        '
        'tvSelections
        '
        Me.tvSelections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSelections.HideSelection = False
        Me.tvSelections.Location = New System.Drawing.Point(0, 0)
        Me.tvSelections.Margin = New System.Windows.Forms.Padding(0, 0, 1, 1)
        Me.tvSelections.Name = "tvSelections"
        Me.tvSelections.Size = New System.Drawing.Size(300, 241)
        Me.tvSelections.TabIndex = 0
        '
        'chartSecond
        '
        Me.chartSecond.AutoFormatAxisY = True
        Me.chartSecond.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chartSecond.InteractionEnabled = False
        Me.chartSecond.Location = New System.Drawing.Point(302, 243)
        Me.chartSecond.Margin = New System.Windows.Forms.Padding(1, 1, 0, 0)
        Me.chartSecond.Name = "chartSecond"
        Me.chartSecond.ShowLogScale = False
        Me.chartSecond.ShowNavControls = False
        Me.chartSecond.ShowSync = False
        Me.chartSecond.Size = New System.Drawing.Size(233, 242)
        Me.chartSecond.SyncEnabled = False
        Me.chartSecond.TabIndex = 3
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdResults.Location = New System.Drawing.Point(0, 243)
        Me.grdResults.MainView = Me.gvResults
        Me.grdResults.Margin = New System.Windows.Forms.Padding(0, 1, 1, 0)
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(300, 242)
        Me.grdResults.TabIndex = 1
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvResults.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvResults.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.gvResults.GridControl = Me.grdResults
        Me.gvResults.Name = "gvResults"
        Me.gvResults.OptionsBehavior.Editable = False
        Me.gvResults.OptionsCustomization.AllowColumnMoving = False
        Me.gvResults.OptionsCustomization.AllowFilter = False
        Me.gvResults.OptionsCustomization.AllowGroup = False
        Me.gvResults.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvResults.OptionsCustomization.AllowSort = False
        Me.gvResults.OptionsFind.AllowFindPanel = False
        Me.gvResults.OptionsMenu.EnableColumnMenu = False
        Me.gvResults.OptionsMenu.EnableFooterMenu = False
        Me.gvResults.OptionsMenu.EnableGroupPanelMenu = False
        Me.gvResults.OptionsNavigation.UseTabKey = False
        Me.gvResults.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvResults.OptionsView.AllowHtmlDrawHeaders = True
        Me.gvResults.OptionsView.ShowGroupPanel = False
        Me.gvResults.OptionsView.ShowIndicator = False
        '
        'ucAFMResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlLayout)
        Me.Name = "ucAFMResults"
        Me.pnlLayout.ResumeLayout(False)
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents pnlLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents grdResults As DXGridEx
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents chartSecond As ucChart
    Private WithEvents tvSelections As TreeView
    Private WithEvents chartFirst As ucChart
End Class

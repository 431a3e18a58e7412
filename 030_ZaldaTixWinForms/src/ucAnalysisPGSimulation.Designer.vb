<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisPGSimulation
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
        Me.grdResults = New ZaldaTix.WinForms.DXGridEx()
        Me.grdResultsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.chartResults = New ZaldaTix.WinForms.ucChart()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResultsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdResults.Location = New System.Drawing.Point(0, 0)
        Me.grdResults.MainView = Me.grdResultsView
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(300, 601)
        Me.grdResults.TabIndex = 0
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdResultsView})
        '
        'grdResultsView
        '
        Me.grdResultsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.grdResultsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.grdResultsView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.grdResultsView.GridControl = Me.grdResults
        Me.grdResultsView.Name = "grdResultsView"
        Me.grdResultsView.OptionsBehavior.Editable = False
        Me.grdResultsView.OptionsCustomization.AllowColumnMoving = False
        Me.grdResultsView.OptionsCustomization.AllowFilter = False
        Me.grdResultsView.OptionsCustomization.AllowGroup = False
        Me.grdResultsView.OptionsCustomization.AllowSort = False
        Me.grdResultsView.OptionsFind.AllowFindPanel = False
        Me.grdResultsView.OptionsMenu.EnableColumnMenu = False
        Me.grdResultsView.OptionsNavigation.UseTabKey = False
        Me.grdResultsView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.grdResultsView.OptionsView.AllowHtmlDrawHeaders = True
        Me.grdResultsView.OptionsView.ColumnAutoWidth = False
        Me.grdResultsView.OptionsView.ShowGroupPanel = False
        Me.grdResultsView.OptionsView.ShowIndicator = False
        '
        'chartResults
        '
        Me.chartResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartResults.AutoFormatAxisY = True
        Me.chartResults.InteractionEnabled = False
        Me.chartResults.Location = New System.Drawing.Point(306, 0)
        Me.chartResults.Name = "chartResults"
        Me.chartResults.ShowLogScale = False
        Me.chartResults.ShowNavControls = True
        Me.chartResults.ShowSync = False
        Me.chartResults.Size = New System.Drawing.Size(436, 601)
        Me.chartResults.SyncEnabled = False
        Me.chartResults.TabIndex = 1
        '
        'ucAnalysisPGSimulation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdResults)
        Me.Controls.Add(Me.chartResults)
        Me.Name = "ucAnalysisPGSimulation"
        Me.Size = New System.Drawing.Size(742, 601)
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResultsView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents grdResults As DXGridEx
    Private WithEvents chartResults As ucChart
    Private WithEvents grdResultsView As DevExpress.XtraGrid.Views.Grid.GridView
End Class

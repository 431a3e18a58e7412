Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisPB
    Inherits ZaldaTix.WinForms.IAnalysisControl

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grdResults = New LORDATIX.UI.Win.DXGridEx()
        Me.grdResultsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ucProfiles = New ZaldaTix.WinForms.ProfileSelector()
        CType(Me.Ribbon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanelClientControl.SuspendLayout()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResultsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraPanelClientControl
        '
        Me.UltraPanelClientControl.Controls.Add(Me.ucProfiles)
        Me.UltraPanelClientControl.Controls.Add(Me.grdResults)
        Me.UltraPanelClientControl.Size = New System.Drawing.Size(535, 369)
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Location = New System.Drawing.Point(0, 200)
        Me.grdResults.MainView = Me.grdResultsView
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(240, 127)
        Me.grdResults.TabIndex = 5
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdResultsView})
        '
        'grdResultsView
        '
        Me.grdResultsView.GridControl = Me.grdResults
        Me.grdResultsView.Name = "grdResultsView"
        Me.grdResultsView.OptionsBehavior.Editable = False
        Me.grdResultsView.OptionsCustomization.AllowColumnMoving = False
        Me.grdResultsView.OptionsCustomization.AllowFilter = False
        Me.grdResultsView.OptionsCustomization.AllowGroup = False
        Me.grdResultsView.OptionsCustomization.AllowSort = False
        Me.grdResultsView.OptionsFind.AllowFindPanel = False
        Me.grdResultsView.OptionsMenu.EnableColumnMenu = False
        Me.grdResultsView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.grdResultsView.OptionsView.ColumnAutoWidth = False
        Me.grdResultsView.OptionsView.ShowGroupPanel = False
        Me.grdResultsView.OptionsView.ShowIndicator = False
        '
        'ucProfiles
        '
        Me.ucProfiles.AutoCheckProfiles = False
        Me.ucProfiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucProfiles.Appearance.BackColor = System.Drawing.Color.White
        Me.ucProfiles.Appearance.Options.UseBackColor = True
        Me.ucProfiles.Location = New System.Drawing.Point(0, 0)
        Me.ucProfiles.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ucProfiles.Name = "ucProfiles"
        Me.ucProfiles.Size = New System.Drawing.Size(535, 197)
        Me.ucProfiles.TabIndex = 6
        '
        'ucAnalysisPB
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucAnalysisPB"
        Me.Size = New System.Drawing.Size(535, 424)
        CType(Me.Ribbon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanelClientControl.ResumeLayout(False)
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResultsView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents grdResults As LORDATIX.UI.Win.DXGridEx
    Private WithEvents grdResultsView As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents ucProfiles As WinForms.ProfileSelector

End Class
End Namespace

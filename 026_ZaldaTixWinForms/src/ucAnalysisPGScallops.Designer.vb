Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAnalysisPGScallops
    Inherits ZaldaTix.WinForms.IContentControl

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
        Me.ddProfile = New LORDATIX.UI.Win.DXComboBox3
        Me.lblProfile = New DevExpress.XtraEditors.LabelControl
        Me.ddScallopType = New LORDATIX.UI.Win.DXComboBox3
        Me.lblType = New DevExpress.XtraEditors.LabelControl
        Me.grdResults = New LORDATIX.UI.Win.DXGridEx
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.chartResults = New ZaldaTix.WinForms.ucChart
        CType(Me.ddProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ddScallopType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ddProfile
        '
        Me.ddProfile.Location = New System.Drawing.Point(70, 3)
        Me.ddProfile.Name = "ddProfile"
        Me.ddProfile.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddProfile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddProfile.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddProfile.Size = New System.Drawing.Size(220, 20)
        Me.ddProfile.TabIndex = 1
        '
        'lblProfile
        '
        Me.lblProfile.Location = New System.Drawing.Point(3, 6)
        Me.lblProfile.Name = "lblProfile"
        Me.lblProfile.Size = New System.Drawing.Size(40, 13)
        Me.lblProfile.TabIndex = 0
        Me.lblProfile.Text = "lblProfile"
        '
        'ddScallopType
        '
        Me.ddScallopType.Location = New System.Drawing.Point(70, 29)
        Me.ddScallopType.Name = "ddScallopType"
        Me.ddScallopType.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddScallopType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddScallopType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ddScallopType.Size = New System.Drawing.Size(220, 20)
        Me.ddScallopType.TabIndex = 3
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(3, 32)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(34, 13)
        Me.lblType.TabIndex = 2
        Me.lblType.Text = "lblType"
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grdResults.Location = New System.Drawing.Point(0, 55)
        Me.grdResults.MainView = Me.gvResults
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(290, 517)
        Me.grdResults.TabIndex = 4
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvResults.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.gvResults.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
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
        'chartResults
        '
        Me.chartResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chartResults.AxisControlVisible2 = True
        Me.chartResults.DelayedAspectInitializeOnLoad = False
        Me.chartResults.Location = New System.Drawing.Point(296, 0)
        Me.chartResults.Name = "chartResults"
        Me.chartResults.PrintLandscape = False
        Me.chartResults.ScrollIn2D = True
        Me.chartResults.ShowLegend = False
        Me.chartResults.Size = New System.Drawing.Size(362, 572)
        Me.chartResults.Smooth2DAxes = False
        Me.chartResults.TabIndex = 5
        '
        'ucAnalysisPGScallops
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ddProfile)
        Me.Controls.Add(Me.chartResults)
        Me.Controls.Add(Me.grdResults)
        Me.Controls.Add(Me.lblProfile)
        Me.Controls.Add(Me.ddScallopType)
        Me.Controls.Add(Me.lblType)
        Me.Name = "ucAnalysisPGScallops"
        Me.Size = New System.Drawing.Size(658, 572)
        CType(Me.ddProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ddScallopType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblType As DevExpress.XtraEditors.LabelControl
    Private WithEvents grdResults As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents chartResults As ZaldaTix.WinForms.ucChart
    Private WithEvents ddScallopType As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents ddProfile As LORDATIX.UI.Win.DXComboBox3
    Private WithEvents lblProfile As DevExpress.XtraEditors.LabelControl
End Class
End Namespace

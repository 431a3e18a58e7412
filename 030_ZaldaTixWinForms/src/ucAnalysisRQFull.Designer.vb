Imports DevExpress.Utils
Imports DevExpress.XtraGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class ucAnalysisRQFull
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
        Me.grdResults = New ZaldaTix.WinForms.DXGridEx()
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdResults
        '
        Me.grdResults.AllowCopy = True
        Me.grdResults.AllowPaste = False
        Me.grdResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdResults.Location = New System.Drawing.Point(0, 0)
        Me.grdResults.MainView = Me.gvResults
        Me.grdResults.Name = "grdResults"
        Me.grdResults.Size = New System.Drawing.Size(520, 165)
        Me.grdResults.TabIndex = 0
        Me.grdResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvResults.Appearance.HeaderPanel.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.gvResults.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gvResults.GridControl = Me.grdResults
        Me.gvResults.Name = "gvResults"
        Me.gvResults.OptionsBehavior.Editable = False
        Me.gvResults.OptionsCustomization.AllowColumnMoving = False
        Me.gvResults.OptionsCustomization.AllowFilter = False
        Me.gvResults.OptionsCustomization.AllowGroup = False
        Me.gvResults.OptionsCustomization.AllowSort = False
        Me.gvResults.OptionsFind.AllowFindPanel = False
        Me.gvResults.OptionsMenu.EnableColumnMenu = False
        Me.gvResults.OptionsMenu.EnableFooterMenu = False
        Me.gvResults.OptionsMenu.EnableGroupPanelMenu = False
        Me.gvResults.OptionsNavigation.UseTabKey = False
        Me.gvResults.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvResults.OptionsView.ColumnAutoWidth = False
        Me.gvResults.OptionsView.ShowGroupPanel = False
        '
        'ucAnalysisRQFull
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdResults)
        Me.DoubleBuffered = True
        Me.Name = "ucAnalysisRQFull"
        Me.Size = New System.Drawing.Size(520, 165)
        CType(Me.grdResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents grdResults As DXGridEx
End Class

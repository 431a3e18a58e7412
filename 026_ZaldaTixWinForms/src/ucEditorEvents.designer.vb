Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditorEvents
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
        Me.grdEvents = New LORDATIX.UI.Win.DXGridEx()
        Me.gvEvents = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtEventLocation = New LORDATIX.UI.Win.RepositoryItemDxNumericTextBox()
        Me.txtLatitude = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.txtLongitude = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        CType(Me.grdEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEventLocation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLatitude, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLongitude, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdEvents
        '
        Me.grdEvents.AllowCopy = False
        Me.grdEvents.AllowPaste = False
        Me.grdEvents.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdEvents.Location = New System.Drawing.Point(0, 0)
        Me.grdEvents.MainView = Me.gvEvents
        Me.grdEvents.Margin = New System.Windows.Forms.Padding(0)
        Me.grdEvents.Name = "grdEvents"
        Me.grdEvents.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.txtEventLocation, Me.txtLatitude, Me.txtLongitude})
        Me.grdEvents.Size = New System.Drawing.Size(490, 150)
        Me.grdEvents.TabIndex = 0
        Me.grdEvents.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvEvents})
        '
        'gvEvents
        '
        Me.gvEvents.GridControl = Me.grdEvents
        Me.gvEvents.Name = "gvEvents"
        Me.gvEvents.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.Click
        Me.gvEvents.OptionsCustomization.AllowColumnMoving = False
        Me.gvEvents.OptionsCustomization.AllowFilter = False
        Me.gvEvents.OptionsCustomization.AllowGroup = False
        Me.gvEvents.OptionsCustomization.AllowSort = False
        Me.gvEvents.OptionsFind.AllowFindPanel = False
        Me.gvEvents.OptionsMenu.EnableColumnMenu = False
        Me.gvEvents.OptionsNavigation.UseTabKey = False
        Me.gvEvents.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvEvents.OptionsView.ShowGroupPanel = False
        '
        'txtEventLocation
        '
        Me.txtEventLocation.AllowNullInput = DevExpress.Utils.DefaultBoolean.False
        Me.txtEventLocation.AutoHeight = False
        Me.txtEventLocation.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtEventLocation.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtEventLocation.Mask.ShowPlaceHolders = False
        Me.txtEventLocation.Mask.UseMaskAsDisplayFormat = True
        Me.txtEventLocation.MaxLength = 11
        Me.txtEventLocation.Name = "txtEventLocation"
        '
        'txtLatitude
        '
        Me.txtLatitude.AutoHeight = False
        Me.txtLatitude.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtLatitude.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtLatitude.Mask.ShowPlaceHolders = False
        Me.txtLatitude.Mask.UseMaskAsDisplayFormat = True
        Me.txtLatitude.Name = "txtLatitude"
        '
        'txtLongitude
        '
        Me.txtLongitude.AutoHeight = False
        Me.txtLongitude.Mask.AutoComplete = DevExpress.XtraEditors.Mask.AutoCompleteType.None
        Me.txtLongitude.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtLongitude.Mask.ShowPlaceHolders = False
        Me.txtLongitude.Mask.UseMaskAsDisplayFormat = True
        Me.txtLongitude.Name = "txtLongitude"
        '
        'ucEditorEvents
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdEvents)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucEditorEvents"
        Me.Size = New System.Drawing.Size(490, 404)
        CType(Me.grdEvents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvEvents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEventLocation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLatitude, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLongitude, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents grdEvents As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvEvents As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents txtEventLocation As LORDATIX.UI.Win.RepositoryItemDxNumericTextBox
    Private WithEvents txtLatitude As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents txtLongitude As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
End Class
End Namespace

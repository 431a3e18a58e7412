Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ProfileSelector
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
        Me.grdProfiles = New LORDATIX.UI.Win.DXGridEx()
        Me.gvProfiles = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFileKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProfileKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProfile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBasis = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSection = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chkBasis = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRun = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFilter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.col250Filter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.chk250Filter = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colInterval = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAvailable = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.grdProfiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvProfiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkBasis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chk250Filter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdProfiles
        '
        Me.grdProfiles.AllowCopy = False
        Me.grdProfiles.AllowPaste = False
        Me.grdProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdProfiles.Location = New System.Drawing.Point(0, 0)
        Me.grdProfiles.MainView = Me.gvProfiles
        Me.grdProfiles.Name = "grdProfiles"
        Me.grdProfiles.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.chkBasis, Me.chk250Filter})
        Me.grdProfiles.Size = New System.Drawing.Size(629, 451)
        Me.grdProfiles.TabIndex = 0
        Me.grdProfiles.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvProfiles})
        '
        'gvProfiles
        '
        Me.gvProfiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFileKey, Me.colProfileKey, Me.colFile, Me.colProfile, Me.colBasis, Me.colSection, Me.colFilter, Me.colInterval, Me.colRun, Me.colKey, Me.col250Filter, Me.colAvailable})
        Me.gvProfiles.GridControl = Me.grdProfiles
        Me.gvProfiles.Name = "gvProfiles"
        Me.gvProfiles.OptionsCustomization.AllowColumnMoving = False
        Me.gvProfiles.OptionsCustomization.AllowFilter = False
        Me.gvProfiles.OptionsCustomization.AllowGroup = False
        Me.gvProfiles.OptionsCustomization.AllowSort = False
        Me.gvProfiles.OptionsFind.AllowFindPanel = False
        Me.gvProfiles.OptionsMenu.EnableColumnMenu = False
        Me.gvProfiles.OptionsNavigation.UseTabKey = False
        Me.gvProfiles.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvProfiles.OptionsSelection.UseIndicatorForSelection = False
        Me.gvProfiles.OptionsView.AllowCellMerge = True
        Me.gvProfiles.OptionsView.ColumnAutoWidth = False
        Me.gvProfiles.OptionsView.EnableAppearanceEvenRow = True
        Me.gvProfiles.OptionsView.ShowGroupPanel = False
        Me.gvProfiles.OptionsView.ShowIndicator = False
        '
        'colFileKey
        '
        Me.colFileKey.Caption = "File"
        Me.colFileKey.FieldName = "FileName"
        Me.colFileKey.Name = "File"
        Me.colFileKey.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colFileKey.OptionsColumn.ReadOnly = True
        '
        'colProfileKey
        '
        Me.colProfileKey.Caption = "Profile"
        Me.colProfileKey.FieldName = "ProfileName"
        Me.colProfileKey.Name = "Profile"
        Me.colProfileKey.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colProfileKey.OptionsColumn.ReadOnly = True
        '
        'colFile
        '
        Me.colFile.AppearanceCell.Options.UseTextOptions = True
        Me.colFile.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.colFile.Caption = "All Files"
        Me.colFile.FieldName = "FileSelector"
        Me.colFile.Name = "AllFiles"
        Me.colFile.OptionsColumn.ReadOnly = True
        Me.colFile.Visible = True
        Me.colFile.VisibleIndex = 0
        '
        'colProfile
        '
        Me.colProfile.AppearanceCell.Options.UseTextOptions = True
        Me.colProfile.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.colProfile.Caption = "Profile"
        Me.colProfile.FieldName = "Available"
        Me.colProfile.Name = "Profile"
        Me.colProfile.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colProfile.OptionsColumn.ReadOnly = True
        '
        'colBasis
        '
        Me.colBasis.Caption = "Basis"
        Me.colBasis.ColumnEdit = Me.chkBasis
        Me.colBasis.FieldName = "Basis"
        Me.colBasis.Name = "Basis"
        Me.colBasis.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colBasis.Visible = True
        Me.colBasis.VisibleIndex = 1
        '
        'colSection
        '
        Me.colSection.Caption = "Section"
        Me.colSection.FieldName = "Section"
        Me.colSection.Name = "Section"
        Me.colSection.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colSection.Visible = True
        Me.colSection.VisibleIndex = 2
        '
        'chkBasis
        '
        Me.chkBasis.AutoHeight = False
        Me.chkBasis.Name = "chkBasis"
        '
        'colKey
        '
        Me.colKey.Caption = "Section"
        Me.colKey.FieldName = "SectionName"
        Me.colKey.Name = "SectionName"
        Me.colKey.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colKey.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colKey.Visible = True
        Me.colKey.VisibleIndex = 3
        '
        'colRun
        '
        Me.colRun.AppearanceCell.Options.UseTextOptions = True
        Me.colRun.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colRun.Caption = "Run"
        Me.colRun.FieldName = "Run"
        Me.colRun.Name = "Run"
        Me.colRun.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colRun.Visible = True
        Me.colRun.VisibleIndex = 4
        '
        'colFilter
        '
        Me.colFilter.Caption = "Filter"
        Me.colFilter.FieldName = "Filter"
        Me.colFilter.Name = "Filter"
        Me.colFilter.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.colFilter.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colFilter.Visible = True
        Me.colFilter.VisibleIndex = 5
        '
        'col250Filter
        '
        Me.col250Filter.Caption = "Apply 250 mm Filter"
        Me.col250Filter.ColumnEdit = Me.chk250Filter
        Me.col250Filter.FieldName = "Apply250Filter"
        Me.col250Filter.Name = "Apply250Filter"
        Me.col250Filter.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.True
        Me.col250Filter.Visible = True
        Me.col250Filter.VisibleIndex = 6
        '
        'chk250Filter
        '
        Me.chk250Filter.AutoHeight = False
        Me.chk250Filter.Name = "chk250Filter"
        '
        'colInterval
        '
        Me.colInterval.Caption = "Sample Interval"
        Me.colInterval.FieldName = "Interval"
        Me.colInterval.Name = "Interval"
        '
        'colAvailable
        '
        Me.colAvailable.AppearanceCell.Options.UseTextOptions = True
        Me.colAvailable.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colAvailable.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.colAvailable.Caption = "Locations"
        Me.colAvailable.FieldName = "AvailableLocations"
        Me.colAvailable.Name = "Available"
        Me.colAvailable.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.False
        Me.colAvailable.OptionsColumn.ReadOnly = True
        '
        'ProfileSelector
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdProfiles)
        Me.DoubleBuffered = True
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ProfileSelector"
        Me.Size = New System.Drawing.Size(629, 451)
        CType(Me.grdProfiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvProfiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkBasis, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chk250Filter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grdProfiles As LORDATIX.UI.Win.DXGridEx
    Private WithEvents gvProfiles As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents colFileKey As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colProfileKey As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colFile As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colProfile As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colBasis As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colSection As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colFilter As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents chkBasis As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private WithEvents colKey As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colRun As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents col250Filter As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents chk250Filter As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Private WithEvents colInterval As DevExpress.XtraGrid.Columns.GridColumn
    Private WithEvents colAvailable As DevExpress.XtraGrid.Columns.GridColumn

End Class
End Namespace

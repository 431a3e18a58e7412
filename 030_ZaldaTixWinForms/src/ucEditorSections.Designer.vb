<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEditorSections
    Inherits IContentControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal aboolDisposing As Boolean)
        If aboolDisposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If

            If moSectionsTable IsNot Nothing Then
                moSectionsTable.Dispose()
            End If

            txtDistance?.Dispose()
            txtPosition?.Dispose()
            tbbSectionsCopy?.Dispose()
            mnuSectionsCopy?.Dispose()
            mnuMap?.Dispose()

        End If
        MyBase.Dispose(aboolDisposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlDefaultSection = New DevExpress.XtraEditors.PanelControl()
        Me.ddDefaultSection = New ZaldaTix.WinForms.DXComboBox3()
        Me.lblDefaultSection = New System.Windows.Forms.Label()
        Me.grdSections = New ZaldaTix.WinForms.DXGridEx()
        Me.gvSections = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cboSectionType = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        CType(Me.pnlDefaultSection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDefaultSection.SuspendLayout()
        CType(Me.ddDefaultSection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdSections, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSections, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboSectionType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlDefaultSection
        '
        Me.pnlDefaultSection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDefaultSection.Controls.Add(Me.ddDefaultSection)
        Me.pnlDefaultSection.Controls.Add(Me.lblDefaultSection)
        Me.pnlDefaultSection.Location = New System.Drawing.Point(0, 152)
        Me.pnlDefaultSection.Name = "pnlDefaultSection"
        Me.pnlDefaultSection.Size = New System.Drawing.Size(508, 30)
        Me.pnlDefaultSection.TabIndex = 1
        '
        'ddDefaultSection
        '
        Me.ddDefaultSection.Location = New System.Drawing.Point(130, 5)
        Me.ddDefaultSection.Name = "ddDefaultSection"
        Me.ddDefaultSection.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.ddDefaultSection.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ddDefaultSection.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ddDefaultSection.Size = New System.Drawing.Size(100, 20)
        Me.ddDefaultSection.TabIndex = 4
        '
        'lblDefaultSection
        '
        Me.lblDefaultSection.AutoSize = True
        Me.lblDefaultSection.Location = New System.Drawing.Point(6, 8)
        Me.lblDefaultSection.Name = "lblDefaultSection"
        Me.lblDefaultSection.Size = New System.Drawing.Size(80, 13)
        Me.lblDefaultSection.TabIndex = 3
        Me.lblDefaultSection.Text = "lblDefaultSection"
        '
        'grdSections
        '
        Me.grdSections.AllowCopy = False
        Me.grdSections.AllowPaste = False
        Me.grdSections.Dock = System.Windows.Forms.DockStyle.Top
        Me.grdSections.Location = New System.Drawing.Point(0, 0)
        Me.grdSections.MainView = Me.gvSections
        Me.grdSections.Margin = New System.Windows.Forms.Padding(0)
        Me.grdSections.Name = "grdSections"
        Me.grdSections.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboSectionType})
        Me.grdSections.Size = New System.Drawing.Size(508, 150)
        Me.grdSections.TabIndex = 0
        Me.grdSections.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSections})
        '
        'gvSections
        '
        Me.gvSections.GridControl = Me.grdSections
        Me.gvSections.Name = "gvSections"
        Me.gvSections.OptionsCustomization.AllowColumnMoving = False
        Me.gvSections.OptionsCustomization.AllowFilter = False
        Me.gvSections.OptionsCustomization.AllowGroup = False
        Me.gvSections.OptionsCustomization.AllowSort = False
        Me.gvSections.OptionsFind.AllowFindPanel = False
        Me.gvSections.OptionsHint.ShowCellHints = False
        Me.gvSections.OptionsMenu.EnableColumnMenu = False
        Me.gvSections.OptionsNavigation.AutoFocusNewRow = True
        Me.gvSections.OptionsNavigation.UseTabKey = False
        Me.gvSections.OptionsSelection.MultiSelect = True
        Me.gvSections.OptionsView.ColumnAutoWidth = False
        Me.gvSections.OptionsView.ShowGroupPanel = False
        Me.gvSections.OptionsView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'cboSectionType
        '
        Me.cboSectionType.AutoHeight = False
        Me.cboSectionType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboSectionType.Name = "cboSectionType"
        Me.cboSectionType.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ucEditorSections
        '
        Me.BackColor = System.Drawing.Color.White
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlDefaultSection)
        Me.Controls.Add(Me.grdSections)
        Me.Name = "ucEditorSections"
        Me.Size = New System.Drawing.Size(508, 406)
        CType(Me.pnlDefaultSection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDefaultSection.ResumeLayout(False)
        Me.pnlDefaultSection.PerformLayout()
        CType(Me.ddDefaultSection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdSections, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSections, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboSectionType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents grdSections As DXGridEx
    Private WithEvents gvSections As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents cboSectionType As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Private WithEvents ddDefaultSection As DXComboBox3
    Private WithEvents lblDefaultSection As System.Windows.Forms.Label
    Private WithEvents pnlDefaultSection As DevExpress.XtraEditors.PanelControl

#Region "Ribbon tab commands"
    Private WithEvents tbbSectionsAdd As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuSectionsAdd As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuSectionsAddNew As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuSectionsAddFromTemplate As DevExpress.XtraBars.BarButtonItem
    Private ReadOnly txtDistance As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private ReadOnly txtPosition As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private tbbSectionsCopy As DevExpress.XtraBars.BarButtonItem
    Private mnuSectionsCopy As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuSectionsCopyToTemplate As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuSectionsCopyToPPF As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuSectionsCopyToProject As DevExpress.XtraBars.BarButtonItem
#End Region

#Region "Grid commands"
    Private ReadOnly mnuMap As New DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuMapAddSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuMapRemoveSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuMapExportSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuMapSetStart As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuMapSetStop As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGrid As New DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuGridAddSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridRemoveSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridRemoveSections As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridExportSection As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridExportSections As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridToClipboard As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuGridToClipboardNoHeaders As New DevExpress.XtraBars.BarButtonItem
#End Region

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucViewerProfile
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Me.components = New System.ComponentModel.Container()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.mnuFileSections = New DevExpress.XtraBars.BarSubItem()
        Me.mnuFileRename = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuFileRemove = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuProfileRename = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuFileExport = New DevExpress.XtraBars.BarButtonItem()
        Me.tblProfiles = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlProfiles = New System.Windows.Forms.Panel()
        Me.ddFile = New DevExpress.XtraEditors.DropDownButton()
        Me.mnuFile = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.lblFile = New System.Windows.Forms.Label()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.mnuProfile = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblProfiles.SuspendLayout()
        CType(Me.mnuFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.mnuProfile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuFileSections, Me.mnuFileRename, Me.mnuFileRemove, Me.mnuProfileRename, Me.mnuFileExport})
        Me.BarManager1.MaxItemId = 7
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(1, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(414, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(1, 94)
        Me.barDockControlBottom.Size = New System.Drawing.Size(414, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(1, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 94)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(415, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 94)
        '
        'mnuFileSections
        '
        Me.mnuFileSections.Caption = "mnuFileSections"
        Me.mnuFileSections.Id = 0
        Me.mnuFileSections.Name = "mnuFileSections"
        '
        'mnuFileRename
        '
        Me.mnuFileRename.Caption = "mnuFileRename"
        Me.mnuFileRename.Id = 1
        Me.mnuFileRename.Name = "mnuFileRename"
        '
        'mnuFileRemove
        '
        Me.mnuFileRemove.Caption = "mnuFileRemove"
        Me.mnuFileRemove.Id = 2
        Me.mnuFileRemove.Name = "mnuFileRemove"
        '
        'mnuProfileRename
        '
        Me.mnuProfileRename.Caption = "mnuProfileRename"
        Me.mnuProfileRename.Id = 3
        Me.mnuProfileRename.Name = "mnuProfileRename"
        '
        'mnuFileExport
        '
        Me.mnuFileExport.Caption = "mnuFileExport"
        Me.mnuFileExport.Id = 5
        Me.mnuFileExport.Name = "mnuFileExport"
        Me.mnuFileExport.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'tblProfiles
        '
        Me.tblProfiles.AutoSize = True
        Me.tblProfiles.ColumnCount = 2
        Me.tblProfiles.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblProfiles.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblProfiles.Controls.Add(Me.pnlProfiles, 1, 1)
        Me.tblProfiles.Controls.Add(Me.ddFile, 0, 1)
        Me.tblProfiles.Controls.Add(Me.lblFile, 0, 0)
        Me.tblProfiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblProfiles.Location = New System.Drawing.Point(2, 2)
        Me.tblProfiles.Name = "tblProfiles"
        Me.tblProfiles.RowCount = 2
        Me.tblProfiles.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblProfiles.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblProfiles.Size = New System.Drawing.Size(410, 74)
        Me.tblProfiles.TabIndex = 1
        '
        'pnlProfiles
        '
        Me.pnlProfiles.AutoSize = True
        Me.pnlProfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProfiles.Location = New System.Drawing.Point(58, 16)
        Me.pnlProfiles.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlProfiles.Name = "pnlProfiles"
        Me.pnlProfiles.Size = New System.Drawing.Size(352, 58)
        Me.pnlProfiles.TabIndex = 2
        '
        'ddFile
        '
        Me.ddFile.DropDownControl = Me.mnuFile
        Me.ddFile.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.ddFile.Location = New System.Drawing.Point(0, 16)
        Me.ddFile.Margin = New System.Windows.Forms.Padding(0)
        Me.ddFile.Name = "ddFile"
        Me.ddFile.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.ddFile.Size = New System.Drawing.Size(58, 58)
        Me.ddFile.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFileSections), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFileRename), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFileRemove), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFileExport)})
        Me.mnuFile.Manager = Me.BarManager1
        Me.mnuFile.Name = "mnuFile"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tblProfiles.SetColumnSpan(Me.lblFile, 2)
        Me.lblFile.Location = New System.Drawing.Point(3, 0)
        Me.lblFile.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(32, 13)
        Me.lblFile.TabIndex = 1
        Me.lblFile.Text = "lblFile"
        Me.lblFile.UseMnemonic = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.tblProfiles)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(1, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(414, 94)
        Me.PanelControl1.TabIndex = 0
        '
        'mnuProfile
        '
        Me.mnuProfile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuProfileRename)})
        Me.mnuProfile.Manager = Me.BarManager1
        Me.mnuProfile.Name = "mnuProfile"
        '
        'ucViewerProfile
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "ucViewerProfile"
        Me.Padding = New System.Windows.Forms.Padding(1, 0, 1, 2)
        Me.Size = New System.Drawing.Size(416, 96)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblProfiles.ResumeLayout(False)
        Me.tblProfiles.PerformLayout()
        CType(Me.mnuFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.mnuProfile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlProfiles As Panel
    Private WithEvents tblProfiles As TableLayoutPanel
    Private WithEvents ddFile As DevExpress.XtraEditors.DropDownButton
    Private WithEvents lblFile As System.Windows.Forms.Label
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents mnuProfile As DevExpress.XtraBars.PopupMenu
    Private WithEvents mnuFileSections As DevExpress.XtraBars.BarSubItem
    Private WithEvents mnuFileRename As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuFileRemove As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Private WithEvents mnuProfileRename As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuFile As DevExpress.XtraBars.PopupMenu
    Private WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Private WithEvents mnuFileExport As DevExpress.XtraBars.BarButtonItem
End Class

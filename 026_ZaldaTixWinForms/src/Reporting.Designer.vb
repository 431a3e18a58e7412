Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Reporting
    Inherits LORDATIX.UI.Win.DimmingWindow

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Reporting))
        Me.grpFolder = New DevExpress.XtraEditors.GroupControl()
        Me.btnSelectFolder = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.btnOpenFolder = New System.Windows.Forms.Button()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.mnuFile = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvReports = New System.Windows.Forms.ListView()
        Me.imlReports = New System.Windows.Forms.ImageList(Me.components)
        Me.tblLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.bwReporting = New System.ComponentModel.BackgroundWorker()
        Me.ReportingVMBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.grpFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFolder.SuspendLayout()
        Me.mnuFile.SuspendLayout()
        Me.tblLayout.SuspendLayout()
        CType(Me.ReportingVMBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpFolder
        '
        Me.grpFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFolder.Controls.Add(Me.btnSelectFolder)
        Me.grpFolder.Controls.Add(Me.txtPath)
        Me.grpFolder.Location = New System.Drawing.Point(10, 13)
        Me.grpFolder.Name = "grpFolder"
        Me.grpFolder.Size = New System.Drawing.Size(578, 88)
        Me.grpFolder.TabIndex = 0
        Me.grpFolder.Text = "grpFolder"
        '
        'btnSelectFolder
        '
        Me.btnSelectFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectFolder.Location = New System.Drawing.Point(471, 56)
        Me.btnSelectFolder.Name = "btnSelectFolder"
        Me.btnSelectFolder.Size = New System.Drawing.Size(100, 25)
        Me.btnSelectFolder.TabIndex = 1
        Me.btnSelectFolder.Text = "btnSelectFolder"
        Me.btnSelectFolder.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        Me.txtPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPath.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ReportingVMBindingSource, "SelectedFolder", True))
        Me.txtPath.Location = New System.Drawing.Point(5, 27)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(566, 23)
        Me.txtPath.TabIndex = 0
        '
        'btnOpenFolder
        '
        Me.btnOpenFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpenFolder.Location = New System.Drawing.Point(382, 463)
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.Size = New System.Drawing.Size(100, 25)
        Me.btnOpenFolder.TabIndex = 3
        Me.btnOpenFolder.Text = "btnOpenFolder"
        Me.btnOpenFolder.UseVisualStyleBackColor = True
        '
        'lvFiles
        '
        Me.lvFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFiles.ContextMenuStrip = Me.mnuFile
        Me.lvFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(283, 3)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(295, 344)
        Me.lvFiles.TabIndex = 0
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'mnuFile
        '
        Me.mnuFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileOpen})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(147, 26)
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Size = New System.Drawing.Size(146, 22)
        Me.mnuFileOpen.Text = "mnuFileOpen"
        '
        'lvReports
        '
        Me.lvReports.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lvReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvReports.FullRowSelect = True
        Me.lvReports.HideSelection = False
        Me.lvReports.LargeImageList = Me.imlReports
        Me.lvReports.Location = New System.Drawing.Point(3, 3)
        Me.lvReports.MultiSelect = False
        Me.lvReports.Name = "lvReports"
        Me.lvReports.Size = New System.Drawing.Size(274, 344)
        Me.lvReports.TabIndex = 0
        Me.lvReports.UseCompatibleStateImageBehavior = False
        Me.lvReports.View = System.Windows.Forms.View.Tile
        '
        'imlReports
        '
        Me.imlReports.ImageStream = CType(resources.GetObject("imlReports.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlReports.TransparentColor = System.Drawing.Color.Transparent
        Me.imlReports.Images.SetKeyName(0, "pdf.png")
        Me.imlReports.Images.SetKeyName(1, "xls.png")
        Me.imlReports.Images.SetKeyName(2, "txt.png")
        '
        'tblLayout
        '
        Me.tblLayout.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblLayout.ColumnCount = 2
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 280.0!))
        Me.tblLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblLayout.Controls.Add(Me.lvReports, 0, 0)
        Me.tblLayout.Controls.Add(Me.lvFiles, 1, 0)
        Me.tblLayout.Location = New System.Drawing.Point(10, 107)
        Me.tblLayout.Name = "tblLayout"
        Me.tblLayout.RowCount = 1
        Me.tblLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLayout.Size = New System.Drawing.Size(578, 350)
        Me.tblLayout.TabIndex = 1
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpenFile.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ReportingVMBindingSource, "IsFileFolderSelected", True))
        Me.btnOpenFile.Location = New System.Drawing.Point(488, 463)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(100, 25)
        Me.btnOpenFile.TabIndex = 4
        Me.btnOpenFile.Text = "btnOpenFile"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.btnCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreate.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.ReportingVMBindingSource, "IsReportFileSelected", True))
        Me.btnCreate.Location = New System.Drawing.Point(187, 463)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(100, 25)
        Me.btnCreate.TabIndex = 2
        Me.btnCreate.Text = "btnCreate"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'bwReporting
        '
        '
        'ReportingVMBindingSource
        '
        Me.ReportingVMBindingSource.DataSource = GetType(ZaldaTix.WinForms.ReportingVM)
        '
        'Reporting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(598, 498)
        Me.Controls.Add(Me.btnOpenFolder)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Controls.Add(Me.tblLayout)
        Me.Controls.Add(Me.grpFolder)
        Me.Controls.Add(Me.btnCreate)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Reporting"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Reporting"
        CType(Me.grpFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFolder.ResumeLayout(False)
        Me.grpFolder.PerformLayout()
        Me.mnuFile.ResumeLayout(False)
        Me.tblLayout.ResumeLayout(False)
        CType(Me.ReportingVMBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpFolder As DevExpress.XtraEditors.GroupControl
    Private WithEvents btnOpenFolder As System.Windows.Forms.Button
    Private WithEvents btnSelectFolder As System.Windows.Forms.Button
    Private WithEvents tblLayout As System.Windows.Forms.TableLayoutPanel
    Private WithEvents btnOpenFile As System.Windows.Forms.Button
    Private WithEvents ReportingVMBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents txtPath As System.Windows.Forms.TextBox
    Private WithEvents lvFiles As System.Windows.Forms.ListView
    Private WithEvents lvReports As System.Windows.Forms.ListView
    Private WithEvents btnCreate As System.Windows.Forms.Button
    Private WithEvents bwReporting As System.ComponentModel.BackgroundWorker
    Private WithEvents imlReports As System.Windows.Forms.ImageList
    Private WithEvents mnuFile As System.Windows.Forms.ContextMenuStrip
    Private WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace

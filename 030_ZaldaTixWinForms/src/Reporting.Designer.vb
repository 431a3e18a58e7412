<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Reporting
    Inherits System.Windows.Forms.Form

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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(Reporting))
        btnSelectFolder = New Button()
        txtPath = New TextBox()
        ReportingVMBindingSource = New BindingSource(components)
        btnOpenFolder = New Button()
        lvFiles = New ListView()
        mnuFile = New ContextMenuStrip(components)
        mnuFileOpen = New ToolStripMenuItem()
        lvReports = New ListView()
        imlReports = New ImageList(components)
        tblLayout = New TableLayoutPanel()
        btnOpenFile = New Button()
        btnCreate = New Button()
        lblFolder = New Label()
        CType(ReportingVMBindingSource, ComponentModel.ISupportInitialize).BeginInit()
        mnuFile.SuspendLayout()
        tblLayout.SuspendLayout()
        SuspendLayout()
        ' 
        ' btnSelectFolder
        ' 
        btnSelectFolder.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        btnSelectFolder.Location = New Point(606, 78)
        btnSelectFolder.Margin = New Padding(3, 5, 3, 5)
        btnSelectFolder.Name = "btnSelectFolder"
        btnSelectFolder.Size = New Size(150, 38)
        btnSelectFolder.TabIndex = 1
        btnSelectFolder.Text = "btnSelectFolder"
        btnSelectFolder.UseVisualStyleBackColor = True
        ' 
        ' txtPath
        ' 
        txtPath.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPath.DataBindings.Add(New Binding("Text", ReportingVMBindingSource, "SelectedFolder", True))
        txtPath.Location = New Point(16, 38)
        txtPath.Margin = New Padding(3, 5, 3, 5)
        txtPath.Name = "txtPath"
        txtPath.ReadOnly = True
        txtPath.Size = New Size(738, 26)
        txtPath.TabIndex = 0
        ' 
        ' ReportingVMBindingSource
        ' 
        ReportingVMBindingSource.DataSource = GetType(ReportingVM)
        ' 
        ' btnOpenFolder
        ' 
        btnOpenFolder.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnOpenFolder.DataBindings.Add(New Binding("Enabled", ReportingVMBindingSource, "OpenFolderEnabled", True, DataSourceUpdateMode.OnPropertyChanged))
        btnOpenFolder.Location = New Point(448, 611)
        btnOpenFolder.Margin = New Padding(3, 5, 3, 5)
        btnOpenFolder.Name = "btnOpenFolder"
        btnOpenFolder.Size = New Size(150, 38)
        btnOpenFolder.TabIndex = 3
        btnOpenFolder.Text = "btnOpenFolder"
        btnOpenFolder.UseVisualStyleBackColor = True
        ' 
        ' lvFiles
        ' 
        lvFiles.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lvFiles.ContextMenuStrip = mnuFile
        lvFiles.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvFiles.HideSelection = False
        lvFiles.Location = New Point(363, 5)
        lvFiles.Margin = New Padding(3, 5, 3, 5)
        lvFiles.MultiSelect = False
        lvFiles.Name = "lvFiles"
        lvFiles.Size = New Size(376, 462)
        lvFiles.TabIndex = 0
        lvFiles.UseCompatibleStateImageBehavior = False
        lvFiles.View = View.Details
        ' 
        ' mnuFile
        ' 
        mnuFile.ImageScalingSize = New Size(24, 24)
        mnuFile.Items.AddRange(New ToolStripItem() {mnuFileOpen})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New Size(191, 36)
        ' 
        ' mnuFileOpen
        ' 
        mnuFileOpen.Name = "mnuFileOpen"
        mnuFileOpen.Size = New Size(190, 32)
        mnuFileOpen.Text = "mnuFileOpen"
        ' 
        ' lvReports
        ' 
        lvReports.Activation = ItemActivation.OneClick
        lvReports.Dock = DockStyle.Fill
        lvReports.FullRowSelect = True
        lvReports.HideSelection = False
        lvReports.LargeImageList = imlReports
        lvReports.Location = New Point(3, 5)
        lvReports.Margin = New Padding(3, 5, 3, 5)
        lvReports.MultiSelect = False
        lvReports.Name = "lvReports"
        lvReports.Size = New Size(354, 462)
        lvReports.TabIndex = 0
        lvReports.UseCompatibleStateImageBehavior = False
        lvReports.View = View.Tile
        ' 
        ' imlReports
        ' 
        imlReports.ImageSize = New Size(32, 32)
        imlReports.Images.AddRange({My.Resources.ReportPDF_32, My.Resources.ReportExcel_32, My.Resources.ReportText_32})
        imlReports.TransparentColor = Color.Transparent
        imlReports.Images.SetKeyName(0, "ReportPDF_32.png")
        imlReports.Images.SetKeyName(1, "ReportExcel_32.png")
        imlReports.Images.SetKeyName(2, "ReportText_32.png")
        ' 
        ' tblLayout
        ' 
        tblLayout.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        tblLayout.ColumnCount = 2
        tblLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 360F))
        tblLayout.ColumnStyles.Add(New ColumnStyle())
        tblLayout.Controls.Add(lvReports, 0, 0)
        tblLayout.Controls.Add(lvFiles, 1, 0)
        tblLayout.Location = New Point(16, 126)
        tblLayout.Margin = New Padding(3, 5, 3, 5)
        tblLayout.Name = "tblLayout"
        tblLayout.RowCount = 1
        tblLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        tblLayout.Size = New Size(742, 472)
        tblLayout.TabIndex = 1
        ' 
        ' btnOpenFile
        ' 
        btnOpenFile.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnOpenFile.DataBindings.Add(New Binding("Enabled", ReportingVMBindingSource, "OpenFileEnabled", True, DataSourceUpdateMode.OnPropertyChanged))
        btnOpenFile.Location = New Point(606, 611)
        btnOpenFile.Margin = New Padding(4, 5, 4, 5)
        btnOpenFile.Name = "btnOpenFile"
        btnOpenFile.Size = New Size(150, 38)
        btnOpenFile.TabIndex = 4
        btnOpenFile.Text = "btnOpenFile"
        btnOpenFile.UseVisualStyleBackColor = True
        ' 
        ' btnCreate
        ' 
        btnCreate.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        btnCreate.DataBindings.Add(New Binding("Enabled", ReportingVMBindingSource, "CreateEnabled", True))
        btnCreate.Location = New Point(224, 611)
        btnCreate.Margin = New Padding(3, 5, 3, 5)
        btnCreate.Name = "btnCreate"
        btnCreate.Size = New Size(150, 38)
        btnCreate.TabIndex = 2
        btnCreate.Text = "btnCreate"
        btnCreate.UseVisualStyleBackColor = True
        ' 
        ' lblFolder
        ' 
        lblFolder.AutoSize = True
        lblFolder.Location = New Point(18, 14)
        lblFolder.Margin = New Padding(4, 0, 4, 0)
        lblFolder.Name = "lblFolder"
        lblFolder.Size = New Size(69, 20)
        lblFolder.TabIndex = 5
        lblFolder.Text = "lblFolder"
        ' 
        ' Reporting
        ' 
        AutoScaleDimensions = New SizeF(9F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(770, 668)
        Controls.Add(lblFolder)
        Controls.Add(btnSelectFolder)
        Controls.Add(txtPath)
        Controls.Add(btnOpenFolder)
        Controls.Add(btnOpenFile)
        Controls.Add(tblLayout)
        Controls.Add(btnCreate)
        Margin = New Padding(3, 5, 3, 5)
        MaximizeBox = False
        MinimizeBox = False
        Name = "Reporting"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Reporting"
        CType(ReportingVMBindingSource, ComponentModel.ISupportInitialize).EndInit()
        mnuFile.ResumeLayout(False)
        tblLayout.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private WithEvents btnOpenFolder As Button
    Private WithEvents btnSelectFolder As Button
    Private WithEvents tblLayout As TableLayoutPanel
    Private WithEvents btnOpenFile As Button
    Private WithEvents ReportingVMBindingSource As BindingSource
    Private WithEvents txtPath As TextBox
    Private WithEvents lvFiles As ListView
    Private WithEvents lvReports As ListView
    Private WithEvents btnCreate As Button
    Private WithEvents imlReports As ImageList
    Private WithEvents mnuFile As ContextMenuStrip
    Private WithEvents mnuFileOpen As ToolStripMenuItem
    Friend WithEvents lblFolder As Label
End Class

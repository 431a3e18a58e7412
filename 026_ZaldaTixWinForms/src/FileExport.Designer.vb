Namespace ZaldaTix.WinForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileExport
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
        Me.components = New System.ComponentModel.Container
        Me.lboxFiles = New System.Windows.Forms.CheckedListBox
        Me.btnExportToProject = New System.Windows.Forms.Button
        Me.FileExportVMBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnExportToFiles = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        CType(Me.FileExportVMBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lboxFiles
        '
        Me.lboxFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lboxFiles.CheckOnClick = True
        Me.lboxFiles.IntegralHeight = False
        Me.lboxFiles.Location = New System.Drawing.Point(11, 15)
        Me.lboxFiles.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lboxFiles.Name = "lboxFiles"
        Me.lboxFiles.Size = New System.Drawing.Size(300, 367)
        Me.lboxFiles.TabIndex = 0
        '
        'btnExportToProject
        '
        Me.btnExportToProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportToProject.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FileExportVMBindingSource, "ExportToProjectText", True))
        Me.btnExportToProject.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.FileExportVMBindingSource, "ExportToProjectEnabled", True))
        Me.btnExportToProject.Location = New System.Drawing.Point(318, 14)
        Me.btnExportToProject.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnExportToProject.Name = "btnExportToProject"
        Me.btnExportToProject.Size = New System.Drawing.Size(88, 27)
        Me.btnExportToProject.TabIndex = 1
        Me.btnExportToProject.Text = "btnExportToProject"
        Me.btnExportToProject.UseVisualStyleBackColor = True
        '
        'FileExportVMBindingSource
        '
        Me.FileExportVMBindingSource.DataSource = GetType(FileExportVM)
        '
        'btnExportToFiles
        '
        Me.btnExportToFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportToFiles.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FileExportVMBindingSource, "ExportToFilesText", True))
        Me.btnExportToFiles.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.FileExportVMBindingSource, "ExportToFilesEnabled", True))
        Me.btnExportToFiles.Location = New System.Drawing.Point(318, 47)
        Me.btnExportToFiles.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnExportToFiles.Name = "btnExportToFiles"
        Me.btnExportToFiles.Size = New System.Drawing.Size(88, 27)
        Me.btnExportToFiles.TabIndex = 2
        Me.btnExportToFiles.Text = "btnExportToFiles"
        Me.btnExportToFiles.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FileExportVMBindingSource, "OkText", True))
        Me.btnOK.Location = New System.Drawing.Point(318, 356)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 27)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'FileExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 396)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnExportToFiles)
        Me.Controls.Add(Me.btnExportToProject)
        Me.Controls.Add(Me.lboxFiles)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.FileExportVMBindingSource, "TitleText", True))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FileExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FileExport"
        CType(Me.FileExportVMBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lboxFiles As System.Windows.Forms.CheckedListBox
    Private WithEvents btnExportToProject As System.Windows.Forms.Button
    Private WithEvents btnExportToFiles As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents FileExportVMBindingSource As System.Windows.Forms.BindingSource
End Class
End Namespace

Namespace Global.ZaldaTix.WinForms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend NotInheritable Class AnalysisTemplatesUI
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Private components As System.ComponentModel.IContainer

        'The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.btnAddFromFile = New System.Windows.Forms.Button()
            Me.btnSaveToFile = New System.Windows.Forms.Button()
            Me.AnalysisTemplatesVMBindingSource = New System.Windows.Forms.BindingSource(Me.components)
            Me.btnReset = New System.Windows.Forms.Button()
            Me.tvTemplates = New System.Windows.Forms.TreeView()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnAddPrevious = New System.Windows.Forms.Button()
            Me.ttController = New System.Windows.Forms.ToolTip(Me.components)
            CType(Me.AnalysisTemplatesVMBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'btnAddFromFile
            '
            Me.btnAddFromFile.Location = New System.Drawing.Point(13, 12)
            Me.btnAddFromFile.Name = "btnAddFromFile"
            Me.btnAddFromFile.Size = New System.Drawing.Size(120, 23)
            Me.btnAddFromFile.TabIndex = 0
            Me.btnAddFromFile.Text = "btnAddFromFile"
            Me.btnAddFromFile.UseVisualStyleBackColor = True
            '
            'btnSaveToFile
            '
            Me.btnSaveToFile.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.AnalysisTemplatesVMBindingSource, "SaveEnabled", True))
            Me.btnSaveToFile.Location = New System.Drawing.Point(265, 12)
            Me.btnSaveToFile.Name = "btnSaveToFile"
            Me.btnSaveToFile.Size = New System.Drawing.Size(120, 23)
            Me.btnSaveToFile.TabIndex = 2
            Me.btnSaveToFile.Text = "btnSaveToFile"
            Me.btnSaveToFile.UseVisualStyleBackColor = True
            '
            'AnalysisTemplatesVMBindingSource
            '
            Me.AnalysisTemplatesVMBindingSource.DataSource = GetType(ZaldaTix.WinForms.AnalysisTemplatesVM)
            '
            'btnReset
            '
            Me.btnReset.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.AnalysisTemplatesVMBindingSource, "ResetEnabled", True))
            Me.btnReset.Location = New System.Drawing.Point(391, 12)
            Me.btnReset.Name = "btnReset"
            Me.btnReset.Size = New System.Drawing.Size(75, 23)
            Me.btnReset.TabIndex = 3
            Me.btnReset.Text = "btnReset"
            Me.btnReset.UseVisualStyleBackColor = True
            '
            'tvTemplates
            '
            Me.tvTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tvTemplates.Location = New System.Drawing.Point(13, 41)
            Me.tvTemplates.Name = "tvTemplates"
            Me.tvTemplates.Size = New System.Drawing.Size(453, 259)
            Me.tvTemplates.TabIndex = 4
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(391, 306)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 5
            Me.btnOK.Text = "btnOK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'btnAddPrevious
            '
            Me.btnAddPrevious.Location = New System.Drawing.Point(139, 12)
            Me.btnAddPrevious.Name = "btnAddPrevious"
            Me.btnAddPrevious.Size = New System.Drawing.Size(120, 23)
            Me.btnAddPrevious.TabIndex = 1
            Me.btnAddPrevious.Text = "btnAddPrevious"
            Me.btnAddPrevious.UseVisualStyleBackColor = True
            '
            'AnalysisTemplatesUI
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(478, 341)
            Me.ControlBox = False
            Me.Controls.Add(Me.btnAddPrevious)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.tvTemplates)
            Me.Controls.Add(Me.btnReset)
            Me.Controls.Add(Me.btnSaveToFile)
            Me.Controls.Add(Me.btnAddFromFile)
            Me.MinimumSize = New System.Drawing.Size(494, 150)
            Me.Name = "AnalysisTemplatesUI"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Analysis Templates"
            CType(Me.AnalysisTemplatesVMBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If components IsNot Nothing Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub
#End Region

        Private WithEvents btnAddFromFile As System.Windows.Forms.Button
        Private WithEvents btnSaveToFile As System.Windows.Forms.Button
        Private WithEvents btnReset As System.Windows.Forms.Button
        Private WithEvents tvTemplates As System.Windows.Forms.TreeView
        Private WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents AnalysisTemplatesVMBindingSource As System.Windows.Forms.BindingSource
        Private WithEvents btnAddPrevious As System.Windows.Forms.Button
        Private WithEvents ttController As System.Windows.Forms.ToolTip

    End Class
End Namespace

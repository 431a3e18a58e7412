Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogWindow
	Inherits DevExpress.XtraEditors.XtraForm

	'Form overrides dispose to clean up the component list.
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

		btnCancel = New DevExpress.XtraEditors.SimpleButton()
		btnOK = New DevExpress.XtraEditors.SimpleButton()
		SuspendLayout()
		' 
		' btnCancel
		' 
		btnCancel.DialogResult = DialogResult.Cancel
		btnCancel.Location = New System.Drawing.Point(407, 340)
		btnCancel.Name = "btnCancel"
		btnCancel.Size = New System.Drawing.Size(75, 23)
		btnCancel.TabIndex = 1
		btnCancel.Text = "Cancel"
		' 
		' btnOK
		' 
		btnOK.Location = New System.Drawing.Point(326, 340)
		btnOK.Name = "btnOK"
		btnOK.Size = New System.Drawing.Size(75, 23)
		btnOK.TabIndex = 0
		btnOK.Text = "OK"
		' 
		' DialogWindow
		' 
		AcceptButton = btnOK
		AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		AutoScaleMode = AutoScaleMode.Font
		CancelButton = btnCancel
		ClientSize = New System.Drawing.Size(494, 375)
		Controls.Add(btnOK)
		Controls.Add(btnCancel)
		DoubleBuffered = True
		MaximizeBox = False
		MinimizeBox = False
		Name = "DialogWindow"
		ShowInTaskbar = False
		StartPosition = FormStartPosition.CenterParent
		Text = "DialogWindow"
		ResumeLayout(False)
	End Sub
	Protected WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
	Protected WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
End Class

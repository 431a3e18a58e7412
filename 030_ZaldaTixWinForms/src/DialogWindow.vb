Imports System.Windows
Imports DevExpress.XtraEditors

Public Class DialogWindow

	''' <summary>
	''' aoOwner must be set, since the dimmer copies its bounds.
	''' </summary>
	Public Overloads Function ShowDialog(aoOwner As Forms.Form) As DialogResult
		Dim loResult As DialogResult
		FormBorderStyle = Forms.FormBorderStyle.FixedDialog

		'Instantiate a dimmer and make the current form its owner
		moDimmer = New DimmerWindow()
		moDimmer.DesktopBounds = aoOwner.DesktopBounds
		moDimmer.Opacity = 0.2 ' 20% dim
		' The dimmer stays above the owner, and the dialog above the dimmer.
		moDimmer.Owner = aoOwner
		moDimmer.Visible = True

		'Show this form modally and make the dimmer its owner
		' - A dimmer must not have a parent and needn't be shown modally
		loResult = MyBase.ShowDialog(moDimmer)

		'Now the popup form is closed, we can dispose the dimmer
		moDimmer.Dispose()

		Return loResult
	End Function
	Private moDimmer As DimmerWindow

	Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
		DialogResult = Windows.Forms.DialogResult.Cancel
		Close()
	End Sub

	''' <summary>
	''' The designer gives btnOK no DialogResult, so this handler sets OK.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As Object, e As System.EventArgs) Handles btnOK.Click
		DialogResult = Windows.Forms.DialogResult.OK
		Close()
	End Sub
End Class

''' <summary>
''' The dark, borderless window that ShowDialog lays over the owner while the dialog is open.
''' </summary>
Friend NotInheritable Class DimmerWindow
	Inherits Forms.Form

	Public Sub New()
		FormBorderStyle = Forms.FormBorderStyle.None
		BackColor = Drawing.Color.Black
		ShowInTaskbar = False
		StartPosition = Forms.FormStartPosition.Manual
	End Sub
End Class

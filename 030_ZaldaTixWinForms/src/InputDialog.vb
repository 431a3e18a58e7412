''' <summary>
''' Shows a modal prompt with the given title, prompt text and a pre-selected default, and returns
''' the trimmed text on OK or an empty string otherwise, so a cancelled dialog and a blank entry
''' look the same to the caller.
''' </summary>
Public Class InputDialog

    Public Sub New()
        Me.InitializeComponent()
        Me.Font = SystemFonts.MessageBoxFont
    End Sub

    Private Property Value() As String
        Get
            Return Me.txtValue.Text.Trim()
        End Get
        Set(value As String)
            Me.txtValue.Text = value.Trim
            Me.txtValue.SelectAll()
            Me.txtValue.Focus()
        End Set
    End Property

    Public Function InputBox(aoOwner As Form, prompt As String, title As String, defaultVal As String) As String

        Me.Text = title
        Me.lblPrompt.Text = prompt
        Me.Value = defaultVal
        If ShowDialog(aoOwner) = DialogResult.OK Then
            Return Me.Value
        End If
        Return ""
    End Function

End Class

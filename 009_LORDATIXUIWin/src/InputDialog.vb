' Shows a modal dialog with a title, a prompt label and a text box. InputBox fills these in, shows
' the dialog over the owner and returns the trimmed text on OK or an empty string otherwise.
Imports System.Windows.Forms
Public Class InputDialog

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Private Property Prompt() As String
        Get
            Return Me.lblPrompt.Text
        End Get
        Set(ByVal value As String)
            Me.lblPrompt.Text = value
        End Set
    End Property

    Private Property Value() As String
        Get
            Return Me.txtValue.Text.Trim
        End Get
        Set(ByVal value As String)
            Me.txtValue.Text = value.Trim
            Me.txtValue.SelectAll()
            Me.txtValue.Focus()
        End Set
    End Property

    Public Function InputBox(ByVal aoOwner As Form, ByVal prompt As String, ByVal title As String, ByVal defaultVal As String) As String
        InputBox = defaultVal

        Me.Text = title
        Me.Prompt = prompt
        ' Setting Value trims the default, selects it and focuses the box, so typing replaces it.
        Me.Value = defaultVal

        ' Pending window messages are processed before the dialog opens modally.
        Application.DoEvents()

        If Me.ShowDialog(aoOwner) = DialogResult.OK Then
            InputBox = Me.Value
        Else
            InputBox = ""
        End If
    End Function

End Class

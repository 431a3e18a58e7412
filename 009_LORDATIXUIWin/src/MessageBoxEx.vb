''' <summary>
''' Shows a dialog with a message, a system icon and buttons added at run time, and it closes with
''' the DialogResult of the button pressed. Set IconType and Message and call AddButton for each
''' choice before showing it. The button list lets every click handler be detached once one fires.
''' </summary>
Public NotInheritable Class MessageBoxEx
  Inherits System.Windows.Forms.Form

  Private miIconType As MessageBoxIcon = MessageBoxIcon.None
  Private moButtons As New List(Of Button)

  Public Property IconType() As MessageBoxIcon
    Get
      Return miIconType
    End Get
    Set(ByVal value As MessageBoxIcon)
      miIconType = value
    End Set
  End Property

  Public Property Message() As String
    Get
      Return lblMessage.Text
    End Get
    Set(ByVal value As String)
      lblMessage.Text = value
    End Set
  End Property

  Private Sub picIcon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picIcon.Paint
    Try
      ' Information, Warning, Hand and Stop share values with Asterisk, Exclamation and Error, so
      ' every icon choice reaches one of these cases.
      Select Case miIconType
        Case MessageBoxIcon.Asterisk
          e.Graphics.DrawIcon(SystemIcons.Asterisk, 0, 0)
        Case MessageBoxIcon.Error
          e.Graphics.DrawIcon(SystemIcons.Error, 0, 0)
        Case MessageBoxIcon.Exclamation
          e.Graphics.DrawIcon(SystemIcons.Exclamation, 0, 0)
        Case MessageBoxIcon.None
          e.Graphics.Clear(BackColor)
        Case MessageBoxIcon.Question
          e.Graphics.DrawIcon(SystemIcons.Question, 0, 0)
      End Select
    Catch ex As Exception

    End Try
  End Sub

  Public Sub AddButton(ByVal asText As String, ByVal aiDialogResult As DialogResult)
    Dim loButton As New Button

    loButton.Text = asText
    loButton.DialogResult = aiDialogResult
    loButton.AutoSize = True
    moButtons.Add(loButton)

    ' A column is added only when the second button arrives; later buttons add none.
    If moButtons.Count = 2 Then
      tblButtons.ColumnCount += 1
    End If

    tblButtons.Controls.Add(loButton)
    AddHandler loButton.Click, AddressOf ButtonClick
    ' Widening the form to the table's right edge plus 72 raises Resize, which recenters the
    ' table.
    Width = tblButtons.Left + tblButtons.Width + 72
  End Sub

  Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    For Each loButton As Button In moButtons
      ' With all handlers gone, further clicks do nothing while the form closes.
      RemoveHandler loButton.Click, AddressOf ButtonClick
    Next

    DialogResult = DirectCast(sender, Button).DialogResult
    Close()
    Application.DoEvents()
  End Sub

  Public Sub New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Set the font
    Font = SystemFonts.MessageBoxFont

    'Set the border style
    FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
  End Sub

  Private Sub MessageBoxEx_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
    ' Centers the button table, so a 300-wide form and a 120-wide table give Left 90.
    tblButtons.Left = (Width - tblButtons.Width) \ 2
  End Sub

End Class

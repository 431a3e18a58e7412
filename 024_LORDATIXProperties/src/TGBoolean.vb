''' <summary>
''' Holds a Boolean property value, raises the change notification only when a different value is
''' set, and displays the value as Yes or No rather than True or False.
''' </summary>
Public NotInheritable Class TGBoolean
  Inherits IProperty

  Dim mbValue As Boolean

  Private Sub New()
  End Sub

  Public Sub New(ByVal aiID As Integer, ByVal asName As String)
    ID = aiID
    Name = asName
    DataType = eDataType.DTBoolean
    moReady.Push(True)
  End Sub

  Public Overloads Function GetValue() As Boolean
    Return mbValue
  End Function

  Public Overloads Sub SetValue(ByVal Value As Boolean)
    If mbValue <> Value Then
      mbValue = Value
      Me.OnValueChanged()
    End If
  End Sub

  Public Overloads Function ToString() As String
    If mbValue Then
      Return "Yes"
    Else
      Return "No"
    End If

  End Function
End Class

' Holds a single Byte property value, raising the change notification only when a different value
' is set, and formats it with the invariant culture so its text does not vary with the user's
' locale.
Imports System.Globalization
Public Class TGByte
  Inherits IProperty

  Protected miValue As Byte

  Protected Sub New()
  End Sub

  Protected Friend Sub New(ByVal aiID As Integer, ByVal asName As String)
    ID = aiID
    Name = asName
    DataType = eDataType.DTByte
    moReady.Push(True)
  End Sub

  Public Overloads Function GetValue() As Byte
    Return miValue
  End Function

  Public Overloads Sub SetValue(ByVal Value As Byte)
    If miValue <> Value Then
      miValue = Value
      Me.OnValueChanged()
    End If
  End Sub

  Public Overrides Function ToString() As String
    Return miValue.ToString("0", CultureInfo.InvariantCulture)
  End Function
End Class

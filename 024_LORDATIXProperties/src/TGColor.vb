''' <summary>
''' Holds a System.Drawing.Color property value, built from an ID alone, an ID with a name, or an ID
''' with an initial color, and raises the change notification only when a different color is set.
''' </summary>
Public NotInheritable Class TGColor
  Inherits IProperty

  Private moValue As Drawing.Color

  Public Sub New(ByVal aiID As Integer)
    ID = aiID
    DataType = eDataType.DTColor
    moReady.Push(True)
  End Sub

  Public Sub New(ByVal aiID As Integer, ByVal asName As String)
    ID = aiID
    Name = asName
    DataType = eDataType.DTColor
    moReady.Push(True)
  End Sub

  Public Sub New(ByVal aiID As Integer, ByVal aoColor As System.Drawing.Color)
    ID = aiID
    DataType = eDataType.DTColor
    moValue = aoColor
    moReady.Push(True)
  End Sub

  Public Overloads Function GetValue() As System.Drawing.Color
    Return moValue
  End Function

  Public Overloads Sub SetValue(ByVal Value As System.Drawing.Color)
    ' Color equality also compares the name, so a named color and an unnamed color with the same
    ' ARGB differ here.
    If moValue <> Value Then
      moValue = Value
      OnValueChanged()
    End If
  End Sub

  Public Overloads Function ToString() As String
    Return moValue.ToString()
  End Function
End Class

''' <summary>
''' Names the profile channels, and ProfileLocation stores one of them as the integer property keyed
''' "ProfileLocation". It raises the change notification on each SetValue and turns each value into
''' display text.
''' </summary>
Public Enum eChannelType
  Undefined
  Left
  Right
  Center
End Enum

Public NotInheritable Class ProfileLocation
  Inherits LORDATIX.Properties.TGInt32

  Public Sub New(ByVal aiID As Integer)
    MyBase.New(aiID, "ProfileLocation")
  End Sub

  Public Function GetValue() As eChannelType
    Return miValue
  End Function

  Public Sub SetValue(Value As eChannelType)
    miValue = Value
    Call MyBase.OnValueChanged()
  End Sub

  Public Overloads Overrides Function ToString() As String
    Return ToString(Me.GetValue)
  End Function

  ''' <summary>
  ''' Undefined and any unlisted value give an empty string.
  ''' </summary>
  Public Overloads Shared Function ToString(Value As eChannelType) As String
    Select Case Value
      Case eChannelType.Center : Return "Center"
      Case eChannelType.Left : Return "Left"
      Case eChannelType.Right : Return "Right"
      Case Else : Return ""
    End Select
  End Function
End Class

''' <summary>
''' Defines section kinds, and SectionType stores one of them as an integer property keyed "Type".
''' It starts as Generic, raises the change notification on each SetValue and shows Ignore as
''' "Leave-out".
''' </summary>
Public Enum eSectionType
  ''' <summary>
  ''' The values skip 1, so a stored 1 matches no member and displays as an empty string.
  ''' </summary>
  Undefined = 0
  Generic = 2
  Full = 3
  Ignore = 4
End Enum

Public NotInheritable Class SectionType
  Inherits LORDATIX.Properties.TGInt32

  Public Sub New(ByVal aiID As Integer)
    MyBase.New(aiID, "Type")
    ' New sections start as Generic, and no change notification is raised here.
    miValue = eSectionType.Generic
  End Sub

  Public Function GetValue() As eSectionType
    Return CType(miValue, eSectionType)
  End Function

  Public Sub SetValue(Value As eSectionType)
    miValue = Value
    Call MyBase.OnValueChanged()
  End Sub

  Public Overloads Overrides Function ToString() As String
    Return ToString(Me.GetValue)
  End Function

  Public Overloads Shared Function ToString(Value As eSectionType) As String
    Select Case Value
      Case eSectionType.Generic : Return "Generic"
      Case eSectionType.Ignore : Return "Leave-out"
      Case eSectionType.Full : Return "Full"
      Case Else : Return ""
    End Select
  End Function
End Class

' Lets event markers keep their eEventType in the base integer property named "Type", converting
' on each get and set.
Imports System.Runtime.CompilerServices

Public Enum eEventType
    None
    Generic
    SectionStart
    SectionStop
    IgnoreStart
    IgnoreStop
    LeadIn
    LeadOut
End Enum

Public NotInheritable Class EventMarkerType
  Inherits LORDATIX.Properties.TGInt32

  Public Sub New(ByVal aiID As Integer)
    MyBase.New(aiID, "Type")
  End Sub

  Public Function GetValue() As eEventType
    Return CType(miValue, eEventType)
  End Function

  ''' <summary>
  ''' Stores the value without calling OnValueChanged.
  ''' </summary>
  Public Sub SetValue(Value As eEventType)
    miValue = Value
  End Sub
End Class

' Stores a grinder type as an enum in an Int32 property and maps each defined type to a localized
' display name.
Imports LORDATIX.Properties

Imports Res = ZaldaTix.Languages.Strings

Namespace Analyses.Grinding
  Public NotInheritable Class GrinderType : Inherits TGInt32

#Region "Enums"
    Public Enum eGrinderType
      Undefined
      Custom
      Wheelbase18Foot
      Wheelbase25Foot
    End Enum
#End Region

#Region "Constructor"
    Public Sub New(ByVal aiID As Integer)
      MyBase.ID = aiID
      MyBase.DataType = eDataType.DTInheritedInt32
      moReady.Push(True)
    End Sub
#End Region

#Region "Methods"
    Public Function GetValue() As eGrinderType
      Return miValue
    End Function
    Public Sub SetValue(ByVal Value As eGrinderType)
      miValue = Value
    End Sub

    Public Shadows Function ToString() As String
      Return ToString(GetValue)
    End Function
    ''' <summary>
    ''' Shadows the base ToString. Undefined, or any value outside the listed cases, leaves the
    ''' Select without a Return, so Nothing comes back.
    ''' </summary>
    Public Shared Shadows Function ToString(ByVal Value As eGrinderType) As String
      Select Case Value
        Case eGrinderType.Custom : Return Res.GrinderCustom
        Case eGrinderType.Wheelbase18Foot : Return Res.Grinder18Foot
        Case eGrinderType.Wheelbase25Foot : Return Res.Grinder25Foot
      End Select
    End Function
#End Region
  End Class
End Namespace

' Stores a grinding direction, single or paired, as an enum in an Int32 property and gives each
' direction a localized display name.
Imports LORDATIX.Properties

Imports Res = ZaldaTix.Common.My.Resources.Strings

Namespace Analyses.Grinding
  Public NotInheritable Class GrindingDirection : Inherits TGInt32

#Region "Constructors"
    Public Sub New(ByVal aiID As Integer)
      MyBase.New(aiID, String.Empty)
      MyBase.DataType = eDataType.Int32E
      moReady.Push(True)
    End Sub

    ''' <summary>
    ''' Sets the starting direction directly instead of leaving miValue at its default.
    ''' </summary>
    Public Sub New(ByVal aiID As Integer, ByVal aiDirection As eGrindingDirection)
      MyBase.New(aiID, String.Empty)
      MyBase.DataType = eDataType.Int32E
      miValue = aiDirection
    End Sub
#End Region

#Region "Enums"
    Public Enum eGrindingDirection
      Undefined
      Forward
      Reverse
      ForwardForward
      ReverseReverse
      ForwardReverse
      ReverseForward
    End Enum
#End Region

#Region "Methods"
    Public Function GetValue() As GrindingDirection.eGrindingDirection
      Return miValue
    End Function
    Public Sub SetValue(ByVal Value As GrindingDirection.eGrindingDirection)
      miValue = Value
    End Sub

    ''' <summary>
    ''' Shadows the base ToString with a localized name for each defined direction. Undefined, or
    ''' any unlisted value, falls through the Select and returns Nothing.
    ''' </summary>
    Public Shadows Function ToString() As String
      Select Case miValue
        Case eGrindingDirection.Forward : Return Res.Forward
        Case eGrindingDirection.ForwardForward : Return Res.ForwardForward
        Case eGrindingDirection.ForwardReverse : Return Res.ForwardReverse
        Case eGrindingDirection.Reverse : Return Res.Reverse
        Case eGrindingDirection.ReverseForward : Return Res.ReverseForward
        Case eGrindingDirection.ReverseReverse : Return Res.ReverseReverse
      End Select
    End Function
#End Region
  End Class
End Namespace

' Integer-backed property that stores one eViewType choice in the inherited miValue, read and
' written through GetValue and SetValue. ToString turns the current value into a localized
' caption.
Imports LORDATIX.Properties

Namespace Analyses.APS
Public NotInheritable Class ViewType
    Inherits TGInt32

    Public Sub New(aiID As Int32)
        MyBase.New()

        ID = aiID
        DataType = eDataType.DTInheritedInt32

        moReady.Push(True)
    End Sub

#Region "Enumerations"

    Public Enum eViewType
        Undefined = 0
        Inputs = 1
        Correlation = 2
        Elevation = 3
        Slope = 4
    End Enum

#End Region 'Enumerations

#Region "Public Methods"

    Public Function GetValue() As eViewType
        ' The cast does no range check. A stored integer outside 0 to 4 comes back as an unnamed
        ' eViewType, and ToString then returns an empty string for it.
        Return CType(miValue, eViewType)
    End Function

    Public Sub SetValue(Value As eViewType)
        miValue = Value
    End Sub

    Public Overloads Overrides Function ToString() As String
        Return ViewType.ToString(GetValue)
    End Function

    Public Overloads Shared Function ToString(Value As eViewType) As String
        Select Case Value
            Case eViewType.Inputs : Return ZaldaTix.Languages.Strings.Inputs
            Case eViewType.Correlation : Return ZaldaTix.Languages.Strings.Correlation
            Case eViewType.Elevation : Return ZaldaTix.Languages.Strings.Elevation
            Case eViewType.Slope : Return ZaldaTix.Languages.Strings.Slope
            ' Undefined and any unnamed value both map to an empty string.
            Case Else : Return ""
        End Select
    End Function

#End Region 'Public Methods


End Class
End Namespace

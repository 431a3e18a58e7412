''' <summary>
''' Static helper that turns an eContinuousType into a localized label. LongContinuous and
''' ShortContinuous map to resource strings, Undefined maps to an empty string, and any other value
''' falls through to Nothing. The private constructor prevents instances.
''' </summary>
Public NotInheritable Class ContinuousType
    Private Sub New()
        'there should not be any instances of this class
    End Sub

    Public Shared Overloads Function ToString(ByVal Value As eContinuousType) As String
        Select Case Value
            Case eContinuousType.LongContinuous
                Return My.Resources.Strings.LongContinuous
            Case eContinuousType.ShortContinuous
                Return My.Resources.Strings.ShortContinuous
            Case eContinuousType.Undefined
                Return String.Empty
        End Select
    End Function

End Class

''' <summary>
''' Holds one eSurfaceType value with get and set methods and renders surface types as text. The
''' instance ToString delegates to the shared overload, and that overload maps each member to a
''' Resources.Strings entry.
''' </summary>
Public NotInheritable Class SurfaceType

#Region "Declarations: Local"
    Dim miValue As eSurfaceType
#End Region

#Region "Constructor: Standard"
    Sub New(ByVal aiID As eSurfaceType)
        miValue = aiID
    End Sub
#End Region

#Region "Methods: Public - Standard Get/Set"
    Function GetValue() As eSurfaceType
        Return miValue
    End Function

    Sub SetValue(ByVal Value As eSurfaceType)
        miValue = Value
    End Sub

    Public Overrides Function ToString() As String
        Return SurfaceType.ToString(GetValue)
    End Function

    Public Overloads Shared Function ToString(ByVal aiType As eSurfaceType) As String
        Select Case aiType
            Case eSurfaceType.Asphalt
                Return Resources.Strings.SurfaceTypeAsphalt
            Case eSurfaceType.Concrete
                Return Resources.Strings.SurfaceTypeConcrete
            Case eSurfaceType.Undefined
                Return Resources.Strings.Undefined
            Case eSurfaceType.Unpaved
                Return Resources.Strings.SurfaceTypeUnpaved
            ' Any value not listed above returns an empty string rather than raising an error.
            Case Else
                Return ""
        End Select
    End Function

#End Region

End Class

''' <summary>
''' Holds one eProfilerType value with get and set methods and renders profiler types as text. The
''' instance ToString delegates to the shared overload, so both give the same result for the same
''' value. Undefined maps to the general Undefined resource string.
''' </summary>
Public NotInheritable Class ProfilerType

#Region "Declarations: Local"
    Dim miValue As eProfilerType
#End Region

#Region "Constructor: Standard"
    Sub New(ByVal aiID As eProfilerType)
        miValue = aiID
    End Sub
#End Region

#Region "Methods: Public - Standard Get/Set"
    Function GetValue() As eProfilerType
        Return miValue
    End Function

    Sub SetValue(ByVal Value As eProfilerType)
        miValue = Value
    End Sub

    Public Overrides Function ToString() As String
        Return ProfilerType.ToString(GetValue)
    End Function

    Public Overloads Shared Function ToString(ByVal aiType As eProfilerType) As String
        Select Case aiType
            Case eProfilerType.HighSpeed
                Return Resources.Strings.ProfilerTypeHighSpeed
            Case eProfilerType.LightWeight
                Return Resources.Strings.ProfilerTypeLightWeight
            Case eProfilerType.Manual
                Return Resources.Strings.ProfilerTypeManual
            Case eProfilerType.Undefined
                Return Resources.Strings.Undefined
            Case eProfilerType.RealTime
                Return Resources.Strings.ProfilerTypeRealTime
            ' Values with no case here return an empty string, so callers see blank text rather
            ' than an error.
            Case Else
                Return ""
        End Select
    End Function

#End Region

End Class

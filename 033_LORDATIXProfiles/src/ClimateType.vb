''' <summary>
''' Wraps a single eClimateType in a mutable holder and turns climate values into display text. The
''' instance ToString passes the held value to the shared overload, so both give the same text for
''' the same value. The shared overload maps each known member to its Resources.Strings entry, and
''' Undefined uses the general Undefined string that the other type wrappers also return.
''' </summary>
Public NotInheritable Class ClimateType

#Region "Declarations: Local"
    Dim miValue As eClimateType
#End Region

#Region "Constructor: Standard"
    Sub New(ByVal aiID As eClimateType)
        miValue = aiID
    End Sub
#End Region

#Region "Methods: Public - Standard Get/Set"
    Function GetValue() As eClimateType
        Return miValue
    End Function

    Sub SetValue(ByVal Value As eClimateType)
        miValue = Value
    End Sub

    Public Overrides Function ToString() As String
        Return ClimateType.ToString(GetValue)
    End Function

    Public Overloads Shared Function ToString(ByVal aiType As eClimateType) As String
        Select Case aiType
            Case eClimateType.HazeOrFog
                Return Resources.Strings.ClimateTypeHazy
            Case eClimateType.HeavyRain
                Return Resources.Strings.ClimateTypeHeavyRain
            Case eClimateType.LightRainOrSnow
                Return Resources.Strings.ClimateTypeLightRain
            Case eClimateType.ModerateRain
                Return Resources.Strings.ClimateTypeModerateRain
            Case eClimateType.MostlyCloudy
                Return Resources.Strings.ClimateTypeMostlyCloudy
            Case eClimateType.Overcast
                Return Resources.Strings.ClimateTypeOvercast
            Case eClimateType.PartlyCloudy
                Return Resources.Strings.ClimateTypePartlyCloudy
            Case eClimateType.Sunny
                Return Resources.Strings.ClimateTypeSunny
            Case eClimateType.Undefined
                Return Resources.Strings.Undefined
            ' Any value outside the listed members, such as an integer cast to eClimateType,
            ' yields an empty string instead of an exception.
            Case Else
                Return ""
        End Select
    End Function

#End Region

End Class

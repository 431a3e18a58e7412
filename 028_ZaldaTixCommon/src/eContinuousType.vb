''' <summary>
''' Classifies continuous items as short or long, with Undefined as the zero default.
''' </summary>
Public Enum eContinuousType
    Undefined
    ShortContinuous
    LongContinuous
End Enum

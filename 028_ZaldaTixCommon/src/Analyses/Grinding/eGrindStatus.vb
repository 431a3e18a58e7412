Namespace Analyses.Grinding
''' <summary>
''' Members take values from 0 in declaration order, so Undefined is 0 and the default. Reordering
''' them changes their numbers.
''' </summary>
Public Enum eGrindStatus As Integer
    ''' <summary>
    ''' Initial value.  No template associated with the file.
    ''' </summary>
    Undefined

    ''' <summary>
    ''' Template over entire range is not satisfied.
    ''' </summary>
    None

    ''' <summary>
    ''' Template is not satisfied anywhere in range (fewer than 4 positives).
    ''' </summary>
    UnderLimit

    ''' <summary>
    ''' Template is satisfied within range (4 or more consecutive positives).
    ''' </summary>
    OverLimit
End Enum
End Namespace

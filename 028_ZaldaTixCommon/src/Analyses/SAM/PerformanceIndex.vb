' Defines two enumerations, each starting with Undefined, that classify SAM result types and
' result item numbers.
Option Explicit On
Option Strict On


Namespace Analyses.SAM
Public Enum eSAMResultType
    Undefined
    FixedInterval
    ContinuousShort
    ContinuousLong
    FilteredProfile
    RollingStraightedge
    Profilograph
End Enum

Public Enum eSAMResultItemNumber
    Undefined
    Item1
    Item2
End Enum

End Namespace

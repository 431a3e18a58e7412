' Holds lower and upper bounds for depth, length and width, as plain public Single fields.
Namespace Analyses.PG
Friend Structure FortranDefectTemplate

    Public lower_depth As Single
    Public lower_length As Single
    Public upper_depth As Single
    Public upper_length As Single
    Public lower_width As Single
    Public upper_width As Single

End Structure
End Namespace

' Holds one lot's statistics: identifiers, chain, a count, start and end stations, mean, standard
' deviation and cv value.
Namespace Analyses.PG
Friend Structure FortranLotStat
    Public tel_id As Integer
    Public chain As Integer
    Public count As Single
    Public begin_station As Single
    Public end_station As Single
    Public mean_value As Single
    Public std_dev As Single
    Public cv_value As Single
End Structure
End Namespace

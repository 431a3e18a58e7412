' Holds one defect record: identifiers, chain, start and end stations, average and peak values,
' central location and defect type.
Namespace Analyses.PG
Friend Structure FortranDefectStat
    Public tel_id As Integer
    Public chain As Integer
    Public begin_station As Single
    Public end_station As Single
    Public average_value As Single
    Public peak_value As Single
    Public central_location As Single
    Public dtype As PG.DefectType.ePGDefectType
End Structure
End Namespace

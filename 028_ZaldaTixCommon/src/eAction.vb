''' <summary>
''' Lists user actions with fixed, non-contiguous integer codes, so members are not a sequential
''' range.
''' </summary>
Public Enum eAction
    None = 0
    Home = 1
    Open = 13
    SaveAs = 15
    SelectLeft = 28
    SelectCenter = 29
    SelectRight = 30
    SelectAll = 31
    ClearSelection = 32
    ChangeUnits = 33

    AnalysisListItem = 40

    Analyze = 64

End Enum

''' <summary>
''' Groups filter settings: a wavelength filter flag, yes/no markers for wavelength and high-speed
''' filtering, a count, spacing, and low and high cut-offs.
''' </summary>
Friend Structure FortranFilterInputs
    Public wavelength_filter_flag As Integer
    Public wavelength_filtering_applied As eLORDATIXYesNo
    Public high_speed_filtering_applied As eLORDATIXYesNo
    Public count As Integer
    Public spacing As Single
    Public low_cut_off As Single
    Public high_cut_off As Single
End Structure

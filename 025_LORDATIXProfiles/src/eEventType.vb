' Event marker kinds, with sections and ignored spans as start/stop pairs.
Imports LORDATIX.Common

Public Enum eEventType
    None = 0
    Generic = 1
    SectionStart = 2
    SectionStop = 3
    IgnoreStart = 4
    IgnoreStop = 5
    LeadIn = 6
    LeadOut = 7
End Enum

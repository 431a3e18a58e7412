Imports LORDATIX.Common

''' <summary>
''' Identifies the type of profiler used to capture the data.
''' </summary>
Public Enum eProfilerType
    ''' <summary>
    ''' Undefined is 0, so an unassigned profiler type reads as Undefined.
    ''' </summary>
    Undefined = 0
    HighSpeed = 1
    LightWeight = 2
    Manual = 3
    RealTime = 4
End Enum

''' <summary>
''' Relates the direction
''' </summary>
Public Enum eDirectionOfTravel
    Undefined = 0
    Forward = 1
    Reverse = 2
End Enum

''' <summary>
''' Identifies whether or not the data represents the current, left, right or center channel.  Note that some profiles may represent data for multiple channels however, the data being displayed is only for one of those channels.
''' </summary>
Public Enum eChannelType
    ''' <summary>
    ''' Numbers differ from eImportColumnType (Left 3, Center 4, Right 5), so converting between
    ''' them needs an explicit mapping.
    ''' </summary>
    Undefined = 0
    Left = 1
    Right = 2
    Center = 3
End Enum

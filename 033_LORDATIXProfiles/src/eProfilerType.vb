''' <summary>
''' Kinds of profiler, with Undefined as the zero default value.
''' </summary>
Public Enum eProfilerType
  Undefined
  HighSpeed
  LightWeight
  Manual
  RealTime
End Enum

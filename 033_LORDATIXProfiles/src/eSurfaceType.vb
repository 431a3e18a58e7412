''' <summary>
''' Road surface materials, with Undefined as the zero default value.
''' </summary>
Public Enum eSurfaceType
  Undefined
  Concrete
  Asphalt
  Unpaved
End Enum

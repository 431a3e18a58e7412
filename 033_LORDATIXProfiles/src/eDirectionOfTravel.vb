''' <summary>
''' Direction of travel, forward or reverse, with Undefined as zero.
''' </summary>
Public Enum eDirectionOfTravel
  Undefined
  Forward
  Reverse
End Enum

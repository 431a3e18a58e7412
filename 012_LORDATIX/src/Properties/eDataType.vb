' Names the type tags for property values, from scalars and their arrays to inherited and color
' forms, with Undefined at 0 so an unset tag reads as undefined.
Namespace Properties
  Public Enum eDataType
    Undefined = 0
    DTByte = 1
    DTByteArray = 2
    DTInt32 = 3
    DTInt32Array = 4
    DTSingle = 5
    DTSingleArray = 6
    DTDouble = 7
    DTDoubleArray = 8
    DTString = 9
    DTStringArray = 10
    DTDateTime = 11
    DTDateTimeArray = 12
    DTBoolean = 13
    ''' <summary>
    ''' No member has the value 14, so a tag of 14 converts to an unnamed value.
    ''' </summary>
    DTInheritedInt32 = 15
    DTInheritedByte = 16
    DTColor = 17
    DTInheritedInt32Array = 18
    DTInheritedByteArray = 19
    DTColorArray = 20
  End Enum
End Namespace

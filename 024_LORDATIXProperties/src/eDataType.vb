''' <summary>
'''     Specifies the type of data that a property will contain, and the TGBasicProperty type that will be created when
'''     using TGPropertyOperations.CreateProperty.
''' </summary>
''' <remarks>
'''     When adding new DataTypes here, you must also update the TGPropertyInspector type converters and editors, as well
'''     as the TGPropertyOperations.CreateProperty function.
''' </remarks>
Public Enum eDataType
    ''' <summary>
    ''' No data stored in property
    ''' </summary>
    Undefined = 0
    ''' <summary>
    ''' DTByte = TGByte
    ''' </summary>
    DTByte = 1
    ''' <summary>
    ''' DTByteArray = TGByteArray
    ''' </summary>
    DTByteArray = 2
    ''' <summary>
    ''' DTInt32 = TGInt32
    ''' </summary>
    DTInt32 = 3
    ''' <summary>
    ''' DTInt32Array = TGInt32Array
    ''' </summary>
    DTInt32Array = 4
    ''' <summary>
    ''' DTSingle = TGSingle
    ''' </summary>
    DTSingle = 5
    ''' <summary>
    ''' DTSingleArray = TGSingleArray
    ''' </summary>
    DTSingleArray = 6
    ''' <summary>
    ''' DTDouble = TGDouble
    ''' </summary>
    DTDouble = 7
    ''' <summary>
    ''' DTDoubleArray = TGDoubleArray
    ''' </summary>
    DTDoubleArray = 8
    ''' <summary>
    ''' DTString = TGString
    ''' </summary>
    DTString = 9
    ''' <summary>
    ''' DTStringArray = TGStringArray
    ''' </summary>
    DTStringArray = 10
    ''' <summary>
    ''' DTDateTime = TGDateTime
    ''' </summary>
    DTDateTime = 11
    ''' <summary>
    ''' DTDateTimeArray = TGDateTimeArray
    ''' </summary>
    DTDateTimeArray = 12
    ''' <summary>
    ''' DTBoolean = TGBoolean
    ''' </summary>
    DTBoolean = 13

    ''' <summary>
    ''' Inherited Int32 Property
    ''' </summary>
    DTInheritedInt32 = 15
    ''' <summary>
    ''' Inherited Byte Property
    ''' </summary>
    DTInheritedByte = 16

    ''' <summary>
    ''' Color Property
    ''' </summary>
    DTColor = 17
    ''' <summary>
    ''' Inherited Int32 Array Property
    ''' </summary>
    DTInheritedInt32Array = 18
    ''' <summary>
    ''' Each member's integer value is what XMLWriter stores in the DataType attribute. Once
    ''' data has been saved, existing numbers must not be changed or reused. The value 14 is not
    ''' assigned.
    ''' </summary>
    DTInheritedByteArray = 19
    ''' <summary>
    ''' New members take the next free number. For a member with no matching Case in both
    ''' XMLWriter.Write overloads, only the Property element and its attributes are produced.
    ''' </summary>
    DTColorArray = 20
End Enum

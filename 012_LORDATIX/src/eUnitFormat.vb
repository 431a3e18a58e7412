''' <summary>
''' Values are implicit and run from 0 to 6, with Undefined at index 0. Inserting a member here
''' shifts every later index into SMUnitFormatStr.
''' </summary>
Public Enum eUnitFormat
    'WARNING - UnitFormatSet expects the order of these enums to be the same as the order of SMUnitFormatStr
    Undefined
    ShortNameNone
    ShortNameParantheses
    ShortNameSpaceAndParantheses
    LongNameNone
    LongNameParantheses
    LongNameSpaceAndParantheses
    'NOTE - THIS ENUM AND the order of SMUnitFormatStr SHOULD HAVE THE SAME ITEM ORDER ALWAYS
    'SO THAT AN INDEX CAN BE USED FREELY. TO ADD OR REMOVE ITEMS, CHANGE BOTH OF THEM.
End Enum

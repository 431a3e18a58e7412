''' <summary>
''' A three-state yes/no flag whose zero default, Undefined, marks neither answer.
''' </summary>
Public Enum eLORDATIXYesNo
    Undefined
    eLORDATIXYes
    eLORDATIXNo
End Enum

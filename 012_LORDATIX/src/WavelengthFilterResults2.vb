' Holds the same result fields as WavelengthFilterResult, stored in the property collection
' inherited from TGClass and filled by the RunFilter overload that takes this type. Entries are
' added by ID with empty names, so the accessors can find them only by ID. CroppedValues starts in
' meters, and RunFilter resets it to meters, or meter per meter for IRI, on each filtered run.
Option Strict On
Public NotInheritable Class WavelengthFilterResults2
    Inherits TGClass

    Private Enum eProperty As Integer
        CroppedValues = 1
        UncroppedStartIndex = 3
        UncroppedStopIndex = 4
    End Enum

    Public ReadOnly Property CroppedValues As Properties.TGSingleArray
        Get
            Return CType(Properties(eProperty.CroppedValues), Properties.TGSingleArray)
        End Get
    End Property
    Public ReadOnly Property UncroppedStartIndex As Properties.TGInt32
        Get
            Return CType(Properties(eProperty.UncroppedStartIndex), Properties.TGInt32)
        End Get
    End Property
    Public ReadOnly Property UncroppedStopIndex As Properties.TGInt32
        Get
            Return CType(Properties(CInt(eProperty.UncroppedStopIndex)), Properties.TGInt32)
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        ' Inside this class, Properties means the inherited member, so the namespace has to be
        ' written as LORDATIX.Properties to reach eDataType.
        Properties.Add(CInt(eProperty.CroppedValues), "", LORDATIX.Properties.eDataType.DTSingleArray)
        Properties.Add(CInt(eProperty.UncroppedStartIndex), "", LORDATIX.Properties.eDataType.DTInt32)
        Properties.Add(CInt(eProperty.UncroppedStopIndex), "", LORDATIX.Properties.eDataType.DTInt32)
        CroppedValues.InitializeUnits(eUnit.Meters)
    End Sub
End Class

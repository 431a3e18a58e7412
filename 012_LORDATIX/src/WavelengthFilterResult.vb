' Receives one run's output from WavelengthFilter.RunFilter: the cropped values plus the start and
' stop indices of that crop within the full-length output. Each is kept in a private
' PropertyCollection. The literal IDs 1, 3 and 4 given to Add must equal the eProperty values the
' accessors look up. CroppedValues starts in meters, and RunFilter sets its unit again on each
' filtered run.
Option Strict On
Public NotInheritable Class WavelengthFilterResult
    Private Enum eProperty As Integer
        CroppedValues = 1
        UncroppedStartIndex = 3
        UncroppedStopIndex = 4
    End Enum

    Private moProperties As Properties.PropertyCollection

    ''' <summary>
    ''' Default indexer; Me(id) in CroppedValues reaches the same lookup as this(id).
    ''' </summary>
    Private Default ReadOnly Property this(aiID As eProperty) As Properties.IProperty
        Get
            Return moProperties(aiID)
        End Get
    End Property

    Public ReadOnly Property CroppedValues As Properties.TGSingleArray
        Get
            Return CType(Me(eProperty.CroppedValues), Properties.TGSingleArray)
        End Get
    End Property
    Public ReadOnly Property UncroppedStartIndex As Properties.TGInt32
        Get
            Return CType(this(eProperty.UncroppedStartIndex), Properties.TGInt32)
        End Get
    End Property
    Public ReadOnly Property UncroppedStopIndex As Properties.TGInt32
        Get
            Return CType(this(eProperty.UncroppedStopIndex), Properties.TGInt32)
        End Get
    End Property
    Public Sub New()
        MyBase.New()

        moProperties = New Properties.PropertyCollection
        moProperties.Add(1, "", Properties.eDataType.DTSingleArray)
        moProperties.Add(3, "", Properties.eDataType.DTInt32)
        moProperties.Add(4, "", Properties.eDataType.DTInt32)
        CroppedValues.InitializeUnits(eUnit.Meters)
    End Sub
End Class

' Holds one profile's values as typed property objects registered in a shared PropertyCollection,
' and turns that collection's ValueChanged notifications into three coarser events that carry the
' profile's Key: NameChanged, TypeChanged, or DataChanged for the measured values. The constructor
' builds each property with an eProperty ID and a display name before adding it. FindElevation
' reads the elevation array and interpolates linearly between neighbouring samples when the index
' is fractional.
Imports LORDATIX.Properties

''' <summary>Represents a single tear profile read from a C file.</summary>
Public NotInheritable Class Profile
#Region "Events"

#Region "DataChanged"
    Friend Event DataChanged(ByVal asKey As String)
#End Region

#Region "NameChanged"
    Friend Event NameChanged(ByVal asKey As String)
#End Region

#Region "TypeChanged"
    Friend Event TypeChanged(ByVal asKey As String)
#End Region

#End Region

#Region "Constituent Types"
    ''' <summary>
    ''' IDs handed to each property object in the constructor; the ValueChanged handler casts the
    ''' incoming integer back to this enum, so both must stay in step.
    ''' </summary>
    Private Enum eProperty As Integer
        Name = 1
        Type = 2
        Location = 3
        Elevation = 4
        Offset = 5
        Gain = 6
    End Enum
#End Region

#Region "Private Members"
    ''' <summary>
    ''' WithEvents lets moProperties_ValueChanged handle ValueChanged for the properties added to
    ''' it; Joints is never added, so joint changes raise none of this class's events.
    ''' </summary>
    Private WithEvents moProperties As PropertyCollection
#End Region

#Region "Public Properties"

#Region "Key"
    ''' <summary>
    ''' Read-only auto-property; only the constructors write it, through its backing field _Key.
    ''' </summary>
    Public ReadOnly Property Key As String

#End Region

#Region "Name"
    Private _Name As TGString
    Public ReadOnly Property Name() As TGString
        Get
            Return _Name
        End Get
    End Property
#End Region

#Region "Type"
    Private _Type As TGInt32
    Public ReadOnly Property Type() As TGInt32
        Get
            Return _Type
        End Get
    End Property
#End Region

#Region "Location"
    Private _Location As TGSingle
    Public ReadOnly Property Location As TGSingle
        Get
            Return _Location
        End Get
    End Property
#End Region

#Region "Elevation"
    Private _Elevation As TGSingleArray
    Public ReadOnly Property Elevation As TGSingleArray
        Get
            Return _Elevation
        End Get
    End Property
#End Region

#Region "Gain"
    Private _Gain As TGSingle
    Public ReadOnly Property Gain As TGSingle
        Get
            Return _Gain
        End Get
    End Property
#End Region

#Region "Offset"
    Private _Offset As TGSingle
    Public ReadOnly Property Offset As TGSingle
        Get
            Return _Offset
        End Get
    End Property
#End Region

#Region "Joints"
    Private _Joints As JointCollection
    Public ReadOnly Property Joints As JointCollection
        Get
            Return _Joints
        End Get
    End Property
#End Region

#End Region

#Region "Property Value Events"
    ''' <summary>
    ''' Routes by property ID: Elevation, Gain, Location and Offset raise DataChanged, Name raises
    ''' NameChanged and Type raises TypeChanged, so a listener can react to one kind of change. Any
    ''' other ID is ignored.
    ''' </summary>
    Private Sub moProperties_ValueChanged(ByVal aiID As Integer) Handles moProperties.ValueChanged
        Select Case CType(aiID, eProperty)
            Case eProperty.Elevation,
                     eProperty.Gain,
                     eProperty.Location,
                     eProperty.Offset
                RaiseEvent DataChanged(Key)
            Case eProperty.Name
                RaiseEvent NameChanged(Key)
            Case eProperty.Type
                RaiseEvent TypeChanged(Key)
        End Select
    End Sub
#End Region

#Region "Constructors"
    ''' <summary>Creates a new tear profile object with default values.</summary>
    Public Sub New()

        moProperties = New PropertyCollection()

        _Name = New TGString(eProperty.Name, "Name")
        moProperties.Add(Name)

        _Type = New TGInt32(eProperty.Type, "Type")
        moProperties.Add(Type)

        _Location = New TGSingle(eProperty.Location, "Location")
        moProperties.Add(Location)

        _Elevation = New TGSingleArray(eProperty.Elevation, "Elevation")
        moProperties.Add(Elevation)

        _Offset = New TGSingle(eProperty.Offset, "Offset")
        moProperties.Add(Offset)

        _Gain = New TGSingle(eProperty.Gain, "Gain")
        moProperties.Add(Gain)

        _Joints = New JointCollection()

        ' Default key is a fresh GUID, so profiles built without a key stay distinct in a keyed
        ' collection.
        _Key = Guid.NewGuid().ToString()
    End Sub

    ''' <summary>Creates a new tear profile object with specified value(s).</summary>
    Public Sub New(ByVal aKey As String)
        ' Runs the default constructor first, so every property exists, then replaces its GUID key
        ' with the given one.
        Me.New()
        _Key = aKey
    End Sub

#End Region

#Region "FindElevation"
    ''' <summary>Finds an interpolated value for the elevation at the specified location.</summary>
    ''' <returns>Single</returns>
    Public Function FindElevation(aLocationIndex As Double, ByVal aUnit As Units.eUnit) As Single

        Dim lValue As Single
        Dim lStart As Integer
        Dim lStop As Integer
        Dim lPreviousValue As Single

        ' Floor and Ceiling bracket the index; for a whole number they are equal and the sample is
        ' read directly.
        lStart = CInt(Math.Floor(aLocationIndex))
        lStop = CInt(Math.Ceiling(aLocationIndex))

        If lStart = lStop Then
            lValue = Elevation.GetValue(lStart, aUnit)
        Else 'interpolate to find a value between two points
            lPreviousValue = Elevation.GetValue(lStart, aUnit)
            ' The two indices always differ by exactly one here, so the slope equals the
            ' difference between the neighbouring samples.
            Dim lSlope As Double = (Elevation.GetValue(lStop, aUnit) - lPreviousValue) / (lStop - lStart)

            ' Example: index 2.25 with samples 10 at 2 and 14 at 3 gives slope 4, so the result is
            ' 10 + 0.25 * 4 = 11.
            lValue = lPreviousValue + CSng((aLocationIndex - lStart) * lSlope)
        End If
        Return lValue

    End Function
#End Region

End Class

' Models one event marker of a profile as six typed properties held in one property collection,
' and reports edits through a Changed event that carries the marker's key. The constructor creates
' each property with an id from PropertyId, registers it, and then subscribes to the collection's
' ValueChanged. The handler turns those ids back into Changed. The IKey implementation exposes the
' key string so markers can be looked up by key.
Imports LORDATIX.Collections
Imports LORDATIX.Properties

''' ----------------------------------------------------------------------------
''' <summary>
''' The object details about an event marker within a profile.
''' </summary>
''' ----------------------------------------------------------------------------
Public NotInheritable Class EventMarker : Implements IKey(Of String)

#Region "Types"

    ''' <summary>
    ''' Each id is passed to its property's constructor and comes back as aiID in
    ''' moProperties_ValueChanged, which is how the handler knows which property changed.
    ''' </summary>
    Private Enum PropertyId As Integer
        Text = 1
        Type = 2
        PointIndex = 3
        Key = 4
        Latitude = 5
        Longitude = 6
    End Enum
#End Region

#Region "Events"
    Public Event Changed(ByVal asKey As String)
#End Region


#Region "Declarations: Local"
    Private ReadOnly moProperties As New PropertyCollection
#End Region

#Region "Declarations: Public"
    Public ReadOnly Property Key As TGString
    Public ReadOnly Property Text As TGString
    Public ReadOnly Property Type As EventMarkerType
    Public ReadOnly Property PointIndex As TGInt32
    Public ReadOnly Property Latitude As TGDouble
    Public ReadOnly Property Longitude As TGDouble
#End Region

#Region "Declarations: Private"
    ''' <summary>
    ''' Both values must be non-zero, so a marker lying exactly on zero latitude or zero longitude
    ''' counts as having no coordinates. For example, Latitude 0 with Longitude 12.5 gives False.
    ''' </summary>
    ReadOnly Property HasCoordinates As Boolean
        Get
            Return Latitude.GetValue <> 0 AndAlso Longitude.GetValue <> 0
        End Get
    End Property

    Private ReadOnly Property IKey_Key As String Implements IKey(Of String).Key
        Get
            Return Key.GetValue
        End Get
    End Property
#End Region

#Region "Methods: Public - Constructors"
    Sub New()
        MyBase.New()

        _Type = New EventMarkerType(PropertyId.Type)
        moProperties.Add(Type)

        _Text = New TGString(PropertyId.Text, "Text")
        moProperties.Add(Text)

        _PointIndex = New TGInt32(PropertyId.PointIndex, "PointIndex")
        moProperties.Add(PointIndex)

        _Key = New TGString(PropertyId.Key, "Key")
        moProperties.Add(Key)

        _Latitude = New TGDouble(PropertyId.Latitude, "Latitude")
        moProperties.Add(Latitude)

        _Longitude = New TGDouble(PropertyId.Longitude, "Longitude")
        moProperties.Add(Longitude)

        AddHandler moProperties.ValueChanged, AddressOf moProperties_ValueChanged
    End Sub
#End Region

#Region "Methods: Public"
    ''' <summary>
    ''' afX is stored as Longitude and afY as Latitude. Events are turned off around the two setters
    ''' and then one Changed is raised, even when neither value actually changed.
    ''' </summary>
    Sub SetCoordinates(ByVal afX As Double, ByVal afY As Double)
        moProperties.AllowEvents = False

        Latitude.SetValue(afY)
        Longitude.SetValue(afX)

        moProperties.AllowEvents = True
        RaiseEvent Changed(Key.GetValue)
    End Sub
#End Region

#Region "Methods: Events"

    ''' <summary>
    ''' Listen to changes in the property collection so that the profile for this event
    ''' marker can be updated.
    ''' </summary>
    Private Sub moProperties_ValueChanged(ByVal aiID As Integer)
        ' Key is not in this list, so changing the key raises no Changed, and any id not listed is
        ' ignored.
        Select Case CType(aiID, PropertyId)
            Case PropertyId.Text, PropertyId.Type, PropertyId.PointIndex,
                 PropertyId.Latitude, PropertyId.Longitude
                RaiseEvent Changed(Key.GetValue)
        End Select
    End Sub

#End Region

End Class

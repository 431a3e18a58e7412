Imports System.Globalization
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports LORDATIX
Imports LORDATIX.Collections
Imports LORDATIX.GeoFramework
Imports LORDATIX.Geometry
Imports LORDATIX.Properties
Imports LORDATIX.Arrays
Imports LORDATIX.Units
Imports LORDATIX.Profiles.Utils

''' <summary>Represents profile data and metadata</summary>
''' <remarks></remarks>
Public NotInheritable Class DataFile
    Implements INotifyPropertyChanged
    Implements IDisposable
    Implements IKey(Of String)

#Region " Events "
    Private Enum eEvent
        Undefined = 0
        HistoryChanged = 1
        DataChanged = 2
        NameChanged = 3
        ProfileTypeChanged = 4
    End Enum

    Friend Event DataChanged(ByVal asFileKey As String)
    Friend Event NameChanged(ByVal asFileKey As String)
    Friend Event ProfileTypeChanged(ByVal asFileKey As String, ByVal asProfileKey As String)
    Friend Event EventMarkerChanged(ByVal asFileKey As String, ByVal asEventKey As String)
    Friend Event SectionAdded(ByVal asFileKey As String, ByVal asSectionKey As String)
    Friend Event SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As eSectionType)
    Friend Event SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
    Friend Event SectionNameChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
    Friend Event SectionTypeChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Change flag for the <see cref="Sections.TotalSection"/>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If a section other than the total section changes, this parameter does not affect that. This is used for the
    ''' event raised when the total section is modified before the file is ready.  When the file is ready, if this parameter is
    ''' True, the event will be raised.  If the total section is not modified, the event is not raised.</remarks>
    Private Property TotalSectionDataChanged As Boolean

    Private Property IsDataChanged As Boolean
    ''' <summary>
    ''' Starts with one True so that Ready reads True until something sets it False. Each "Ready
    ''' = False" pushes a False and each "Ready = True" pops one, so nested pairs stay not-ready
    ''' until the last False is popped. Every True must follow a matching False. Otherwise the
    ''' base True is popped and the next Peek throws InvalidOperationException on the empty
    ''' stack.
    ''' </summary>
    Private ReadOnly moReady As New Stack(Of Boolean)(New Boolean() {True})

    Public Property Ready As Boolean
        Get
            Return moReady.Peek()
        End Get
        Set(value As Boolean)
            ' Deferred notifications are flushed on every pop, even while an outer False is
            ' still on the stack. They are not held until the file is fully ready again.
            If value Then
                moReady.Pop()
                ' Set only by changes to SampleInterval, DistanceOffset, Mileposts or a
                ' rebuilt milepost array made while not ready. Lengths are recomputed before
                ' DataChanged so handlers read current values.
                If IsDataChanged Then
                    UpdateLengths()
                    RaiseEvent DataChanged(Me.Key.GetValue())
                    IsDataChanged = False
                End If
                ' Only the total section's index changes are remembered while not ready. Index
                ' changes to other sections made in that time raise no event later.
                If TotalSectionDataChanged Then
                    UpdateLengths()
                    RaiseEvent SectionDataChanged(Key.GetValue, Sections.TotalSectionKey)
                    TotalSectionDataChanged = False
                End If
            Else
                moReady.Push(False)
            End If
        End Set
    End Property
#End Region

#Region " Public Properties "

    ''' <summary></summary>
    Public ReadOnly Property StartMilepost As TGSingle
        Get
            Return CType(Metadata(eMetadata.StartMilepost), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property StopMilepost As TGSingle
        Get
            Return CType(Metadata(eMetadata.StopMilepost), TGSingle)
        End Get
    End Property

    ''' <summary>the thumbnail image for the 3D viewer.</summary>
    Public ReadOnly Property ThumbnailImage As TGByteArray
        Get
            Return CType(Metadata(eMetadata.ThumbnailImage), TGByteArray)
        End Get
    End Property

    ''' <summary>the thumbnail image for the route map.</summary>
    Public ReadOnly Property RouteImage As TGByteArray
        Get
            Return CType(Metadata(eMetadata.RouteImage), TGByteArray)
        End Get
    End Property

    ''' <summary>A <see cref="SectionCollection"/> that contains information about the sections of the data.</summary>
    Public ReadOnly Property Sections As SectionCollection

    ''' <summary>Returns a <see cref="Bitmap"/> image that represents the contents of the Profile file.</summary>
    Public Property Thumbnail As Bitmap

    ''' <summary>Returns a <see cref="Bitmap"/> image that represents the contents of the Profile file.</summary>
    Public Property RouteThumbnail As Image

    ''' <summary>Returns the user-supplied name of this datafile.</summary>
    Public Property Name As String
        Get
            Return msName
        End Get
        Set(value As String)
            ' NameChanged is raised on every set, even when the value is unchanged or the file
            ' is not ready.
            msName = value
            RaiseEvent NameChanged(Me.Key.GetValue())
        End Set
    End Property
    Private msName As String = String.Empty

    ''' <summary>Returns a <see cref="PropertyCollection"/> that contains the metadata for this File.</summary>
    Public ReadOnly Property Metadata As PropertyCollection


    Private WithEvents moProfiles As New ProfileCollection

    ''' <summary>Returns the <see cref="ProfileCollection"/> that contains elevation data.</summary>
    Public ReadOnly Property Profiles As ProfileCollection
        Get
            Return moProfiles
        End Get
    End Property

    ''' <summary>Returns the array of absolute distance values.</summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Distance As TGDoubleArray

    Public ReadOnly Property Mileposts As TGDoubleArray

    ''' <summary>A unique identifier.</summary>
    Public ReadOnly Property Key As TGString
        Get
            Return CType(Metadata(eMetadata.FileKey), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property OriginalFileKey As TGString
        Get
            Return CType(Metadata(eMetadata.OriginalFileKey), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property ProfileKeys As TGStringArray
        Get
            Return CType(Metadata(eMetadata.ProfileKeys), TGStringArray)
        End Get
    End Property

    ''' <summary></summary>
    Friend ReadOnly Property SectionKeys As TGStringArray
        Get
            Return CType(Metadata(eMetadata.SectionKeys), TGStringArray)
        End Get
    End Property

    ''' <summary></summary>
    Friend ReadOnly Property SectionNames As TGStringArray
        Get
            Return CType(Metadata(eMetadata.SectionNames), TGStringArray)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property DefaultSectionKey As TGString
        Get
            Return CType(Metadata(eMetadata.DefaultSectionKey), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property NumPoints As TGInt32
        Get
            Return CType(Metadata(eMetadata.NumLongPoints), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property SampleInterval As TGSingle
        Get
            Return CType(Metadata(eMetadata.SampleInterval), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property Length As TGSingle

    ''' <summary></summary>
    Public ReadOnly Property EffectiveLength As TGSingle

#Region " Identification and Location "


    ''' <summary></summary>
    Public ReadOnly Property SectionTitle As TGString
        Get
            Return CType(Metadata(eMetadata.SectionTitle), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property ProfilingInstrumentID As TGString
        Get
            Return CType(Metadata(eMetadata.ProfilingInstrumentID), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property VehicleID As TGString
        Get
            Return CType(Metadata(eMetadata.VehicleID), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property Comments As TGString
        Get
            Return CType(Metadata(eMetadata.Comments), TGString)
        End Get
    End Property

    ''' <summary>the date the data was collected.</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Format "MM/dd/yyyy"</remarks>
    Public ReadOnly Property DateDataCollected As TGString
        Get
            Return CType(Metadata(eMetadata.DateDataCollected), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property TimeDataCollected As TGString
        Get
            Return CType(Metadata(eMetadata.TimeDataCollected), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property ProfilerOperatorName As TGString
        Get
            Return CType(Metadata(eMetadata.ProfilerOperatorName), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property VehicleSpeed As TGSingle
        Get
            Return CType(Metadata(eMetadata.VehicleSpeed), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property OriginalFile As TGString
        Get
            Return CType(Metadata(eMetadata.OriginalFile), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property AgencyName As TGString
        Get
            Return CType(Metadata(eMetadata.AgencyName), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property AgencyNumber As TGInt32
        Get
            Return CType(Metadata(eMetadata.AgencyNumber), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property CountyName As TGString
        Get
            Return CType(Metadata(eMetadata.CountyName), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property CountyNumber As TGInt32
        Get
            Return CType(Metadata(eMetadata.CountyNumber), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property NearbyCity As TGString
        Get
            Return CType(Metadata(eMetadata.NearbyCity), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property Roadway As TGString
        Get
            Return CType(Metadata(eMetadata.Roadway), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property LaneID As TGString
        Get
            Return CType(Metadata(eMetadata.LaneID), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property BeginStation As TGString
        Get
            Return CType(Metadata(eMetadata.BeginStation), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property PavementSurface As TGInt32
        Get
            Return CType(Metadata(eMetadata.PavementSurface), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property Direction As TGString
        Get
            Return CType(Metadata(eMetadata.Direction), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public Property ProfilerDirection As eDirectionOfTravel
        Get
            ' Stored in metadata as Int32. Setting it raises PropertyChanged through
            ' Properties_ValueChanged.
            Return CType(CType(Metadata(eMetadata.ProfilerDirection), TGInt32).GetValue(), eDirectionOfTravel)
        End Get
        Set(value As eDirectionOfTravel)
            CType(Metadata(eMetadata.ProfilerDirection), TGInt32).SetValue(CInt(value))
        End Set
    End Property

    ''' <summary></summary>
    Public ReadOnly Property EndStation As TGString
        Get
            Return CType(Metadata(eMetadata.EndStation), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property AmbientTemp As TGSingle
        Get
            Return CType(Metadata(eMetadata.AmbientTemp), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property SurfaceTemp As TGSingle
        Get
            Return CType(Metadata(eMetadata.SurfaceTemp), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property ClimaticConditions As TGInt32
        Get
            Return CType(Metadata(eMetadata.ClimaticConditions), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property DataHistory As TGString
        Get
            Return CType(Metadata(eMetadata.DataHistory), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property DateLastModified As TGString
        Get
            Return CType(Metadata(eMetadata.DateLastModified), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property TimeLastModified As TGString
        Get
            Return CType(Metadata(eMetadata.TimeLastModified), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property DateImported As TGString
        Get
            Return CType(Metadata(eMetadata.DateImported), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property TimeImported As TGString
        Get
            Return CType(Metadata(eMetadata.TimeImported), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property RunNumber As TGInt32
        Get
            Return CType(Metadata(eMetadata.RunNumber), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property ProfilerType As TGInt32
        Get
            Return CType(Metadata(eMetadata.ProfilerType), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property CountryName As TGString
        Get
            Return CType(Metadata(eMetadata.CountryName), TGString)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property StateProvinceName As TGString
        Get
            Return CType(Metadata(eMetadata.StateProvinceName), TGString)
        End Get
    End Property

    ''' <summary>Wind speed during data collection.</summary>
    ''' <value></value>
    ''' <returns><see cref="TGSingle"/></returns>
    ''' <remarks>Units of MPH (or KPH)</remarks>
    Public ReadOnly Property WindSpeed As TGSingle
        Get
            Return CType(Metadata(eMetadata.WindSpeed), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property WindDirection As TGString
        Get
            Return CType(Metadata(eMetadata.WindDirection), TGString)
        End Get
    End Property


    ''' <summary>The distance between the first location logged by the ARAN and the first
    ''' point that should be included in a section of profile data.</summary>
    ''' <remarks>Used to calculate offset of starting index, etc. </remarks>
    Public ReadOnly Property DistanceOffset As TGSingle
        Get
            Return CType(Metadata(eMetadata.DistanceOffset), TGSingle)
        End Get
    End Property

#End Region


#Region " Events "

    '        Event Markers
    Public ReadOnly Property EventMarkerIndex As TGInt32Array
        Get
            Return CType(Metadata(eMetadata.EventMarkerIndex), TGInt32Array)
        End Get
    End Property

    Public ReadOnly Property EventMarkerText As TGStringArray
        Get
            Return CType(Metadata(eMetadata.EventMarkerText), TGStringArray)
        End Get
    End Property

    Public ReadOnly Property EventMarkerType As TGInt32Array
        Get
            Return CType(Metadata(eMetadata.EventMarkerType), TGInt32Array)
        End Get
    End Property

    Public ReadOnly Property SpeedUnit As TGInt32
        Get
            Return CType(Metadata(eMetadata.SpeedUnit), TGInt32)
        End Get
    End Property

    Public ReadOnly Property TempUnit As TGInt32
        Get
            Return CType(Metadata(eMetadata.TempUnit), TGInt32)
        End Get
    End Property
#End Region


#Region " Long Sensor Data "
    Private WithEvents moEventMarkers As New EventMarkerCollection

    ''' <summary></summary>
    Public ReadOnly Property EventMarkers As EventMarkerCollection
        Get
            Return moEventMarkers
        End Get
    End Property


    '        Long Sensor Data
    Public ReadOnly Property NumLongChannels As TGInt32
        Get
            Return CType(Metadata(eMetadata.NumLongChannels), TGInt32)
        End Get
    End Property

    Public ReadOnly Property LongSensorNames As TGStringArray
        Get
            Return CType(Metadata(eMetadata.LongSensorNames), TGStringArray)
        End Get
    End Property

    Public ReadOnly Property ChannelType As TGInt32Array
        Get
            Return CType(Metadata(eMetadata.ChannelType), TGInt32Array)
        End Get
    End Property

    Private ReadOnly Property SensorSpacingUnit As TGInt32
        Get
            Return CType(Metadata(eMetadata.SensorSpacingUnit), TGInt32)
        End Get
    End Property

    Private ReadOnly Property ElevationUnit As TGInt32
        Get
            Return CType(Metadata(eMetadata.ElevationUnit), TGInt32)
        End Get
    End Property

    Private ReadOnly Property DistanceUnit As TGInt32
        Get
            Return CType(Metadata(eMetadata.LongUnit), TGInt32)
        End Get
    End Property

    Private ReadOnly Property LongDataStorageFormat As TGInt32
        Get
            Return CType(Metadata(eMetadata.LongDataStorageFormat), TGInt32)
        End Get
    End Property

    Private ReadOnly Property LongSensorSpacing As TGSingleArray
        Get
            Return CType(Metadata(eMetadata.LongSensorSpacing), TGSingleArray)
        End Get
    End Property

#End Region

#Region " Location properties "

    ''' <summary></summary>
    Public Property CoordinateSystem As eCoordinateSystem
        Get
            Return CType(CType(Metadata(eMetadata.CoordinateSystem), TGInt32).GetValue(), eCoordinateSystem)
        End Get
        Set(value As eCoordinateSystem)
            CType(Metadata(eMetadata.CoordinateSystem), TGInt32).SetValue(CInt(value))
        End Set
    End Property

    ''' <summary></summary>
    Public ReadOnly Property UTMZone As TGInt32
        Get
            Return CType(Metadata(eMetadata.UTMZone), TGInt32)
        End Get
    End Property

    ''' <summary></summary>
    Public Property Hemisphere As eHemisphere
        Get
            Return CType(CType(Metadata(eMetadata.Hemisphere), TGInt32).GetValue(), eHemisphere)
        End Get
        Set(value As eHemisphere)
            CType(Metadata(eMetadata.Hemisphere), TGInt32).SetValue(CInt(value))
        End Set
    End Property

    ''' <summary></summary>
    Public ReadOnly Property StartElevation As TGSingle
        Get
            Return CType(Metadata(eMetadata.StartElevation), TGSingle)
        End Get
    End Property

    ''' <summary></summary>
    Public ReadOnly Property StopElevation As TGSingle
        Get
            Return CType(Metadata(eMetadata.StopElevation), TGSingle)
        End Get
    End Property

    ''' <summary>Indicates whether this profile file has coordinates that can be placed on a map.</summary>
    ''' <value></value>
    ''' <returns>Boolean</returns>
    ''' <remarks>returns True if this profile has valued coordinates.</remarks>
    Public Property HasMappableData As Boolean
        Get
            Return mbHasMappableData
        End Get
        Private Set(value As Boolean)
            mbHasMappableData = value
        End Set
    End Property
    Private mbHasMappableData As Boolean

    ''' <summary>Indicates, with some certainty, that valid GeoLocations can be calculated.</summary>
    Public Property HasValidStartCoordinate As Boolean
        Get
            Return mbHasValidStartCoordinate
        End Get
        Private Set(value As Boolean)
            mbHasValidStartCoordinate = value
        End Set
    End Property
    Private mbHasValidStartCoordinate As Boolean

    ''' <summary>Indicates, with some certainty, that valid GeoLocations can be calculated.</summary>
    Public Property HasValidStopCoordinate As Boolean
        Get
            Return mbHasValidStopCoordinate
        End Get
        Private Set(value As Boolean)
            mbHasValidStopCoordinate = value
        End Set
    End Property
    Private mbHasValidStopCoordinate As Boolean

    Private disposedValue As Boolean ' To Detect redundant calls

    Public Property HasRoute As Boolean
        Get
            Return mbHasRoute
        End Get
        Friend Set(value As Boolean)
            mbHasRoute = value
        End Set
    End Property
    Private mbHasRoute As Boolean
#End Region

    ''' <summary>
    ''' IKey exposes the metadata FileKey value, so collection lookups follow changes to Key.
    ''' </summary>
    Private ReadOnly Property Key1 As String Implements IKey(Of String).Key
        Get
            Return Key.GetValue()
        End Get
    End Property

#End Region

#Region " Private properties "

    Private ReadOnly Property StartLongitudeLowPrecision As TGSingle

    Private ReadOnly Property StartLatitudeLowPrecision As TGSingle

    Private ReadOnly Property StopLongitudeLowPrecision As TGSingle

    Private ReadOnly Property StopLatitudeLowPrecision As TGSingle

    Private ReadOnly Property EventMarkerLatitudeLowPrecision As TGSingleArray

    Private ReadOnly Property EventMarkerLongitudeLowPrecision As TGSingleArray

    Private ReadOnly Property LoggedCoordinateXLowPrecision As TGSingleArray

    Private ReadOnly Property LoggedCoordinateYLowPrecision As TGSingleArray

    Private ReadOnly Property LoggedCoordinateDistanceLowPrecision As TGSingleArray

    Private ReadOnly Property RouteCoordinateXLowPrecision As TGSingleArray

    Private ReadOnly Property RouteCoordinateYLowPrecision As TGSingleArray

#End Region

#Region " Coodinate properties "
    ''' <summary>Coordinates of the start of this profile.</summary>
    Public ReadOnly Property StartLongitude As TGDouble

    ''' <summary>Coordinates of the start of this profile.</summary>
    Public ReadOnly Property StartLatitude As TGDouble

    ''' <summary>Coordinates of the end of this profile</summary>
    Public ReadOnly Property StopLongitude As TGDouble

    ''' <summary>Coordinates of the end of this profile</summary>
    Public ReadOnly Property StopLatitude As TGDouble

    ''' <summary>Latitude where the user or vehicle indicated that an event occured.</summary>
    Public ReadOnly Property EventMarkerLatitude As TGDoubleArray

    ''' <summary>Longitude where the user or vehicle indicated that an event occured.</summary>
    Public ReadOnly Property EventMarkerLongitude As TGDoubleArray

    ''' <summary>X Coordinate where the profiler logged data.</summary>
    Public ReadOnly Property LoggedCoordinateX As TGDoubleArray

    ''' <summary>Y Coordinate where the profiler logged data.</summary>
    Public ReadOnly Property LoggedCoordinateY As TGDoubleArray

    ''' <summary>Distance value that corresponds to the Logged Coordinates.</summary>
    Public ReadOnly Property LoggedCoordinateDistance As TGDoubleArray


    ''' <summary>X Coordinate where the Route Map thumbnail image logged data.</summary>
    Public ReadOnly Property RouteCoordinateX As TGDoubleArray

    ''' <summary>Y Coordinate where the Route Map thumbnail image logged data.</summary>
    Public ReadOnly Property RouteCoordinateY As TGDoubleArray

#End Region

#Region " Events "
    Private Sub moEventMarkers_ItemChanged(ByVal asKey As String) Handles moEventMarkers.ItemChanged
        ' Marker changes made while not ready are dropped and never raised later.
        If Ready Then
            RaiseEvent EventMarkerChanged(Key.GetValue(), asKey)
        End If
    End Sub


    ''' <summary>Raised when the Sections collection changes.  If a section was added, we raise the SectionAdded event.
    ''' If a section was removed, we raise the SectionRemoved event.</summary>
    ''' <param name="sender">Object that raised the event.</param>
    ''' <param name="e">Always a <see cref="System.Collections.Specialized.NotifyCollectionChangedEventArgs">NotifyCollectionChangedEventArgs.</see>.</param>
    ''' <remarks></remarks>
    Private Sub Sections_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Additions and removals made while not ready are dropped. No flag records them, so no
        ' event is raised later.
        If Not Ready Then
            Exit Sub
        End If

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                UpdateLengths()
                ' Only the first item in NewItems or OldItems is reported. Multi-item changes
                ' raise one event.
                Dim loSection As Section = CType(e.NewItems.Item(0), Section)
                RaiseEvent SectionAdded(Key.GetValue(), loSection.Key)
            Case Specialized.NotifyCollectionChangedAction.Remove
                Dim loSection As Section = CType(e.OldItems.Item(0), Section)
                ' The default section is reset to the total section before the event is
                ' raised, so handlers never see a default key pointing at a removed section.
                If loSection.Key = DefaultSectionKey.GetValue() Then
                    DefaultSectionKey.SetValue(Sections.TotalSectionKey)
                End If
                UpdateLengths()
                RaiseEvent SectionRemoved(Key.GetValue(), loSection.Key, loSection.Type.GetValue())
        End Select
    End Sub

    ''' <summary>
    ''' Start or stop index changes and type changes recompute lengths, because road opening
    ''' sections reduce EffectiveLength. Name changes do not affect lengths.
    ''' </summary>
    Private Sub Sections_PropertyChanged(ByVal sender As Section, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "StartIndex", "StopIndex"
                If Ready Then
                    UpdateLengths()
                    RaiseEvent SectionDataChanged(Key.GetValue(), sender.Key)
                Else
                    'If this is the total section, we need to raise the event once the file is ready.
                    If sender.Key = Sections.TotalSectionKey Then
                        TotalSectionDataChanged = True
                    End If
                End If
            Case "Name"
                If Ready Then
                    RaiseEvent SectionNameChanged(Key.GetValue(), sender.Key)
                End If
            ' Type changes made while not ready are dropped, so lengths are not recomputed for
            ' them until another change triggers UpdateLengths.
            Case "Type"
                If Ready Then
                    UpdateLengths()
                    RaiseEvent SectionTypeChanged(Key.GetValue(), sender.Key)
                End If
        End Select
    End Sub

    ''' <summary>Raised when a value belonging to the <see cref="Metadata"/> changes.</summary>
    ''' <param name="aiID">The ID of the property whose value changed</param>
    ''' <remarks></remarks>
    Private Sub Properties_ValueChanged(ByVal aiID As Integer)
        ' SampleInterval scales Length, so lengths are recomputed. DistanceOffset only shifts
        ' distances, so lengths stay as they are and only DataChanged is raised.
        Select Case CType(aiID, eMetadata)
            Case eMetadata.SampleInterval
                If Ready Then
                    UpdateLengths()
                    RaiseEvent DataChanged(Me.Key.GetValue())
                Else
                    IsDataChanged = True
                End If
            Case eMetadata.DistanceOffset
                If Ready Then
                    RaiseEvent DataChanged(Me.Key.GetValue())
                Else
                    IsDataChanged = True
                End If
            Case Else
                ' Every other metadata change is reported through PropertyChanged, named by
                ' the eMetadata member name. This happens whether or not the file is ready.
                NotifyPropertyChanged(CType(aiID, eMetadata).ToString("g"))
        End Select
    End Sub

    Private Sub OtherProperties_ValueChanged(ByVal aiID As Integer)
        ' Only the Mileposts array is wired to this handler, so other IDs are ignored.
        If aiID = Mileposts.ID Then
            If Ready Then
                RaiseEvent DataChanged(Me.Key.GetValue())
            Else
                IsDataChanged = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Profile changes are passed on immediately, even while the file is not ready.
    ''' </summary>
    Private Sub moProfiles_DataChanged(ByVal asProfileKey As String) Handles moProfiles.DataChanged
        RaiseEvent DataChanged(Me.Key.GetValue())
    End Sub

    Private Sub moProfiles_NameChanged(ByVal asProfileKey As String) Handles moProfiles.NameChanged
        RaiseEvent NameChanged(Key.GetValue())
    End Sub

    Private Sub moProfiles_TypeChanged(ByVal asProfileKey As String) Handles moProfiles.TypeChanged
        RaiseEvent ProfileTypeChanged(Key.GetValue(), asProfileKey)
    End Sub
#End Region

#Region " Methods "

#Region " New "
    ''' <summary>Creates a new instance of the <see cref="DataFile"/> class.</summary>
    Public Sub New()
        ' Section handlers are attached first so that every later section change in the
        ' constructor goes through the same event path.
        _Sections = New SectionCollection
        AddHandler Sections.CollectionChanged, AddressOf Sections_CollectionChanged
        AddHandler Sections.PropertyChanged, AddressOf Sections_PropertyChanged

        _length = New TGSingle(0)

        _EffectiveLength = New TGSingle(0)

        ' Distance and Mileposts use IDs 1 and 2 and are not added to Metadata. They are never
        ' saved as metadata values or reported through Properties_ValueChanged.
        _Distance = New TGDoubleArray(1, String.Empty)
        Me.Distance.InitializeUnits(eUnit.USFeet)
        _Mileposts = New TGDoubleArray(2, String.Empty)
        Me.Mileposts.NumberDecimalDigits = 3
        Me.Mileposts.InitializeUnits(eUnit.Miles)
        _Metadata = New PropertyCollection()
        Metadata.Add(eMetadata.AgencyName, eDataType.DTString)
        Metadata.Add(eMetadata.AgencyNumber, eDataType.DTInt32)
        Metadata.Add(eMetadata.AmbientTemp, eDataType.DTSingle)

        Metadata.Add(eMetadata.BeginRefMarker, eDataType.DTString)
        Metadata.Add(eMetadata.BeginStation, eDataType.DTString)

        Metadata.Add(eMetadata.ChannelType, eDataType.DTInt32Array)

        Metadata.Add(eMetadata.ClimaticConditions, eDataType.DTInt32)
        Metadata.Add(eMetadata.Comments, eDataType.DTString)
        Metadata.Add(eMetadata.CountryName, eDataType.DTString)

        Metadata.Add(eMetadata.CountyName, eDataType.DTString)
        Metadata.Add(eMetadata.CountyNumber, eDataType.DTInt32)

        Metadata.Add(eMetadata.DataHistory, eDataType.DTString)
        Metadata.Add(eMetadata.DateDataCollected, eDataType.DTString)
        Metadata.Add(eMetadata.DateImported, eDataType.DTString)

        Metadata.Add(eMetadata.DateLastModified, eDataType.DTString)
        Metadata.Add(eMetadata.Direction, eDataType.DTString)

        Metadata.Add(eMetadata.DistanceBetweenTransversePoints, eDataType.DTSingle)
        Metadata.Add(eMetadata.ElevationUnit, eDataType.DTInt32)

        Metadata.Add(eMetadata.EndRefMarker, eDataType.DTString)
        Metadata.Add(eMetadata.EndStation, eDataType.DTString)


        Metadata.Add(eMetadata.EventMarkerIndex, eDataType.DTInt32Array)
        Metadata.Add(eMetadata.EventMarkerText, eDataType.DTStringArray)
        Metadata.Add(eMetadata.EventMarkerType, eDataType.DTInt32Array)
        _EventMarkerLatitude = New TGDoubleArray(eMetadata.EventMarkerLatitudeHighPrecision)
        Metadata.Add(EventMarkerLatitude)  'Required

        _EventMarkerLongitude = New TGDoubleArray(eMetadata.EventMarkerLongitudeHighPrecision)

        Metadata.Add(EventMarkerLongitude) 'Required

        _EventMarkerLatitudeLowPrecision = New TGSingleArray(eMetadata.EventMarkerLatitude)

        _EventMarkerLongitudeLowPrecision = New TGSingleArray(eMetadata.EventMarkerLongitude)
        Metadata.Add(eMetadata.EventMarkerLatitude, eDataType.DTSingleArray)
        Metadata.Add(eMetadata.EventMarkerLongitude, eDataType.DTSingleArray)

        Metadata.Add(eMetadata.LaneID, eDataType.DTString)

        Metadata.Add(eMetadata.LongDataStorageFormat, eDataType.DTInt32)
        Metadata.Add(eMetadata.LongSensorNames, eDataType.DTStringArray)
        Metadata.Add(eMetadata.LongSensorSpacing, eDataType.DTSingleArray)

        Metadata.Add(eMetadata.LongUnit, eDataType.DTInt32)
        Metadata.Add(eMetadata.NearbyCity, eDataType.DTString)

        Metadata.Add(eMetadata.NumLongChannels, eDataType.DTInt32)
        Metadata.Add(eMetadata.NumLongPoints, eDataType.DTInt32)
        Metadata.Add(eMetadata.NumTransverseChannels, eDataType.DTInt32)
        Metadata.Add(eMetadata.NumberSectionRoutes, eDataType.DTInt32)

        Metadata.Add(eMetadata.OriginalFile, eDataType.DTString)

        Metadata.Add(eMetadata.PavementSurface, eDataType.DTInt32)
        Metadata.Add(eMetadata.DistanceOffset, eDataType.DTSingle)
        Metadata.Add(eMetadata.ProfilerOperatorName, eDataType.DTString)

        Metadata.Add(eMetadata.ProfilerType, eDataType.DTInt32)
        Metadata.Add(eMetadata.ProfilerVersionMajor, eDataType.DTInt32)
        Metadata.Add(eMetadata.ProfilerVersionMinor, eDataType.DTInt32)
        Metadata.Add(eMetadata.ProfilingInstrumentID, eDataType.DTString)

        Metadata.Add(eMetadata.Roadway, eDataType.DTString)
        Metadata.Add(eMetadata.RunNumber, eDataType.DTInt32)
        Metadata.Add(eMetadata.SampleInterval, eDataType.DTSingle)

        Metadata.Add(eMetadata.SectionTitle, eDataType.DTString)

        Metadata.Add(eMetadata.SensorSpacingUnit, eDataType.DTInt32)
        Metadata.Add(eMetadata.SpeedUnit, eDataType.DTInt32)
        Metadata.Add(eMetadata.StateProvinceName, eDataType.DTString)

        Metadata.Add(eMetadata.SurfaceTemp, eDataType.DTSingle)
        Metadata.Add(eMetadata.TempUnit, eDataType.DTInt32)
        Metadata.Add(eMetadata.TimeDataCollected, eDataType.DTString)

        Metadata.Add(eMetadata.TimeImported, eDataType.DTString)
        Metadata.Add(eMetadata.TimeLastModified, eDataType.DTString)

        Metadata.Add(eMetadata.TransverseSensorSpacing, eDataType.DTSingleArray)
        Metadata.Add(eMetadata.TransverseSensorNames, eDataType.DTStringArray)

        Metadata.Add(eMetadata.VehicleID, eDataType.DTString)
        Metadata.Add(eMetadata.VehicleSpeed, eDataType.DTSingle)

        Metadata.Add(eMetadata.WindDirection, eDataType.DTString)
        Metadata.Add(eMetadata.WindSpeed, eDataType.DTSingle)
        Metadata.Add(eMetadata.ThumbnailImage, eDataType.DTByteArray)

        Metadata.Add(eMetadata.StartMilepost, eDataType.DTSingle)
        Metadata.Add(eMetadata.StopMilepost, eDataType.DTSingle)

        Metadata.Add(eMetadata.ProfilerDirection, eDataType.DTInt32)
        Metadata.Add(eMetadata.FileKey, eDataType.DTString)

        Metadata.Add(eMetadata.ProfileKeys, eDataType.DTStringArray)
        Metadata.Add(eMetadata.SectionKeys, eDataType.DTStringArray)
        Metadata.Add(eMetadata.SectionNames, eDataType.DTStringArray)
        Metadata.Add(eMetadata.DefaultSectionKey, eDataType.DTString)
        Metadata.Add(eMetadata.OriginalFileKey, eDataType.DTString)
        Metadata.Add(eMetadata.CoordinateSystem, eDataType.DTInt32)
        Metadata.Add(eMetadata.UTMZone, eDataType.DTInt32)

        Metadata.Add(eMetadata.Hemisphere, eDataType.DTInt32)
        Metadata.Add(eMetadata.StartElevation, eDataType.DTSingle)
        Metadata.Add(eMetadata.StopElevation, eDataType.DTSingle)
        ' The start and stop coordinates start as NaN so they can be told apart from a real
        ' coordinate of 0.
        _StartLatitude = New TGDouble(eMetadata.StartLatitudeHighPrecision)
        StartLatitude.SetValue(Double.NaN)
        Metadata.Add(StartLatitude)           'Required
        _StartLongitude = New TGDouble(eMetadata.StartLongitudeHighPrecision)
        StartLongitude.SetValue(Double.NaN)
        Metadata.Add(StartLongitude)          'Required
        _StopLatitude = New TGDouble(eMetadata.StopLatitudeHighPrecision)
        StopLatitude.SetValue(Double.NaN)
        Metadata.Add(StopLatitude)           'Required
        _StopLongitude = New TGDouble(eMetadata.StopLongitudeHighPrecision)
        StopLongitude.SetValue(Double.NaN)
        Metadata.Add(StopLongitude)          'Required

        ' The low-precision fields are separate instances from the entries that Metadata.Add
        ' creates under the same IDs. GetMetadataItem returns these fields.
        _StartLatitudeLowPrecision = New TGSingle(eMetadata.StartLatitude)

        _StartLongitudeLowPrecision = New TGSingle(eMetadata.StartLongitude)

        _StopLatitudeLowPrecision = New TGSingle(eMetadata.StopLatitude)

        _StopLongitudeLowPrecision = New TGSingle(eMetadata.StopLongitude)

        Metadata.Add(eMetadata.StartLongitude, eDataType.DTSingle)
        Metadata.Add(eMetadata.StartLatitude, eDataType.DTSingle)

        Metadata.Add(eMetadata.StopLongitude, eDataType.DTSingle)
        Metadata.Add(eMetadata.StopLatitude, eDataType.DTSingle)

        _LoggedCoordinateDistanceLowPrecision = New TGSingleArray(eMetadata.LoggedCoordinateDistance)

        _LoggedCoordinateXLowPrecision = New TGSingleArray(eMetadata.LoggedCoordinateX)

        _LoggedCoordinateYLowPrecision = New TGSingleArray(eMetadata.LoggedCoordinateY)
        _LoggedCoordinateDistance = New TGDoubleArray(eMetadata.LoggedCoordinateDistanceHighPrecision)

        Metadata.Add(LoggedCoordinateDistance)

        _LoggedCoordinateX = New TGDoubleArray(eMetadata.LoggedCoordinateLongitudeHighPrecision)

        Metadata.Add(LoggedCoordinateX)
        _LoggedCoordinateY = New TGDoubleArray(eMetadata.LoggedCoordinateLatitudeHighPrecision)

        Metadata.Add(LoggedCoordinateY)

        _RouteCoordinateXLowPrecision = New TGSingleArray(eMetadata.RouteCoordinateX)

        _RouteCoordinateYLowPrecision = New TGSingleArray(eMetadata.RouteCoordinateY)
        _RouteCoordinateX = New TGDoubleArray(eMetadata.RouteCoordinateLongitudeHighPrecision)

        Metadata.Add(RouteCoordinateX)
        _RouteCoordinateY = New TGDoubleArray(eMetadata.RouteCoordinateLatitudeHighPrecision)

        Metadata.Add(RouteCoordinateY)
        Metadata.Add(eMetadata.RouteImage, eDataType.DTByteArray)


        'Required
        Dim lsKey As String = Guid.NewGuid().ToString("D")
        Key.SetValue(lsKey)
        OriginalFileKey.SetValue(lsKey)
        ProfilerDirection = eDirectionOfTravel.Forward
        TempUnit.SetValue(eUnit.DegreesF)
        SpeedUnit.SetValue(eUnit.MPH)

        'Set precision
        SampleInterval.NumberDecimalDigits = 7
        StartMilepost.NumberDecimalDigits = 4

        CoordinateSystem = eCoordinateSystem.UTM
        ' Temperature and speed properties take the units just stored in TempUnit and
        ' SpeedUnit, so those must be set first.
        AmbientTemp.SetUnit(CType(TempUnit.GetValue(), eUnit), False)
        StartElevation.SetUnit(eUnit.Meters, False)
        StopElevation.SetUnit(eUnit.Meters, False)
        SurfaceTemp.SetUnit(CType(TempUnit.GetValue(), eUnit), False)
        VehicleSpeed.SetUnit(CType(SpeedUnit.GetValue(), eUnit), False)
        WindSpeed.SetUnit(CType(SpeedUnit.GetValue(), eUnit), False)

        'End Required
        AddHandler Metadata.ValueChanged, AddressOf Properties_ValueChanged
        AddHandler Mileposts.ValueChanged, AddressOf OtherProperties_ValueChanged
    End Sub
#End Region


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. 
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    'IDisposable
    Private Sub Dispose(disposing As Boolean)
        ' A second call does nothing. Only the two images are disposed, and the properties
        ' still refer to the disposed objects.
        If Not disposedValue Then
            If disposing Then
                If RouteThumbnail IsNot Nothing Then RouteThumbnail.Dispose()
                If Thumbnail IsNot Nothing Then Thumbnail.Dispose()
            End If
            disposedValue = True
        End If
    End Sub

    ''' <summary>Adds an item to the history string in the History property.  the item is pre-appended with the current
    ''' date and time.</summary>
    ''' <param name="asItemName">The name of the item whose value has changed</param>
    ''' <param name="asOldValue">A string representing the previous item value.</param>
    ''' <param name="asNewValue">A string representing the new item value.</param>
    ''' <remarks></remarks>
    ''' <example></example>
    Public Sub AddHistoryItem(ByVal asItemName As String, ByVal asOldValue As String, ByVal asNewValue As String)
        AddHistoryItem(Date.Now, asItemName + " changed from " + asOldValue + " to " + asNewValue + ".")
    End Sub

    ''' <summary>Adds and item to the History metadata item.</summary>
    ''' <param name="Value">The Item to be added to the history.</param>
    ''' <remarks></remarks>
    Public Sub AddHistoryItem(ByVal Value As String)
        AddHistoryItem(Date.Now, Value)
    End Sub

    ''' <summary>Adds an item to the History string in the History property.  the item is pre-appended with the current
    ''' date and time.</summary>
    ''' <param name="adDateTime">The <see cref="Date"/> of the item to be added to the history.</param>
    ''' <param name="Value">The item to be added to the history.</param>
    ''' <remarks></remarks>
    Public Sub AddHistoryItem(ByVal adDateTime As Date, ByVal Value As String)
        Dim lsHistory As String = DataHistory.GetValue()
        ' Entries are separated by newlines. Each one has the form "<date>, <long time> -
        ' <text>", with the date formatted "MMM d, yyyy" in the current culture.
        If lsHistory.Length > 0 Then lsHistory += ControlChars.NewLine
        lsHistory += adDateTime.ToString("MMM d, yyyy", CultureInfo.CurrentCulture) + ", " + adDateTime.ToLongTimeString()
        lsHistory += " - " + Value
        DataHistory.SetValue(lsHistory)
    End Sub

    ''' <summary> Adds a custom field to the Metadata.  </summary>
    ''' <param name="asName"></param>
    ''' <param name="asValue"></param>
    ''' <returns>Creates a custom property, adds it to the Metadata collection, and returns it if successful.  Otherwise,
    ''' it returns nothing.</returns>
    Public Function AddUserDefinedMetadata(asName As String, Optional asValue As String = "") As TGString
        Dim loNewProp As TGString = Nothing
        ' User-defined fields take the first free ID from 1024 to 2047, so at most 1024 can
        ' exist. When all are used, Nothing is returned and nothing is added.
        For i As Integer = 1024 To 2047
            If Not Metadata.Contains(i) Then
                loNewProp = New TGString(i, asName)
                loNewProp.SetValue(asValue)
                Metadata.Add(loNewProp)
                Exit For
            End If
        Next
        Return loNewProp
    End Function

    Public Sub CreateChannels(ByVal aiLength As Integer)
        ' Adds aiLength new profiles to the existing ones. Zero or a negative value adds none.
        For i As Integer = 0 To aiLength - 1
            moProfiles.Add()
        Next
    End Sub

    Public Sub CreateDistanceArray()
        ' Set all DistanceProperty values
        Dim liStartIndex As Integer = Sections.Item(Sections.TotalSectionKey).StartIndex
        Dim lfSampleInterval As Single = SampleInterval.GetValue(Distance.Unit)
        ' The length follows NumPoints, not the elevation arrays. NumPoints 0 gives an empty
        ' array.
        Dim loData(NumPoints.GetValue - 1) As Double

        ' Places distance zero at index 0 minus the total section start, then shifts by
        ' DistanceOffset, so the total section's start index lands exactly on DistanceOffset.
        ' Example: interval 0.25 ft, start index 40, offset 5 ft gives index 0 = -10 + 5 = -5
        ' ft and index 40 = 5 ft.
        Dim lfDistance As Single = (-lfSampleInterval * liStartIndex) + DistanceOffset.GetValue(Distance.Unit)
        If lfDistance = 0 Then
            For i As Integer = 0 To loData.Length - 1
                loData(i) = lfSampleInterval * i
            Next
        Else
            For i As Integer = 0 To loData.Length - 1
                loData(i) = (lfSampleInterval * i) + lfDistance
            Next
        End If

        Distance.SetValues(loData)
    End Sub


    Public Sub CreateMilepostArray()
        Dim loUnit As eUnit
        ' Milepost units follow the Distance unit system: metric distance gives metric
        ' mileposts, anything else gives imperial.
        If Distance.Unit.Metric Then
            loUnit = eUnit.Kilometers
        Else
            loUnit = eUnit.Miles
        End If

        Dim loDistData() As Double
        loDistData = Me.Distance.GetValues(loUnit)
        Me.Mileposts.SetUnit(loUnit, False)

        Dim loData(loDistData.Length - 1) As Double
        ' A reverse run counts mileposts down from StartMilepost, a forward run counts up.
        ' Example: StartMilepost 12.5 and distance 0.2 gives 12.3 reversed and 12.7 forward.
        ' loDistData is reused as the output buffer in the reverse branch.
        If ProfilerDirection = eDirectionOfTravel.Reverse Then
            MultiplyByScalar(-1.0#, loDistData, loData)
            AddScalar(CType(StartMilepost.GetValue(loUnit), Double), loData, loDistData)
            Me.Mileposts.SetValues(loDistData)
        Else
            AddScalar(CType(StartMilepost.GetValue(loUnit), Double), loDistData, loData)
            Me.Mileposts.SetValues(loData)
        End If

        ' While not ready, the DataChanged event is deferred to the next "Ready = True".
        If Ready Then
            RaiseEvent DataChanged(Me.Key.GetValue())
        Else
            IsDataChanged = True
        End If
    End Sub

    Public Sub UpdateMetadata()
        Dim j As Integer = 0
        ' Copies the live collections back into the flat metadata arrays. Call this before the
        ' metadata is read or written as a whole.
        LongDataStorageFormat.SetValue(2)

        NumLongChannels.SetValue(moProfiles.Count)
        LongSensorNames.Resize(moProfiles.Count, False)
        LongSensorSpacing.Resize(moProfiles.Count, False)
        ChannelType.Resize(moProfiles.Count, False)

        DistanceUnit.SetValue(CInt(SampleInterval.Unit.ID))

        TempUnit.SetValue(CInt(SurfaceTemp.Unit.ID))
        SpeedUnit.SetValue(CInt(VehicleSpeed.Unit.ID))

        If moProfiles.Count > 0 Then
            ProfileKeys.Resize(moProfiles.Count, False)
            'Does not take into account different elevation units
            ElevationUnit.SetValue(CInt(Profiles.Item(0).Elevation.Unit.ID))
            If Profiles.Item(0).Location.HasUnits Then SensorSpacingUnit.SetValue(CInt(Profiles.Item(0).Location.Unit.ID))
            ' NumPoints is taken from the first profile's elevation length. With no profiles
            ' it is set to 0.
            NumPoints.SetValue(Profiles.Item(0).Elevation.Length)
            For Each loProfile As Profile In moProfiles
                LongSensorNames.SetValue(loProfile.Name.GetValue(), j)
                LongSensorSpacing.SetValue(loProfile.Location.GetValue(), j)
                ChannelType.SetValue(loProfile.Type.GetValue(), j)
                ProfileKeys.SetValue(loProfile.Key, j)
                j += 1
            Next
        Else
            NumPoints.SetValue(0)
        End If

        'EventMarkers
        j = moEventMarkers.Count + (2 * Sections.Count)
        EventMarkerIndex.Resize(j, False)
        EventMarkerText.Resize(j, False)
        EventMarkerType.Resize(j, False)
        EventMarkerLatitude.Resize(j, False)
        EventMarkerLongitude.Resize(j, False)
        j = 0
        If moEventMarkers.Count > 0 Then
            For Each loEventMarker As EventMarker In EventMarkers
                EventMarkerIndex.SetValue(loEventMarker.PointIndex.GetValue(), j)
                EventMarkerText.SetValue(loEventMarker.Text.GetValue(), j)
                EventMarkerType.SetValue(CInt(loEventMarker.Type.GetValue()), j)
                EventMarkerLatitude.SetValue(loEventMarker.Latitude.GetValue(), j)
                EventMarkerLongitude.SetValue(loEventMarker.Longitude.GetValue(), j)
                j += 1
            Next
        End If

        'sections
        SectionNames.Resize(Sections.Count, False)
        Dim liNameIndex As Integer
        Dim lsSectionKeys() As String
        If Sections.Count <> 0 Then
            For Each loSect As Section In Sections
                ' Each section type gets the begin and end marker types that
                ' DataFileProcessor.CreateSections reads back. For an undefined section the type
                ' entries keep whatever the resize left there.
                Select Case loSect.Type.GetValue()
                    Case eSectionType.Generic
                        EventMarkerType.SetValue(eEventType.SectionStart, j)
                        EventMarkerType.SetValue(eEventType.SectionStop, j + 1)
                    Case eSectionType.Ignore
                        EventMarkerType.SetValue(eEventType.IgnoreStart, j)
                        EventMarkerType.SetValue(eEventType.IgnoreStop, j + 1)
                    Case eSectionType.Full
                        EventMarkerType.SetValue(eEventType.LeadIn, j)
                        EventMarkerType.SetValue(eEventType.LeadOut, j + 1)
                End Select
                EventMarkerText.SetValue("", j)
                EventMarkerIndex.SetValue(loSect.StartIndex, j)
                EventMarkerLatitude.SetValue(loSect.StartLatitude, j)
                EventMarkerLongitude.SetValue(loSect.StartLongitude, j)
                j += 1
                EventMarkerText.SetValue("", j)
                EventMarkerIndex.SetValue(loSect.StopIndex, j)
                EventMarkerLatitude.SetValue(loSect.StopLatitude, j)
                EventMarkerLongitude.SetValue(loSect.StopLongitude, j)
                j += 1
                SectionNames.SetValue(loSect.Name, liNameIndex)
                liNameIndex += 1
            Next
            lsSectionKeys = (From aoSection In Sections Select aoSection.Key).ToArray()
            SectionKeys.SetValues(lsSectionKeys)
        End If

        ' Thumbnails are stored as PNG bytes. A missing image is stored as an empty array, not
        ' left at its previous bytes.
        If Thumbnail Is Nothing Then
            ThumbnailImage.Resize(0, False)
        Else
            Using loStream As New MemoryStream()
                Thumbnail.Save(loStream, Imaging.ImageFormat.Png)
                ThumbnailImage.SetValues(loStream.ToArray())
            End Using
        End If

        If RouteThumbnail Is Nothing Then
            RouteImage.Resize(0, False)
        Else
            Using loStream As New MemoryStream()
                RouteThumbnail.Save(loStream, Imaging.ImageFormat.Png)
                RouteImage.SetValues(loStream.ToArray())
            End Using
        End If
    End Sub


    ''' <summary>Reverses the order of the data in the data file, inverts the distance data
    ''' accordingly and creates the distance array.</summary>
    Public Sub Reverse()
        ' Suspends notifications so that the many index, distance and coordinate changes below
        ' end in one deferred DataChanged when Ready is set back to True.
        Ready = False

        'Reverse all EventMarkers from DataChannels, etc.
        For Each loEventMarker As EventMarker In EventMarkers
            ' Mirrors each index about the ends of the run. With NumPoints 1000, index 10
            ' becomes 989.
            loEventMarker.PointIndex.SetValue(NumPoints.GetValue() - 1 - loEventMarker.PointIndex.GetValue())
        Next

        'Reverse all sections
        For Each loSection As Section In Sections
            ' Sections are reversed before CreateDistanceArray, which reads the total
            ' section's start index. The new distance array is therefore anchored at the
            ' reversed start.
            loSection.Reverse(NumPoints.GetValue())
        Next

        'Reverse all profile data
        For Each loProfile In Profiles
            loProfile.Elevation.Reverse()
        Next

        ' Distance must be rebuilt before mileposts, because CreateMilepostArray reads the
        ' Distance array.
        CreateDistanceArray()
        CreateMilepostArray()

        'Reverse Coordinates, etc.
        Dim ldTemp As Double = StartLatitude.GetValue
        ' Start and stop coordinates and elevations are swapped so that "start" stays at index
        ' 0 after the data order flips.
        StartLatitude.SetValue(StopLatitude.GetValue)
        StopLatitude.SetValue(ldTemp)

        ldTemp = StartLongitude.GetValue
        StartLongitude.SetValue(StopLongitude.GetValue)
        StopLongitude.SetValue(ldTemp)

        Dim lfTemp As Single = StartElevation.GetValue
        StartElevation.SetValue(StopElevation.GetValue)
        StopElevation.SetValue(lfTemp)

        LoggedCoordinateDistance.Reverse()
        LoggedCoordinateX.Reverse()
        LoggedCoordinateY.Reverse()

        RouteCoordinateX.Reverse()
        RouteCoordinateY.Reverse()
        ' Resize route image to zero
        RouteImage.Resize(0, False)
        Thumbnail = CreateThumbnail(Me)

        AddHistoryItem("Profiles reversed.")
        Ready = True
    End Sub

    ''' <summary>Determines whether the specified file is a valid file type (ADF, PRO, BIN, etc.)</summary>
    ''' <param name="asFile">The file.</param>
    ''' <returns>True if valid, false otherwise.</returns>
    Public Shared Function IsValidFileType(asFile As String) As Boolean
        ' The extension includes the leading dot and is upper-cased, so matching is
        ' case-insensitive. A path without an extension gives an empty string and returns
        ' False. A Nothing path throws, because GetExtension returns Nothing.
        Dim lsExtension As String = Path.GetExtension(asFile).ToUpperInvariant()
        Select Case lsExtension
            Case ".B01", ".ERD", ".BIN", ".ELV", ".ARD", ".ADF", ".LDF", ".PPF", ".PRO", ".TXT", ".RSP"
                Return True
            Case Else
                '.A0X or .P0X where X is 1 thru 9 or 0 thru 99
                If Regex.IsMatch(lsExtension, "^\.A\d$") OrElse _
                   Regex.IsMatch(lsExtension, "^\.A\d\d$") OrElse _
                   Regex.IsMatch(lsExtension, "^\.P\d$") OrElse _
                   Regex.IsMatch(lsExtension, "^\.P\d\d$") Then
                    Return True
                End If
        End Select
        Return False
    End Function

#Region " Functions "
    ''' <summary>Calculates the absolute distance value at the given index.</summary>
    ''' <param name="aIndex">Contains the index value of the absolute distance value expected.</param>
    ''' <param name="aUnit">Specifies the <see cref="UnitOfMeasure">UoM</see> of the distance data.</param>
    ''' <returns>The <see cref="Double">Distance</see> value in <see cref="UnitOfMeasure">UoM</see></returns>
    Public Function GetDistance(ByVal aIndex As Double, ByVal aUnit As eUnit) As Double
        Dim ldDistanceOffset As Double = DistanceOffset.GetValue(aUnit)
        Dim i As Integer = Sections.TotalSection.StartIndex
        Dim lfSampleInterval As Double = SampleInterval.GetValue(aUnit)
        ' Uses the same formula as CreateDistanceArray but in the requested unit. Fractional
        ' indices are allowed, and indices outside the data extrapolate.
        Return ldDistanceOffset + (lfSampleInterval * (aIndex - i))
    End Function


    ''' <summary>Calculates an interpolated milepost value at aIndex.  aIndex may be a fractional value.</summary>
    ''' <param name="aIndex">INdex (or fractional index) of milepost value to be calculated.</param>
    ''' <returns>The milepost at the given index.</returns>
    Public Function GetMilepost(ByVal aIndex As Double) As Double
        ' Linear interpolation between the neighbouring whole indices. Example: index 10.25
        ' with Mileposts[10] = 1.000 and [11] = 1.004 gives 1.001. Whole indices read the
        ' array directly. No bounds check is made.
        Dim lSegStart As Integer = CInt(Math.Floor(aIndex))
        Dim lSegStop As Integer = CInt(Math.Ceiling(aIndex))
        If lSegStart = lSegStop Then Return Mileposts.GetValue(lSegStart)
        Dim lSegStartValue As Double = Mileposts.GetValue(lSegStart)
        Dim lSegment As Double = (Mileposts.GetValue(lSegStop) - lSegStartValue) / (lSegStop - lSegStart)
        Return lSegStartValue + ((aIndex - lSegStart) * lSegment)
    End Function


    ''' <summary>Creates a range of absolute distance values, the starting distance value is equal to zero.</summary>
    ''' <param name="aiStartIndex">Marks where the range of values begins, must be within the range of indexes specified in the metadata.</param>
    ''' <param name="aiStopIndex">Marks where the range of values end, must be within the range of indexes specified in the metadata.</param>
    ''' <param name="aiNewUnit">Specifies the <see cref="UnitOfMeasure">UoM</see> of the distance data.</param>
    ''' <returns>The <see cref="Array">Array of distance values</see> in <see cref="UnitOfMeasure">UoM</see></returns>
    ''' <remarks>To get the milepost indexing simply use the Mileposts data channel, begin and start indexes.</remarks>
    Public Function GetDistanceArray(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer, ByVal aiNewUnit As eUnit) As Double()
        ' Both ends are inclusive. Any out-of-range or inverted range returns an empty array
        ' instead of throwing.
        If aiStartIndex < 0 OrElse aiStartIndex >= Distance.Length OrElse aiStopIndex < aiStartIndex OrElse aiStopIndex >= Distance.Length Then Return {}
        Return Distance.GetValues(aiStartIndex, aiStopIndex, aiNewUnit)
    End Function

    ''' <summary>Returns the dataarray of absolute distance values for a given section.</summary>
    ''' <param name="asSectionKey">Name of the section for which distance is requested. Empty string for the total section.</param>
    ''' <param name="aiNewUnit">Unit of the distance to be returned.</param>
    ''' <returns>Array of returned Distance values.</returns>
    Public Function GetDistanceArray(ByVal asSectionKey As String, ByVal aiNewUnit As eUnit) As Double()
        Dim liStartIndex As Integer
        Dim liStopIndex As Integer
        ' An empty key returns the whole Distance array without the range check.
        If asSectionKey.Length = 0 Then
            GetDistanceArray = Distance.GetValues(aiNewUnit)
        Else
            liStartIndex = Sections.Item(asSectionKey).StartIndex
            liStopIndex = Sections.Item(asSectionKey).StopIndex
            Return GetDistanceArray(liStartIndex, liStopIndex, aiNewUnit)
        End If
    End Function

    ''' <summary>Creates an array of milepost values.</summary>
    ''' <param name="aiStartIndex">Offset from the first data point to get the first milepost value</param>
    ''' <param name="aiStopIndex">Offset from the first data point to get the last milepost value.</param>
    ''' <param name="abMetric">Determines whether the mileposts returned are in metric or imperial units.</param>
    ''' <returns>An array of <see cref="Double">Mileposts</see></returns>
    ''' <remarks>To get the milepost indexing simply use the Mileposts data channel, begin and start indexes.</remarks>
    Public Function GetMilepostArray( _
     ByVal aiStartIndex As Integer, _
     ByVal aiStopIndex As Integer, _
     ByVal abMetric As Boolean) As Double()
        If aiStartIndex < 0 OrElse aiStartIndex >= Mileposts.Length OrElse aiStopIndex < aiStartIndex OrElse aiStopIndex >= Mileposts.Length Then Return {}
        Dim lUnit As eUnit
        If abMetric Then
            lUnit = eUnit.Kilometers
        Else
            lUnit = eUnit.Miles
        End If
        Return Mileposts.GetValues(aiStartIndex, aiStopIndex, lUnit)
    End Function

    ''' <summary>Creates an array of milepost values.</summary>
    ''' <param name="asSectionKey">Name of the section for which milepost array is requested. Empty string for the total section.</param>
    ''' <param name="abMetric">Determines whether the mileposts returned are in metric or imperial units.</param>
    ''' <returns>An array of <see cref="Double">Mileposts</see></returns>
    ''' <remarks>To get the milepost indexing simply use the Mileposts data channel, begin and end indexes.</remarks>
    Public Function GetMilepostArray( _
     ByVal asSectionKey As String, ByVal abMetric As Boolean) As Double()
        Dim liStartIndex As Integer
        Dim liStopIndex As Integer
        If asSectionKey.Length = 0 Then
            ' get data in entire file
            liStartIndex = 0
            ' The whole file is taken as 0..NumPoints - 1. If Mileposts is shorter than
            ' NumPoints, the range check fails and an empty array is returned.
            liStopIndex = NumPoints.GetValue - 1
        Else
            ' get data in given section
            liStartIndex = Sections.Item(asSectionKey).StartIndex
            liStopIndex = Sections.Item(asSectionKey).StopIndex
        End If
        Return GetMilepostArray(liStartIndex, liStopIndex, abMetric)
    End Function


    ''' <summary>Creates an array of elevation or depression values from the specified <see cref="Profile">data channel</see> and
    ''' specified indexes.</summary>
    ''' <param name="asProfileKey">Specifies the <see cref="Profile">data channel</see> associated with the elevation values.</param>
    ''' <param name="aiStartIndex">Specifies where the range of values should begin.</param>
    ''' <param name="aiStopIndex">Specifies where the range of values should end.</param>
    ''' <param name="aiNewUnit">Specifies the <see cref="UnitOfMeasure">UoM</see> of the elevation or depression data.</param>
    ''' <returns>An array of <see cref="Double">Elevation values</see></returns>
    ''' <remarks></remarks>
    Public Function GetElevationArray(ByVal asProfileKey As String, ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer, ByVal aiNewUnit As eUnit) As Single()
        Dim loProfile As Profile = Nothing
        ' An unknown profile key or an out-of-range or inverted index range returns an empty
        ' array. Both ends are inclusive.
        If moProfiles.TryGetValue(asProfileKey, loProfile) AndAlso aiStartIndex >= 0 AndAlso aiStartIndex < loProfile.Elevation.Length AndAlso aiStopIndex >= aiStartIndex AndAlso aiStopIndex < loProfile.Elevation.Length Then Return loProfile.Elevation.GetValues(aiStartIndex, aiStopIndex, aiNewUnit)
        Return {}
    End Function


    ''' <summary></summary>
    ''' <param name="asSectionKey">Profile to get data from </param>
    ''' <param name="aiNewUnit">Unit to apply to data read from file</param>
    ''' <returns>Array of elevation values</returns>
    ''' <remarks>This method provides numeric data after calculations required when profile is reversed in the backend are performed.</remarks>
    Public Function GetElevationArray(ByVal asProfileKey As String, ByVal asSectionKey As String, ByVal aiNewUnit As eUnit) As Single()
        Dim liStartIndex As Integer
        Dim liStopIndex As Integer
        Dim loProfile As Profile = Nothing
        Dim loSection As Section = Nothing
        If asSectionKey.Length = 0 Then
            If Profiles.TryGetValue(asProfileKey, loProfile) Then
                Return loProfile.Elevation.GetValues(aiNewUnit)
            Else : Return {}
            End If
        Else
            If Sections.TryGetValue(asSectionKey, loSection) Then
                liStartIndex = loSection.StartIndex
                liStopIndex = loSection.StopIndex
                Return GetElevationArray(asProfileKey, liStartIndex, liStopIndex, aiNewUnit)
            Else : Return {}
            End If
        End If
    End Function

    ''' <summary></summary>
    ''' <param name="asSectionKey">Profile to get data from </param>
    ''' <param name="aiNewUnit">Unit to apply to data read from file</param>
    ''' <returns>Array of elevation values</returns>
    ''' <remarks>This method provides numeric data after calculations required when profile is reversed in the backend are performed.</remarks>
    Public Function GetElevationArray(ByVal aiProfileType As eChannelType, ByVal asSectionKey As String, ByVal aiNewUnit As eUnit) As Single()
        Dim liStartIndex As Integer
        Dim liStopIndex As Integer
        Dim loSection As Section = Nothing
        ' When no profile has the given type, an empty array is returned.
        Dim loProfile As Profile = moProfiles.ItemByType(aiProfileType)
        If loProfile Is Nothing Then
            Return {}
        ElseIf asSectionKey.Length = 0 Then
            Return loProfile.Elevation.GetValues(aiNewUnit)
        Else
            If Sections.TryGetValue(asSectionKey, loSection) Then
                liStartIndex = loSection.StartIndex
                liStopIndex = loSection.StopIndex
                Return GetElevationArray(loProfile.Key, liStartIndex, liStopIndex, aiNewUnit)
            Else
                Return {}
            End If
        End If
    End Function

    ''' <summary>Takes an index of distance data with the same sample interval and originating from the same
    ''' location as the PRO file and calculates the coordinates of that point on the route map.</summary>
    ''' <param name="aiDistanceIndex">The index of the distance data to use when calculating the coordinate. </param>
    ''' <returns>A <see cref="PointD">PointD Structure</see> that contains the latitude and longitude of the point or <c>Nothing</c>.</returns>
    ''' <remarks></remarks>
    Public Function CoordinateOnRoute(ByVal aiDistanceIndex As Integer) As PointD
        If RouteCoordinateX.Length = 0 OrElse RouteCoordinateY.Length = 0 Then Return Nothing
        ' Distance along the route is pointIndex * sampleInterval in meters, measured from the
        ' route's first vertex. Example: index 400 at 0.25 m is 100 m along the path.
        ' DistanceOffset and the total section start index are not applied here.
        Dim lfSampleInterval As Double = SampleInterval.GetValue(eUnit.Meters)
        Dim ldLongitudes(RouteCoordinateX.Length - 1) As Double
        Dim ldLatitudes(RouteCoordinateY.Length - 1) As Double
        ' RouteCoordinateX holds longitudes and RouteCoordinateY latitudes. Both arrays are
        ' read up to X's upper bound, so they must be the same length.
        For i As Integer = 0 To RouteCoordinateX.UpperBound
            ldLongitudes(i) = RouteCoordinateX.GetValue(i)
            ldLatitudes(i) = RouteCoordinateY.GetValue(i)
        Next
        'assume 4326, otherwise we need to figure out what is there.
        Dim loSourceCS As SpatialReferenceSystem = KnownSpatialReferences.GRS80
        ' The route is projected into the file's own UTMZone and Hemisphere, so that path
        ' lengths come out in meters.
        Dim loTargetCS As SpatialReferenceSystem = KnownSpatialReferences.FromUTMZoneID(UTMZone.GetValue, Hemisphere)
        Dim loResult As ArrayResult = Projection.ArrayConversion(ldLongitudes, ldLatitudes, loSourceCS, loTargetCS)
        If loResult.Result = eConversionResult.Success Then
            Dim loPath As I2DCoordinateSequenceDouble = New ArrayCoordinateSequenceDouble(loResult.X, loResult.Y)
            Dim loPointOnPath As PointOnPathInfo = GeometryUtils.CoordinateOnPath(loPath, aiDistanceIndex * lfSampleInterval, 2.0#)
            loSourceCS = KnownSpatialReferences.FromUTMZoneID(UTMZone.GetValue, Hemisphere)
            loTargetCS = KnownSpatialReferences.GRS80
            Dim loPoint As PointD 'Point in long lat space
            Dim loPointResult As ScalarResult
            ' When the requested distance gives no valid point on the path, the route's last
            ' vertex is used instead.
            If loPointOnPath.Point.IsValid Then 'We got a real point
                loPointResult = Projection.ScalarConversion(loPointOnPath.Point.X, loPointOnPath.Point.Y, loSourceCS, loTargetCS)
            Else 'we didn't get a real point, so we'll just take the last point
                loPointResult = Projection.ScalarConversion(loResult.X.Last, loResult.Y.Last, loSourceCS, loTargetCS)
            End If

            If loPointResult.Result = eConversionResult.Success Then
                loPoint = New PointD(loPointResult.X, loPointResult.Y)
                Return loPoint
            End If
        End If
        ' Returning Nothing yields a default PointD. Callers test IsNotZero before using the
        ' result.
        Return Nothing
    End Function


    ''' <summary>Given an X and Y (in lat-long space), if RouteCoordinateX and RouteCoordinateY exist, return the distance on the profile at which the
    ''' coordinate lies along the profile.</summary>
    ''' <param name="afLatitude"></param>
    ''' <param name="afLongitude"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DistanceOnRoute(ByVal afLatitude As Double, ByVal afLongitude As Double) As Double
        ' Returns 0 only when both route arrays are empty.
        If RouteCoordinateX.Length = 0 AndAlso RouteCoordinateY.Length = 0 Then Return 0
        ' Project route data and given lat-long coordinate to appropriate UTM zone

        Dim ldReturnValue As Double = 0.0#
        Dim ldTotalDistanceConverted As Double
        Dim ldRouteXValues(RouteCoordinateX.UpperBound) As Double
        Dim ldRouteYValues(RouteCoordinateY.UpperBound) As Double
        For i As Integer = 0 To RouteCoordinateX.UpperBound
            ldRouteXValues(i) = RouteCoordinateX.GetValue(i)
            ldRouteYValues(i) = RouteCoordinateY.GetValue(i)
        Next

        ' Unlike CoordinateOnRoute, the UTM zone and hemisphere here are derived from the
        ' route's own longitudes and latitudes, not from the file metadata.
        Dim liUTMZone As Integer = GeoUtils.UTMZoneFromLongitudes(ldRouteXValues)
        Dim leHemisphere As eHemisphere = GeoUtils.HemisphereFromLatitudes(ldRouteYValues)
        Dim loSourceCS As SpatialReferenceSystem = KnownSpatialReferences.GRS80
        Dim loTargetCS As SpatialReferenceSystem = KnownSpatialReferences.FromUTMZoneID(liUTMZone, leHemisphere)
        Dim loResult As ArrayResult = Projection.ArrayConversion(ldRouteXValues, ldRouteYValues, loSourceCS, loTargetCS)
        ' The projection takes longitude first, so the arguments are swapped relative to this
        ' method's parameter order.
        Dim loCoordResult As ScalarResult = Projection.ScalarConversion(afLongitude, afLatitude, loSourceCS, loTargetCS)
        If loResult.Result = eConversionResult.Success AndAlso loCoordResult.Result = eConversionResult.Success Then
            ' Calculate distance between point and nearest vertex on determined route segment 
            ' Sum distance up to determined vertex to get full distance,
            ' then substract distance from closest point on segment to closest vertex.
            ldTotalDistanceConverted = GeometryUtils.DistanceOnPath(loResult.X, loResult.Y, loCoordResult.X, loCoordResult.Y)

            ' The path distance is converted from meters into the Distance unit and measured from
            ' the first distance sample, where the route starts (see CoordinateOnRoute). If
            ' projection or conversion fails, 0 is returned, the same value as an empty route.
            If UnitConversion.ConvertScalar(ldTotalDistanceConverted, ldTotalDistanceConverted, eUnit.Meters, Distance.Unit.ID) Then
                ldReturnValue = Distance.GetValue(0) + ldTotalDistanceConverted
            End If
        End If
        Return ldReturnValue
    End Function


    Public Function RouteAsUTM() As ArrayResult
        ' Returns Nothing only when both route arrays are empty. The conversion result is
        ' returned as is, whether or not it is valid.
        If RouteCoordinateX.Length = 0 AndAlso RouteCoordinateY.Length = 0 Then Return Nothing
        ' Project route data to the file's UTM zone

        Dim ldRouteXValues(RouteCoordinateX.UpperBound) As Double
        Dim ldRouteYValues(RouteCoordinateY.UpperBound) As Double
        For i As Integer = 0 To RouteCoordinateX.UpperBound
            ldRouteXValues(i) = RouteCoordinateX.GetValue(i)
            ldRouteYValues(i) = RouteCoordinateY.GetValue(i)
        Next

        Dim loSourceCS As SpatialReferenceSystem = KnownSpatialReferences.GRS80
        Dim loTargetCS As SpatialReferenceSystem = KnownSpatialReferences.FromUTMZoneID(UTMZone.GetValue, Hemisphere)
        Return Projection.ArrayConversion(ldRouteXValues, ldRouteYValues, loSourceCS, loTargetCS)
    End Function


#End Region

#Region " Subs "

    ''' <summary>Removes all routing data from the profile object.</summary>
    ''' <remarks></remarks>
    Public Sub ClearRoute()
        ' Does nothing unless HasRoute is set. Section coordinates are zeroed and their paths
        ' rebuilt, and DataChanged is raised even while the file is not ready.
        If HasRoute Then
            HasRoute = False
            RouteCoordinateX.Resize(0, False)
            RouteCoordinateY.Resize(0, False)
            If RouteThumbnail IsNot Nothing Then RouteThumbnail.Dispose()
            RouteThumbnail = Nothing
            For Each loSection As Section In Sections
                loSection.StartLatitude = 0
                loSection.StartLongitude = 0
                loSection.StopLatitude = 0
                loSection.StopLongitude = 0
                loSection.CreatePath(Me)
            Next
            RaiseEvent DataChanged(Me.Key.GetValue())
        End If
    End Sub


    ''' <summary>Takes arrays of latitudes and longitudes and stores them as the route of this profile, then updates the
    ''' coordinates of the sections and event markers.</summary>
    ''' <param name="aLatitudes"></param>
    ''' <param name="aLongitudes"></param>
    ''' <remarks></remarks>
    Public Sub SetRoute(ByVal aLatitudes() As Double, ByVal aLongitudes() As Double, ByVal abUpdateEventsAndSections As Boolean)
        Ready = False
        ' Longitudes go to X and latitudes to Y, matching what CoordinateOnRoute and
        ' DistanceOnRoute read.
        RouteCoordinateX.SetValues(aLongitudes)
        RouteCoordinateY.SetValues(aLatitudes)

        ' Sets HasRoute from the new arrays. ClearRoute only acts when HasRoute is True.
        ValidateCoordinates()

        Dim loCoordinate As PointD
        ' True overwrites all section and event marker coordinates from the route. False fills
        ' only those without valid coordinates. In both modes, a coordinate the route cannot
        ' supply leaves the existing value in place.
        If abUpdateEventsAndSections Then
            For Each section As Section In Sections
                loCoordinate = CoordinateOnRoute(section.StartIndex)
                If loCoordinate.IsNotZero Then
                    section.StartLatitude = loCoordinate.Y
                    section.StartLongitude = loCoordinate.X
                End If
                loCoordinate = CoordinateOnRoute(section.StopIndex)
                If loCoordinate.IsNotZero Then
                    section.StopLatitude = loCoordinate.Y
                    section.StopLongitude = loCoordinate.X
                End If
                section.CreatePath(Me)
            Next
        Else
            For Each section As Section In Sections
                If Not section.HasValidStartCoordinates() Then
                    loCoordinate = CoordinateOnRoute(section.StartIndex)
                    If loCoordinate.IsNotZero Then
                        section.StartLatitude = loCoordinate.Y
                        section.StartLongitude = loCoordinate.X
                    End If
                End If
                If Not section.HasValidStopCoordinates() Then
                    loCoordinate = CoordinateOnRoute(section.StopIndex)
                    If loCoordinate.IsNotZero Then
                        section.StopLatitude = loCoordinate.Y
                        section.StopLongitude = loCoordinate.X
                    End If
                End If
                section.CreatePath(Me)
            Next
        End If

        For Each loEvent As EventMarker In From aoEvent As EventMarker In EventMarkers Where Not aoEvent.HasCoordinates OrElse abUpdateEventsAndSections
            loCoordinate = CoordinateOnRoute(loEvent.PointIndex.GetValue)
            If loCoordinate.IsNotZero Then loEvent.SetCoordinates(loCoordinate.X, loCoordinate.Y)
        Next
        ' The deferred notifications are flushed first. DataChanged is then raised again
        ' unconditionally.
        Ready = True
        RaiseEvent DataChanged(Me.Key.GetValue())
    End Sub


    ''' <summary>Updates the <see cref="Length"/> and <see cref="EffectiveLength"/> from the total section.</summary>
    ''' <remarks>This method should be considered if any part of the DataFile is changed that will change the return value of GetLength, ie 
    ''' if NumPoints, end distance or distance offset is changed.</remarks>
    Friend Sub UpdateLengths()
        ' Without a total section, nothing is updated and Length and EffectiveLength keep
        ' their previous values.
        Dim loTotalSection As Section = Sections.TotalSection
        If loTotalSection Is Nothing Then Return
        Length.InitializeUnits(Distance.Unit.ID)
        Dim ldLength As Double
        ' Length spans indices, not points. A total section of 0..4000 at a 0.25 ft interval
        ' gives 4000 * 0.25 = 1000 ft, converted from the interval's unit into the Distance
        ' unit.
        ldLength = (loTotalSection.StopIndex - loTotalSection.StartIndex) * SampleInterval.GetValue()
        UnitConversion.ConvertScalar(ldLength, ldLength, SampleInterval.Unit.ID, Distance.Unit.ID)
        Length.SetValue(CSng(ldLength))
        NotifyPropertyChanged("Length")
        ' Only Ignore sections are collected, and they are the ranges subtracted from the
        ' effective length. With none, EffectiveLength equals Length.
        Dim loCurveSections As New List(Of Section)(From aoItem In Sections Where aoItem.Type.GetValue() = eSectionType.Ignore)
        EffectiveLength.InitializeUnits(Distance.Unit.ID)
        If loCurveSections.Count = 0 Then
            EffectiveLength.SetValue(Length.GetValue())
            NotifyPropertyChanged("EffectiveLength")
            Return
        End If
        Dim loSection As Section
        'if section 1.begin != total.section1.begin
        '     Create Section 1 with total.begin, section1.begin 
        If loTotalSection.StartIndex <> 0 Then
            loSection = New Section
            loSection.StartIndex = 0
            loSection.StopIndex = loTotalSection.StartIndex
            loCurveSections.Add(loSection)
        End If

        'if Section.end != total.section.end
        '     Create Section with total.end, section.end
        If loTotalSection.StopIndex <> NumPoints.GetValue() - 1 Then
            loSection = New Section
            loSection.StartIndex = loTotalSection.StopIndex
            loSection.StopIndex = NumPoints.GetValue() - 1
            loCurveSections.Add(loSection)
        End If
        'Section Array builder.
        Dim loSections As New List(Of Section)(loCurveSections.Count)
        Dim lbFound As Boolean
        Dim loNewSection As Section
        ' Merges candidates in order into loSections. A candidate that overlaps the start or
        ' the stop of a merged range widens that range. Only the first merged range it touches
        ' is widened. A candidate that touches none is copied in as a new range. The
        ' collection sections are never modified, only fresh Section objects.
        For Each loCurveSect As Section In loCurveSections
            lbFound = False
            For Each loSect As Section In loSections
                'If loCurveSect starts before loSect, but ends at or after its start.
                If loCurveSect.StartIndex < loSect.StartIndex AndAlso loCurveSect.StopIndex >= loSect.StartIndex Then
                    loSect.StartIndex = loCurveSect.StartIndex
                    lbFound = True
                End If
                'If loCurveSect ends after loSect, but the loCurveSect starts before or at the end.
                If loCurveSect.StopIndex > loSect.StopIndex AndAlso loCurveSect.StartIndex <= loSect.StopIndex Then
                    loSect.StopIndex = loCurveSect.StopIndex
                    lbFound = True
                End If
                'If loCurveSect lies within loSect.
                If loCurveSect.StartIndex >= loSect.StartIndex AndAlso loCurveSect.StopIndex <= loSect.StopIndex Then lbFound = True
                If lbFound Then Exit For
            Next
            If Not lbFound Then
                loNewSection = New Section
                loNewSection.StartIndex = loCurveSect.StartIndex
                loNewSection.StopIndex = loCurveSect.StopIndex
                loSections.Add(loNewSection)
            End If

        Next

        Dim liEffectiveLength As Integer = loTotalSection.StopIndex - loTotalSection.StartIndex
        For Each loSect As Section In loSections
            ' Subtracts each merged range clipped to the total section. Example: total
            ' 100..900 and a road opening 50..150 merged with the leading stretch 0..100 gives
            ' 0..150. It subtracts min(150, 900) - max(0, 100) = 50, leaving 800 - 50 = 750
            ' samples. A range lying wholly before or after the total section clips to zero.
            liEffectiveLength -= Math.Max(0, Math.Min(loSect.StopIndex, loTotalSection.StopIndex) - Math.Max(loSect.StartIndex, loTotalSection.StartIndex))
        Next

        ' The effective sample count is scaled and converted the same way as Length, so both
        ' end up in the Distance unit.
        ldLength = liEffectiveLength * SampleInterval.GetValue()
        UnitConversion.ConvertScalar(ldLength, ldLength, SampleInterval.Unit.ID, Distance.Unit.ID)
        EffectiveLength.SetValue(CSng(ldLength))
        NotifyPropertyChanged("EffectiveLength")
    End Sub

    Private Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName()> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region
#End Region

#Region " Function Methods "


    ''' <summary>Adds a <see cref="Section"/> to the collection of sections.</summary>
    ''' <param name="aoSection">The section to be placed in the collection.</param>
    Public Sub AddSection(ByVal aoSection As Section)
        ' Indices past the last point are clamped to NumPoints - 1, which is -1 for an empty
        ' file. Coordinates are refreshed, and the path is rebuilt, only when a clamped index
        ' gets a point from the route.
        Dim liMaxIndex As Integer = NumPoints.GetValue - 1
        Dim loCoordinate As PointD
        Dim lbChanged As Boolean                'Decide whether to create path if section is out of range
        If aoSection.StartIndex > liMaxIndex Then 'Adjust section to fit within file
            aoSection.StartIndex = liMaxIndex
            loCoordinate = CoordinateOnRoute(aoSection.StartIndex)
            If loCoordinate.IsNotZero Then
                aoSection.StartLatitude = CSng(loCoordinate.Y)
                aoSection.StartLongitude = CSng(loCoordinate.X)
                lbChanged = True
            End If
        End If
        If aoSection.StopIndex > liMaxIndex Then 'Adjust section to fit within file
            aoSection.StopIndex = liMaxIndex
            loCoordinate = CoordinateOnRoute(aoSection.StopIndex)
            If loCoordinate.IsNotZero Then
                aoSection.StopLatitude = CSng(loCoordinate.Y)
                aoSection.StopLongitude = CSng(loCoordinate.X)
                lbChanged = True
            End If
        End If

        If lbChanged Then aoSection.CreatePath(Me)
        ' Adding raises CollectionChanged, which updates lengths and raises SectionAdded
        ' before the sort runs.
        Sections.Add(aoSection)
        Sections.Sort()
    End Sub

    ''' <summary>Returns the metadata property with the given ID, including the low precision coordinate properties
    ''' that are not part of the <see cref="Metadata"/> collection.</summary>
    ''' <param name="id"></param>
    ''' <returns>The <see cref="IProperty"/> if found, otherwise <c>Nothing</c>.</returns>
    ''' <remarks></remarks>
    Public Function GetMetadataItem(ByVal id As Integer) As IProperty
        ' The low-precision IDs return the private fields. The two legacy key IDs are
        ' redirected to their current IDs. Everything else, including UTMGridNumber,
        ' UTMNorthSouth and NumberSectionRoutes, is looked up in Metadata under the unchanged
        ' ID, and the result is Nothing when it is absent.
        Dim loVersionEntry As IProperty = Nothing
        Select Case id
            Case eMetadata.StartLatitude
                loVersionEntry = StartLatitudeLowPrecision
            Case eMetadata.StartLongitude
                loVersionEntry = StartLongitudeLowPrecision
            Case eMetadata.StopLatitude
                loVersionEntry = StopLatitudeLowPrecision
            Case eMetadata.StopLongitude
                loVersionEntry = StopLongitudeLowPrecision
            Case eMetadata.EventMarkerLatitude
                loVersionEntry = EventMarkerLatitudeLowPrecision
            Case eMetadata.EventMarkerLongitude
                loVersionEntry = EventMarkerLongitudeLowPrecision
            Case eMetadata.LoggedCoordinateX
                loVersionEntry = LoggedCoordinateXLowPrecision
            Case eMetadata.LoggedCoordinateY
                loVersionEntry = LoggedCoordinateYLowPrecision
            Case eMetadata.LoggedCoordinateDistance
                loVersionEntry = LoggedCoordinateDistanceLowPrecision
            Case eMetadata.RouteCoordinateX
                loVersionEntry = RouteCoordinateXLowPrecision
            Case eMetadata.RouteCoordinateY
                loVersionEntry = RouteCoordinateYLowPrecision
            Case eMetadata.UTMGridNumber, eMetadata.UTMNorthSouth, eMetadata.NumberSectionRoutes
            Case eMetadata.LegacyDefaultSectionKey
                id = eMetadata.DefaultSectionKey
            Case eMetadata.LegacyOriginalFileKey
                id = eMetadata.OriginalFileKey
        End Select

        If loVersionEntry Is Nothing Then
            Metadata.TryGetValue(id, loVersionEntry)
        End If
        Return loVersionEntry
    End Function
#End Region

    Public Sub ValidateCoordinates()
        ' HasRoute needs both route arrays to be non-empty. Data counts as mappable if there
        ' is a route, either valid endpoint, or any event marker with a valid latitude and
        ' longitude.
        HasRoute = RouteCoordinateX.Length > 0 AndAlso RouteCoordinateY.Length > 0
        HasValidStartCoordinate = GeoUtils.IsValidLatitude(StartLatitude.GetValue()) AndAlso GeoUtils.IsValidLongitude(StartLongitude.GetValue())
        HasValidStopCoordinate = GeoUtils.IsValidLatitude(StopLatitude.GetValue()) AndAlso GeoUtils.IsValidLongitude(StopLongitude.GetValue())
        HasMappableData = HasRoute OrElse HasValidStartCoordinate OrElse HasValidStopCoordinate
        If Not HasMappableData Then HasMappableData = EventMarkers.Any(Function(item) GeoUtils.IsValidLatitude(item.Latitude.GetValue()) AndAlso GeoUtils.IsValidLongitude(item.Longitude.GetValue()))
    End Sub

End Class

' Describes one surveyed stretch of a data file by its sample index range, start and stop
' coordinates, section type and an optional route polyline. Changes to Name, StartIndex, StopIndex
' and Type raise PropertyChanged; Key, the coordinates and the route change silently. CreatePath
' derives the route by projecting the file's full route into its UTM zone, cutting it between the
' points that lie sample-interval times the start and stop index along it, and projecting the
' piece back. Reverse mirrors indices, coordinates and route for a file read in the opposite
' direction.
Imports LORDATIX.GeoFramework
Imports LORDATIX.Geometry
Imports LORDATIX.Properties
Imports LORDATIX.Units

''' <summary>Represents a survey section within a C file.</summary>
Public NotInheritable Class Section : Implements Collections.IKey(Of String), ITypedNotifyPropertyChanged(Of Section)

#Region "Events"

#Region "PropertyChanged"
    Public Event PropertyChanged(sender As Section, e As System.ComponentModel.PropertyChangedEventArgs) Implements ITypedNotifyPropertyChanged(Of Section).PropertyChanged
#End Region

#End Region

#Region "Public Properties"

    Public Property Key As String Implements Collections.IKey(Of String).Key

#Region "Name"
    Private msName As String
    Public Property Name As String
        Get
            Return msName
        End Get
        Set
            msName = Value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Name"))
        End Set
    End Property
#End Region

#Region "StartIndex"
    Private miStartIndex As Integer
    Property StartIndex() As Integer
        Get
            Return miStartIndex
        End Get
        Set(ByVal Value As Integer)
            miStartIndex = Value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("StartIndex"))
        End Set
    End Property
#End Region

#Region "StopIndex"
    Private miStopIndex As Integer
    Property StopIndex() As Integer
        Get
            Return miStopIndex
        End Get
        Set(ByVal Value As Integer)
            miStopIndex = Value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("StopIndex"))
        End Set
    End Property
#End Region

#Region "Start/Stop Coords"
    Public Property StartLatitude As Double
    Public Property StartLongitude As Double
    Public Property StopLatitude As Double
    Public Property StopLongitude As Double
#End Region

#Region "Length"
    ''' <summary>
    ''' Both ends count, so StartIndex 10 and StopIndex 14 give a length of 5.
    ''' </summary>
    Public ReadOnly Property Length As Integer
        Get
            Return (miStopIndex - miStartIndex) + 1
        End Get
    End Property
#End Region

#Region "Type"
    ''' <summary>
    ''' Starts with value 0; the parameterless constructor hooks its ValueChanged so type changes
    ''' surface as PropertyChanged with the name "Type".
    ''' </summary>
    Private _Type As New SectionType(0)
    Public ReadOnly Property Type() As SectionType
        Get
            Return _Type
        End Get
    End Property

    Private Sub Type_ValueChanged(ByVal aiID As Integer)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Type"))
    End Sub
#End Region

#Region "Route"
    Private moRoute() As PointD
    Public ReadOnly Property Route() As PointD()
        Get
            Return moRoute
        End Get
    End Property
#End Region

#End Region

#Region "Constructors"
    ''' <summary>Creates a new Section object with default values.</summary>
    Public Sub New()
        ' Attached in the default constructor so that the copy constructor, which chains here,
        ' gets it too.
        AddHandler Type.ValueChanged, AddressOf Type_ValueChanged
    End Sub

    ''' <summary>Creates a new Section object by cloning values from the specified section.</summary>
    ''' <remarks>This constructor clones values of the specified object into a new object,
    ''' generating a new, unique key for the new object.</remarks>
    Public Sub New(ByVal aoSection As Section)

        Me.New()

        ' The copy gets its own key rather than the source's, so both can sit in one keyed
        ' collection.
        Key = Guid.NewGuid().ToString("D")
        Name = aoSection.Name
        StartIndex = aoSection.StartIndex
        StopIndex = aoSection.StopIndex
        StartLatitude = aoSection.StartLatitude
        StartLongitude = aoSection.StartLongitude
        StopLatitude = aoSection.StopLatitude
        StopLongitude = aoSection.StopLongitude
        Type.SetValue(aoSection.Type.GetValue)
        ' Copies the route into a new array so that reversing or rebuilding either section's array
        ' leaves the other's alone; a missing or empty source route leaves moRoute as Nothing.
        If aoSection.Route?.Length > 0 Then
            ReDim moRoute(aoSection.Route.Length - 1)
            aoSection.Route.CopyTo(moRoute, 0)
        End If

    End Sub

#End Region

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Sub CreatePath(aoFile As DataFile)

        ' A path needs at least two route points and valid start and stop coordinates; otherwise
        ' execution falls through to clearing the route.
        If aoFile.RouteCoordinateX.Length() > 1 AndAlso
               aoFile.RouteCoordinateY.Length() > 1 AndAlso
               HasValidStartCoordinates() AndAlso
               HasValidStopCoordinates() Then

            Dim lX(), lY() As Double
            ' Sample spacing in meters, so index times spacing is a distance along the projected
            ' path; with 0.5 m spacing, StartIndex 100 lies 50 m from the route's first point.
            Dim ldSampleInterval As Double = aoFile.SampleInterval.GetValue(eUnit.Meters)

            ReDim lX(aoFile.RouteCoordinateX.Length() - 1)
            ReDim lY(aoFile.RouteCoordinateY.Length() - 1)
            For liIndex As Integer = 0 To aoFile.RouteCoordinateX.UpperBound
                lX(liIndex) = aoFile.RouteCoordinateX.GetValue(liIndex)
                lY(liIndex) = aoFile.RouteCoordinateY.GetValue(liIndex)
            Next

            Dim loPath() As PointD
            Dim loStartPoint As PointD
            Dim loStopPoint As PointD

            Dim loOldSRS As SpatialReferenceSystem = KnownSpatialReferences.GRS80()
            ' The route is projected from geographic GRS80 into the file's UTM zone so distances
            ' along it are in meters.
            Dim loNewSRS As SpatialReferenceSystem = KnownSpatialReferences.FromUTMZoneID(aoFile.UTMZone.GetValue(), aoFile.Hemisphere)

            Dim loResult As ArrayResult = Projection.ArrayConversion(lX, lY, loOldSRS, loNewSRS)

            If loResult.Result = eConversionResult.Success Then
                Dim loTempChain = New ArrayCoordinateSequenceDouble(loResult.X, loResult.Y)
                loStartPoint = GeometryUtils.CoordinateOnPath(loTempChain, ldSampleInterval * Me.StartIndex, 0D).Point()
                loStopPoint = GeometryUtils.CoordinateOnPath(loTempChain, ldSampleInterval * Me.StopIndex, 0D).Point()
                ' When the stop distance lands beyond the end of the path the point is not valid,
                ' so the last route point is used as the stop point.
                If Not loStopPoint.IsValid() Then
                    loStopPoint = New PointD(loResult.X.Last(), loResult.Y.Last())
                End If

                'create the subset of the route path
                loOldSRS = KnownSpatialReferences.FromUTMZoneID(aoFile.UTMZone.GetValue(), aoFile.Hemisphere)
                loNewSRS = KnownSpatialReferences.GRS80()

                ' Extracts the part of the projected route running from the start point to the
                ' stop point.
                loPath = GeometryUtils.CreateSubPath(loResult.X, loResult.Y, loStartPoint.X, loStartPoint.Y, loStopPoint.X, loStopPoint.Y, False)
                'convert the generated path back to geographic coordinates.
                ReDim lX(loPath.Length() - 1)
                ReDim lY(loPath.Length() - 1)
                For liIndex As Integer = 0 To loPath.Length() - 1
                    lX(liIndex) = loPath(liIndex).X()
                    lY(liIndex) = loPath(liIndex).Y()
                Next

                Dim loSubPathResult As ArrayResult = Projection.ArrayConversion(lX, lY, loOldSRS, loNewSRS)

                ' If the back-projection fails the projected sub-path is dropped and the route is
                ' cleared below.
                If loSubPathResult.Result = eConversionResult.Success Then
                    For liIndex As Integer = 0 To loSubPathResult.X.Length() - 1
                        loPath(liIndex).X = loSubPathResult.X(liIndex)
                        loPath(liIndex).Y = loSubPathResult.Y(liIndex)
                    Next
                    moRoute = loPath
                    Return
                End If
            End If

        End If

        ' Reached on every failure path, so an old route never survives a failed rebuild.
        moRoute = Nothing

    End Sub

#Region "Start/Stop Coords Valid"
    Public Function HasValidStartCoordinates() As Boolean
        Return GeoUtils.IsValidLatitude(StartLatitude) AndAlso
                GeoUtils.IsValidLongitude(StartLongitude)
    End Function

    Public Function HasValidStopCoordinates() As Boolean
        Return GeoUtils.IsValidLatitude(StopLatitude) AndAlso
                GeoUtils.IsValidLongitude(StopLongitude)
    End Function
#End Region

#Region "Reverse"
    ''' <summary>Reverses the direction of the section 
    ''' (used when datafiles are created in the opposite direction).</summary>
    Friend Sub Reverse(ByVal aiPointCount As Integer)
        ' Both old indices are saved first because setting StartIndex changes the value StopIndex
        ' is computed from.
        Dim liStartIndex As Integer = StartIndex
        Dim liStopIndex As Integer = StopIndex

        ' Mirrors the range so it covers the same samples counted from the other end: with 100
        ' points, 10 to 20 becomes 79 to 89.
        StartIndex = aiPointCount - 1 - liStopIndex
        StopIndex = aiPointCount - 1 - liStartIndex
        Dim ldblTempVal As Double = StartLatitude
        StartLatitude = StopLatitude
        StopLatitude = ldblTempVal
        ldblTempVal = StartLongitude
        StartLongitude = StopLongitude
        StopLongitude = ldblTempVal

        ' The route points are turned around to match the swapped start and stop.
        If moRoute IsNot Nothing Then Array.Reverse(moRoute)

    End Sub
#End Region

#Region "Overlap Functions"
    ''' <summary>
    ''' Both ends are inclusive.
    ''' </summary>
    Public Overloads Function Contains(aLocation As Integer) As Boolean
        Return (aLocation >= Me.StartIndex() AndAlso aLocation <= Me.StopIndex())
    End Function

    ''' <summary>
    ''' Lets fractional locations be tested: with StopIndex 14, 14.5 lies outside the section.
    ''' </summary>
    Public Overloads Function Contains(aLocation As Double) As Boolean
        Return (aLocation >= Me.StartIndex() AndAlso aLocation <= Me.StopIndex())
    End Function
#End Region

End Class

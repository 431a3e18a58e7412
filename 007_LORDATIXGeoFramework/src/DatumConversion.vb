' Converts X/Y coordinates between WGS1984 geographic, UTM, Web Mercator, NAD83 State Plane and
' Minnesota county systems using DotSpatial reprojection. There are two kinds of public entry
' point. The Convert overloads take a pair of ConversionParameters and dispatch on their
' coordinate systems; the other methods name a fixed source and target. Each side is resolved to a
' ProjectionInfo through GetStatePlaneProjection, GetUTMProjection, GetMnCountyProjection or a
' fixed KnownCoordinateSystems member. The points then go to ScalarConversion or ArrayConversion,
' which pack them into DotSpatial's interleaved XY buffer, reproject in place, unpack them, and
' return reprojection errors in the result's Exception field. The only shared state is the State
' Plane zone table, loaded lazily from an embedded resource under a lock on first read of
' NAD83Zones.
Imports DotSpatial.Projections
Imports System.Globalization
Imports System.IO
Imports System.Reflection

''' <summary>
''' Holds only shared members; the private constructor keeps callers from creating instances, so
''' every conversion is called on the type itself.
''' </summary>
Public NotInheritable Class DatumConversion

    '' summary>
    ' '' Contains the NAD83 State Plane Zone look-up
    '' </summary>
    Private Shared moNAD83Zones As Dictionary(Of Integer, Tuple(Of Integer, String))

    ''' <summary>
    ''' Lock object for the lazy load, so concurrent first reads of NAD83Zones do not each build the
    ''' table.
    ''' </summary>
    Private Shared ReadOnly moPadLock As New Object

    Private Sub New()
        '' Hides the default constructor
    End Sub

    ''' <summary>
    ''' Reads the embedded resource line by line. Each line must start with a four-digit zone, one
    ''' separator character, then the zone name, so a line "1234 Abc Def" becomes key 1234 with
    ''' tuple (1234, "Abc Def"). A repeated zone makes Dictionary.Add throw. A line shorter than
    ''' five characters, or one with a non-numeric prefix, makes Substring or CInt throw. The
    ''' exception leaves the read and goes to the caller of NAD83Zones.
    ''' </summary>
    Private Shared Sub LoadNAD83Zones()

        ' GetManifestResourceStream returns Nothing when no resource has this exact name, and
        ' StreamReader then throws, so the name must match the assembly's default namespace plus
        ' the file name.
        Using loFile As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("LORDATIX.GeoFramework.NAD83Zones.dat")

            ' The table is assigned before any line is read. A read that throws part way therefore
            ' leaves a non-Nothing, partly filled dictionary, which the property's Nothing check
            ' will not reload.
            moNAD83Zones = New Dictionary(Of Integer, Tuple(Of Integer, String))

            Using loReader As New StreamReader(loFile)
                Do Until loReader.EndOfStream

                    Dim lsLine As String = loReader.ReadLine()
                    ' Characters 0 to 3 hold the zone; CInt accepts leading zeros, so "0401"
                    ' yields 401.
                    Dim liSPZone As Integer = CInt(lsLine.Substring(0, 4))

                    ' Substring(5) skips the separator at index 4. The name keeps its inner
                    ' spaces, which GetStatePlaneProjection strips when it builds a DotSpatial
                    ' member name.
                    moNAD83Zones.Add(liSPZone, Tuple.Create(Of Integer, String)(liSPZone, lsLine.Substring(5)))

                Loop
            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Contains the NAD83 State Plane Zone look-up
    ''' </summary>
    Public Shared ReadOnly Property NAD83Zones As IReadOnlyDictionary(Of Integer, Tuple(Of Integer, String))
        Get
            ' The Nothing check and the load run under the same lock, so only the first caller
            ' loads and any concurrent caller waits until the table is complete.
            SyncLock moPadLock
                If moNAD83Zones Is Nothing Then LoadNAD83Zones()
            End SyncLock

            ' Returned outside the lock; after the first load the field is not reassigned. Callers
            ' see the Dictionary only through the read-only interface.
            Return moNAD83Zones
        End Get
    End Property

    ''' <summary>
    ''' Gives the one-letter suffix used in DotSpatial's UTM member names: zone 15 with North
    ''' becomes "WGS1984UTMZone15N" in GetUTMProjection. Only North and South have a case.
    ''' </summary>
    Private Shared Function HemisphereToShortString(ByVal Value As eHemisphere) As String
        Select Case Value
            Case eHemisphere.North
                Return "N"
            Case eHemisphere.South
                Return "S"
        End Select
    End Function

    ''' <summary>
    ''' Returns the NAD83 State Plane projection for a zone number. Listed zones map straight to
    ''' named KnownCoordinateSystems members; any other zone is looked up in NAD83Zones and turned
    ''' into a member name for GetProjection. An unknown zone throws ArgumentOutOfRangeException
    ''' here, before any Try in the conversion helpers. Every public conversion that takes a State
    ''' Plane zone therefore passes that exception to its caller instead of returning a result.
    ''' </summary>
    Public Shared Function GetStatePlaneProjection(ByVal aiSPZone As Integer) As ProjectionInfo

        '========================================================================='
        'SP projections labeled with NAD1983 in DotSpatial 1.3 and newer
        '========================================================================='

        Select Case aiSPZone
            ' VB reads 0401 as the integer 401, so callers pass 401. Zones listed in this Select
            ' are returned without reading NAD83Zones, so they do not depend on the embedded
            ' resource.
            Case 0401
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaIFIPS0401
            Case 0402
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaIIFIPS0402
            Case 0403
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaIIIFIPS0403
            Case 0404
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaIVFIPS0404
            Case 0405
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaVFIPS0405
            Case 0406
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneCaliforniaVIFIPS0406
            Case 1600
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneKentuckyFIPS1600
            Case 1801
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneMaineEastFIPS1801
            Case 1802
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlaneMaineWestFIPS1802
            Case 1811
                ' Zones 1811 to 1813 map to the Maine 2000 members. Their names have no
                ' "NAD1983StatePlane" prefix or FIPS suffix, so the name built in the Case Else
                ' branch could not reach them.
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983Maine2000EastZone
            Case 1812
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983Maine2000CentralZone
            Case 1813
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983Maine2000WestZone
            Case 5200
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.NAD1983StatePlanePuertoRicoVirginIslandsFIPS5200
            Case Else
                ' Declared outside the loop so it still holds the last visited entry after the For
                ' Each ends.
                Dim loData As Tuple(Of Integer, String)
                ' Linear scan of the values. Because each Item1 equals its key, this finds the
                ' entry that a key lookup would find.
                For Each loData In NAD83Zones.Values
                    If loData.Item1 = aiSPZone Then Exit For
                Next
                ' There are two ways to miss. An empty table never assigns loData, so it stays
                ' Nothing. A full scan without a match leaves loData on the last entry, whose
                ' Item1 differs from the requested zone.
                If loData Is Nothing OrElse loData.Item1 <> aiSPZone Then Throw New ArgumentOutOfRangeException("aiSPZone")
                ' Builds the member name from the table entry: (1234, "Abc Def") gives
                ' "NAD1983StatePlaneAbcDefFIPS1234". The "0000" format pads a three-digit zone
                ' such as 401 to "0401", and the invariant culture keeps the digits plain.
                Return KnownCoordinateSystems.Projected.StatePlaneNad1983.GetProjection("NAD1983StatePlane" & loData.Item2.Replace(" ", "") & "FIPS" & loData.Item1.ToString("0000", CultureInfo.InvariantCulture))
        End Select

    End Function

    ''' <summary>
    ''' Builds the DotSpatial UTM WGS1984 member name from zone and hemisphere. Zone 9 South gives
    ''' "WGS1984UTMZone9S", because the invariant ToString adds no leading zero.
    ''' </summary>
    Private Shared Function GetUTMProjection(ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ProjectionInfo

        Return KnownCoordinateSystems.Projected.UtmWgs1984.GetProjection("WGS1984UTMZone" & aiUTMZone.ToString(CultureInfo.InvariantCulture) & HemisphereToShortString(aiHemisphere))

    End Function

    ''' <summary>
    ''' Uses the enum member's name as written, so a member named Foo resolves to
    ''' "NAD1983HARNAdjMNFooMeters". Renaming an eMinnesotaCounty member changes which projection is
    ''' requested.
    ''' </summary>
    Private Shared Function GetMnCountyProjection(ByVal aiCounty As eMinnesotaCounty) As ProjectionInfo

        Return KnownCoordinateSystems.Projected.MinnesotaCounties.GetProjection("NAD1983HARNAdjMN" & aiCounty.ToString & "Meters")

    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Reprojects n points in one DotSpatial call, where n is afX.Length. X and Y are interleaved
    ''' into one buffer and a zero Z buffer of length n goes alongside. ReprojectPoints rewrites the
    ''' XY buffer in place, and the loop after it splits the buffer back out. afY must hold at least
    ''' n values. An index error or a reprojection error is caught and returned in a new ArrayResult
    ''' that has only Exception set.
    ''' </summary>
    Private Shared Function ArrayConversion(ByVal afX() As Double, ByVal afY() As Double,
                                            ByVal aoSourceProjection As ProjectionInfo, ByVal aoTargetProjection As ProjectionInfo) As ArrayResult

        Try
            'Set up for DotSpatial 1.3
            Dim laXY((afX.Length * 2) - 1) As Double
            ' One Z slot per point. Its length drives both loops and is the point count passed to
            ' DotSpatial.
            Dim laZ(afX.Length - 1) As Double
            ' j walks the interleaved buffer: X values land on even slots and Y values on odd
            ' slots, so afX={1,2} with afY={3,4} gives laXY={1,3,2,4}.
            Dim j As Integer = -1
            ' Sized from afX.Length, so any extra values in afY are ignored.
            Dim loReturn As New ArrayResult(afX.Length)

            For i As Integer = 0 To laZ.Length - 1
                j += 1
                laXY(j) = afX(i) 'X
                j += 1
                laXY(j) = afY(i) 'Y
            Next

            ' Start index 0 and count laZ.Length cover every point. After the call, laXY holds
            ' target coordinates in the same even/odd layout.
            Reproject.ReprojectPoints(laXY, laZ, aoSourceProjection, aoTargetProjection, 0, laZ.Length)
            ' Reset to -1 so the unpacking loop reads the buffer in the same order the packing
            ' loop wrote it.
            j = -1

            For i As Integer = 0 To laZ.Length - 1
                j += 1
                loReturn.X(i) = laXY(j) 'X
                j += 1
                loReturn.Y(i) = laXY(j) 'Y
            Next

            ' Reached only when packing, reprojection and unpacking all completed.
            loReturn.Result = eConversionResult.Success

            Return loReturn
        Catch loError As Exception
            ' The error path builds a new result, so none of the partly unpacked coordinates are
            ' returned; Result keeps its default value.
            Dim loReturn As New ArrayResult
            loReturn.Exception = loError
            Return loReturn
        End Try

    End Function

    ''' <summary>
    ''' Single-point form of ArrayConversion: a two-slot XY buffer and one Z slot go through the
    ''' same ReprojectPoints call with a count of 1. A DotSpatial error is stored in Exception, and
    ''' X, Y and Result then keep the values they had when loReturn was declared.
    ''' </summary>
    Private Shared Function ScalarConversion(ByVal afX As Double, ByVal afY As Double,
                                             ByVal aoSourceProjection As ProjectionInfo, ByVal aoTargetProjection As ProjectionInfo) As ScalarResult

        ' create arrays to hold coordinate
        Dim laXY(1) As Double
        Dim laZ(0) As Double 'dotspatial does not support zs'
        laXY(0) = afX 'X
        laXY(1) = afY 'Y

        Dim loReturn As ScalarResult
        Try
            ' Count 1 reprojects just the one pair; afterwards laXY(0) and laXY(1) hold the target
            ' X and Y.
            Reproject.ReprojectPoints(laXY, laZ, aoSourceProjection, aoTargetProjection, 0, 1)
            loReturn.X = laXY(0)
            loReturn.Y = laXY(1)
            loReturn.Result = eConversionResult.Success
        Catch loError As Exception
            loReturn.Exception = loError
        End Try

        Return loReturn

    End Function

#End Region

    ''' <summary>
    ''' Reads UTM details from a coordinate system name. Text without "UTM" in any case returns a
    ''' new ConversionParameters with nothing set. Otherwise the hemisphere comes from the last
    ''' character and the zone from the two characters before it, so "WGS 84 / UTM zone 15N" yields
    ''' UTM, North, zone 15.
    ''' </summary>
    Public Shared Function ParseEPSGName(ByVal asText As String) As ConversionParameters

        Dim loReturn As New ConversionParameters

        If asText.IndexOf("UTM", StringComparison.OrdinalIgnoreCase) <> -1 Then

            loReturn.CoodinateSystem = eCoordinateSystem.UTM

            ' Text that ends with neither N nor S leaves Hemisphere as the new instance had it.
            If asText.EndsWith("N", StringComparison.OrdinalIgnoreCase) Then
                loReturn.Hemisphere = eHemisphere.North
            ElseIf asText.EndsWith("S", StringComparison.OrdinalIgnoreCase) Then
                loReturn.Hemisphere = eHemisphere.South
            End If

            ' Takes the two characters before the last one. For a one-digit zone such as "zone 9N"
            ' this is " 9", which Trim turns into "9". A non-numeric pair makes CInt throw out of
            ' this method.
            Dim lsZone As String = asText.Substring(asText.Length - 3, 2).Trim
            loReturn.UTMZone = CInt(lsZone)

        End If

        Return loReturn

    End Function

#Region "Single Point functions"

    ''' <summary>
    ''' Converts a single point to the designated unit(s).
    ''' </summary>
    ''' <param name="afX">The X value</param>
    ''' <param name="afY">The Y value</param>
    ''' <param name="aoFrom">Instance of <see cref="ConversionParameters"/> defining the 'from' units</param>
    ''' <param name="aoTo">Instance of <see cref="ConversionParameters"/> defining the 'to' units</param>
    Public Shared Function Convert(ByVal afX As Double, ByVal afY As Double, aoFrom As ConversionParameters, ByVal aoTo As ConversionParameters) As ScalarResult

        ' Single-point conversion driven by two ConversionParameters. The source unit step runs
        ' first, then a source/target dispatch, then the target unit step. From here on lfX and
        ' lfY hold meters for State Plane and Minnesota county sources, and the input values
        ' unchanged for every other source.
        Dim lfX As Double = afX
        Dim lfY As Double = afY

        '' This coordinate system supports US survey feet and meters (as well as real-world units)

        Dim loReturn As ScalarResult

        ' State Plane and county inputs may arrive in feet or other units, so they are brought to
        ' meters before reprojection; Meters and None skip the step. For example, a State Plane
        ' point in US survey feet is converted to meters, reprojected, and then converted to
        ' aoTo.Unit at the end if the target needs it.
        If aoFrom.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Or aoFrom.CoodinateSystem = eCoordinateSystem.StatePlane Then

            If aoFrom.Unit <> eUnit.Meters AndAlso aoFrom.Unit <> eUnit.None Then
                ' ConvertUnit writes its result back into the same variable. A failure on either
                ' axis ends the call with a Failed result before any projection is looked up.
                If Not UnitConversion.ConvertUnit(lfX, lfX, aoFrom.Unit, eUnit.Meters) OrElse Not UnitConversion.ConvertUnit(lfY, lfY, aoFrom.Unit, eUnit.Meters) Then
                    loReturn.Result = eConversionResult.Failed
                    loReturn.Exception = New Exception("Unit conversion failed.")
                    Return loReturn
                End If
            End If

        End If

        ' Dispatches on the source system, then on the target. Same-system pairs copy the
        ' coordinates without reprojecting; every other pair resolves both projections and calls
        ' ScalarConversion. A pair that no branch covers, such as a GPS source with an Undefined
        ' target, assigns nothing, so the result comes back as declared.
        If aoFrom.CoodinateSystem = eCoordinateSystem.GPS Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn.X = lfX
                loReturn.Y = lfY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                ' WGS1984 input is taken as X = longitude and Y = latitude, the same order the
                ' named GPS helpers use when they swap their latitude and longitude arguments.
                loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Geographic.World.WGS1984, GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Geographic.World.WGS1984, GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    ' GetUTMProjection needs both the zone and the hemisphere from aoTo;
                    ' ParseEPSGName fills both from a UTM name.
                    loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Geographic.World.WGS1984, GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    ' WebUTM maps to DotSpatial's Web Mercator projection, not to a UTM zone, so
                    ' no zone fields are read.
                    loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Geographic.World.WGS1984, KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                ' Source projections are built from aoFrom fields, while target projections read
                ' the matching fields from aoTo.
                loReturn = ScalarConversion(lfX, lfY, GetMnCountyProjection(aoFrom.MinnesotaCounty), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                ' Copies the meter values; the unit step at the end then converts them to
                ' aoTo.Unit.
                loReturn.X = lfX
                loReturn.Y = lfY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ScalarConversion(lfX, lfY, GetMnCountyProjection(aoFrom.MinnesotaCounty), GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ScalarConversion(lfX, lfY, GetMnCountyProjection(aoFrom.MinnesotaCounty), GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ScalarConversion(lfX, lfY, GetMnCountyProjection(aoFrom.MinnesotaCounty), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.StatePlane Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                ' An unknown StatePlaneZone throws from GetStatePlaneProjection here and leaves
                ' Convert, rather than returning a Failed result.
                loReturn = ScalarConversion(lfX, lfY, GetStatePlaneProjection(aoFrom.StatePlaneZone), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ScalarConversion(lfX, lfY, GetStatePlaneProjection(aoFrom.StatePlaneZone), GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn.X = lfX
                loReturn.Y = lfY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ScalarConversion(lfX, lfY, GetStatePlaneProjection(aoFrom.StatePlaneZone), GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ScalarConversion(lfX, lfY, GetStatePlaneProjection(aoFrom.StatePlaneZone), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.Undefined Then

            ' Undefined passes through only to Undefined; any other target leaves the result as
            ' declared.
            If aoTo.CoodinateSystem = eCoordinateSystem.Undefined Then
                loReturn.X = lfX
                loReturn.Y = lfY
                loReturn.Result = eConversionResult.Success
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.UTM Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn = ScalarConversion(lfX, lfY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ScalarConversion(lfX, lfY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ScalarConversion(lfX, lfY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    ' Copies the values as given, without reprojecting.
                    loReturn.X = lfX
                    loReturn.Y = lfY
                    loReturn.Result = eConversionResult.Success
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ScalarConversion(lfX, lfY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.WebUTM Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                ' Web Mercator as a source needs no fields from aoFrom.
                loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Projected.World.WebMercator, KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Projected.World.WebMercator, GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Projected.World.WebMercator, GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ScalarConversion(lfX, lfY, KnownCoordinateSystems.Projected.World.WebMercator, GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn.X = lfX
                    loReturn.Y = lfY
                    loReturn.Result = eConversionResult.Success
                End If
            End If

        End If

        ' Target side of the unit handling. Reprojected State Plane and county results, and
        ' Undefined pass-throughs, are treated as meters and converted to aoTo.Unit unless it is
        ' already Meters. GPS, UTM and WebUTM targets are returned as reprojected.
        If loReturn.Result = eConversionResult.Success Then
            If aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Or aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Or aoTo.CoodinateSystem = eCoordinateSystem.Undefined Then
                If aoTo.Unit <> eUnit.Meters Then
                    ' Both axes must convert. A failure marks the result Failed and replaces any
                    ' earlier Exception.
                    If Not UnitConversion.ConvertUnit(loReturn.X, loReturn.X, eUnit.Meters, aoTo.Unit) OrElse Not UnitConversion.ConvertUnit(loReturn.Y, loReturn.Y, eUnit.Meters, aoTo.Unit) Then
                        loReturn.Result = eConversionResult.Failed
                        loReturn.Exception = New Exception("Unit conversion failed.")
                    End If
                End If
            End If
        End If

        Return loReturn

    End Function

    ''' <summary>
    ''' Swaps latitude and longitude into DotSpatial's X = longitude, Y = latitude order. The point
    ''' then goes straight to ScalarConversion with no unit step, unlike Convert.
    ''' </summary>
    Public Shared Function GPStoNAD83(ByVal afLatitude As Double, ByVal afLongitude As Double, ByVal aiSPZone As Integer) As ScalarResult

        Return ScalarConversion(afLongitude, afLatitude, KnownCoordinateSystems.Geographic.World.WGS1984, GetStatePlaneProjection(aiSPZone))

    End Function

    ''' <summary>
    ''' Same argument handling as GPStoNAD83; the county projection is resolved from the enum member
    ''' name.
    ''' </summary>
    Public Shared Function GPStoMN(ByVal afLatitude As Double, ByVal afLongitude As Double, ByVal aiCounty As eMinnesotaCounty) As ScalarResult

        Return ScalarConversion(afLongitude, afLatitude, KnownCoordinateSystems.Geographic.World.WGS1984, GetMnCountyProjection(aiCounty))

    End Function

    ''' <summary>
    ''' The single-point result gets no UTM range check, unlike the array GPStoUTM.
    ''' </summary>
    Public Shared Function GPStoUTM(ByVal afLatitude As Double, ByVal afLongitude As Double,
                                    ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afLongitude, afLatitude, KnownCoordinateSystems.Geographic.World.WGS1984, GetUTMProjection(aiUTMZone, aiHemisphere))

    End Function

    ''' <summary>
    ''' Needs only latitude and longitude, since the Web Mercator target takes no zone.
    ''' </summary>
    Public Shared Function GPStoWebUTM(ByVal afLatitude As Double,
                                          ByVal afLongitude As Double) As ScalarResult

        Return ScalarConversion(afLongitude, afLatitude, KnownCoordinateSystems.Geographic.World.WGS1984, KnownCoordinateSystems.Projected.World.WebMercator)

    End Function

    ''' <summary>
    ''' Northing comes first in the parameter list but is passed as Y, and easting becomes X. The
    ''' single-point UTM, NAD83, WebUTM and MN helpers below all follow this order.
    ''' </summary>
    Public Shared Function UTMtoGPS(ByVal afNorthing As Double, ByVal afEasting As Double,
                                    ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' One reprojection from the UTM projection to the county projection, with no unit step, so the
    ''' output is not converted from meters.
    ''' </summary>
    Public Shared Function UTMtoMN(ByVal afNorthing As Double, ByVal afEasting As Double,
                                        ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere, ByVal aiCounty As eMinnesotaCounty) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), GetMnCountyProjection(aiCounty))

    End Function

    ''' <summary>
    ''' aiSPZone goes through GetStatePlaneProjection, so an unknown zone throws
    ''' ArgumentOutOfRangeException instead of returning a result.
    ''' </summary>
    Public Shared Function UTMtoNAD83(ByVal afNorthing As Double, ByVal afEasting As Double,
                                      ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere, ByVal aiSPZone As Integer) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), GetStatePlaneProjection(aiSPZone))

    End Function

    ''' <summary>
    ''' No range check is applied to the Web Mercator result here.
    ''' </summary>
    Public Shared Function UTMtoWebUTM(ByVal afNorthing As Double, ByVal afEasting As Double,
                                          ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), KnownCoordinateSystems.Projected.World.WebMercator)

    End Function

    ''' <summary>
    ''' Web Mercator needs no zone; northing is passed as Y and easting as X.
    ''' </summary>
    Public Shared Function WebUTMtoGPS(ByVal afNorthing As Double,
                                          ByVal afEasting As Double) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' The UTM target is built from aiUTMZone and aiHemisphere; the source needs no parameters.
    ''' </summary>
    Public Shared Function WebUTMtoUTM(ByVal afNorthing As Double, ByVal afEasting As Double,
                                          ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetUTMProjection(aiUTMZone, aiHemisphere))

    End Function

    ''' <summary>
    ''' An unknown aiSPZone throws before any reprojection.
    ''' </summary>
    Public Shared Function WebUTMtoNAD83(ByVal afNorthing As Double, ByVal afEasting As Double,
                                         ByVal aiSPZone As Integer) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetStatePlaneProjection(aiSPZone))

    End Function

    ''' <summary>
    ''' The county projection is resolved from the enum member name; the output gets no unit step.
    ''' </summary>
    Public Shared Function WebUTMtoMN(ByVal afNorthing As Double, ByVal afEasting As Double,
                                      ByVal aiCounty As eMinnesotaCounty) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetMnCountyProjection(aiCounty))

    End Function

    ''' <summary>
    ''' State Plane input is passed to DotSpatial as given, with none of the conversion from feet
    ''' that Convert applies.
    ''' </summary>
    Public Shared Function NAD83toGPS(ByVal afNorthing As Double, ByVal afEasting As Double, ByVal aiSPZone As Integer) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' Both projections are resolved before ScalarConversion runs, so a bad State Plane zone fails
    ''' in the lookup.
    ''' </summary>
    Public Shared Function NAD83toUTM(ByVal afNorthing As Double, ByVal afEasting As Double,
                                      ByVal aiSPZone As Integer, ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), GetUTMProjection(aiUTMZone, aiHemisphere))

    End Function

    ''' <summary>
    ''' Same input handling as NAD83toGPS, with Web Mercator as the fixed target.
    ''' </summary>
    Public Shared Function NAD83toWebUTM(ByVal afNorthing As Double, ByVal afEasting As Double, ByVal aiSPZone As Integer) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), KnownCoordinateSystems.Projected.World.WebMercator)

    End Function

    ''' <summary>
    ''' The county comes before the coordinates here, unlike UTMtoMN and WebUTMtoMN, where it comes
    ''' last.
    ''' </summary>
    Public Shared Function MNtoGPS(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing As Double, ByVal afEasting As Double) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetMnCountyProjection(aiCounty), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' Source is the county projection, target the UTM zone; northing is Y and easting X.
    ''' </summary>
    Public Shared Function MNtoUTM(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing As Double, ByVal afEasting As Double,
                                   ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetMnCountyProjection(aiCounty), GetUTMProjection(aiUTMZone, aiHemisphere))

    End Function

    ''' <summary>
    ''' No range check on the Web Mercator output, unlike the array MNtoWebUTM.
    ''' </summary>
    Public Shared Function MNtoWebUTM(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing As Double, ByVal afEasting As Double) As ScalarResult

        Return ScalarConversion(afEasting, afNorthing, GetMnCountyProjection(aiCounty), KnownCoordinateSystems.Projected.World.WebMercator)

    End Function

#End Region

#Region "Array functions"

    ''' <summary>
    ''' Array form of Convert with the same source/target dispatch, using ArrayConversion. Inputs
    ''' reach the projections in the units given, with no step to meters. Only the target side
    ''' converts meters to aoTo.Unit for county, State Plane and Undefined targets. Same-system
    ''' pairs return the caller's own arrays in X and Y.
    ''' </summary>
    Public Shared Function Convert(ByVal afX() As Double, ByVal afY() As Double, aoFrom As ConversionParameters, ByVal aoTo As ConversionParameters) As ArrayResult

        Dim loReturn As ArrayResult

        If aoFrom.CoodinateSystem = eCoordinateSystem.GPS Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                ' Array assignment shares references, so the result's X and Y are the very arrays
                ' the caller passed in.
                loReturn.X = afX
                loReturn.Y = afY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                ' ArrayConversion catches its own errors, but projection lookups run before it and
                ' may throw out of this method.
                loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn = ArrayConversion(afX, afY, GetMnCountyProjection(aoFrom.MinnesotaCounty), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn.X = afX
                loReturn.Y = afY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ArrayConversion(afX, afY, GetMnCountyProjection(aoFrom.MinnesotaCounty), GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ArrayConversion(afX, afY, GetMnCountyProjection(aoFrom.MinnesotaCounty), GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ArrayConversion(afX, afY, GetMnCountyProjection(aoFrom.MinnesotaCounty), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.StatePlane Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn = ArrayConversion(afX, afY, GetStatePlaneProjection(aoFrom.StatePlaneZone), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ArrayConversion(afX, afY, GetStatePlaneProjection(aoFrom.StatePlaneZone), GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn.X = afX
                loReturn.Y = afY
                loReturn.Result = eConversionResult.Success
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ArrayConversion(afX, afY, GetStatePlaneProjection(aoFrom.StatePlaneZone), GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ArrayConversion(afX, afY, GetStatePlaneProjection(aoFrom.StatePlaneZone), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.Undefined Then

            ' As in the single-point form, Undefined pairs only with Undefined.
            If aoTo.CoodinateSystem = eCoordinateSystem.Undefined Then
                loReturn.X = afX
                loReturn.Y = afY
                loReturn.Result = eConversionResult.Success
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.UTM Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn = ArrayConversion(afX, afY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ArrayConversion(afX, afY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ArrayConversion(afX, afY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn.X = afX
                    loReturn.Y = afY
                    loReturn.Result = eConversionResult.Success
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn = ArrayConversion(afX, afY, GetUTMProjection(aoFrom.UTMZone, aoFrom.Hemisphere), KnownCoordinateSystems.Projected.World.WebMercator)
                End If
            End If

        ElseIf aoFrom.CoodinateSystem = eCoordinateSystem.WebUTM Then

            If aoTo.CoodinateSystem = eCoordinateSystem.GPS Then
                loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Projected.World.WebMercator, KnownCoordinateSystems.Geographic.World.WGS1984)
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Then
                loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Projected.World.WebMercator, GetMnCountyProjection(aoTo.MinnesotaCounty))
            ElseIf aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Then
                loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Projected.World.WebMercator, GetStatePlaneProjection(aoTo.StatePlaneZone))
            ElseIf aoTo.CoodinateSystem <> eCoordinateSystem.Undefined Then
                'catches more coordinate systems added at a later date
                If aoTo.CoodinateSystem = eCoordinateSystem.UTM Then
                    loReturn = ArrayConversion(afX, afY, KnownCoordinateSystems.Projected.World.WebMercator, GetUTMProjection(aoTo.UTMZone, aoTo.Hemisphere))
                ElseIf aoTo.CoodinateSystem = eCoordinateSystem.WebUTM Then
                    loReturn.X = afX
                    loReturn.Y = afY
                    loReturn.Result = eConversionResult.Success
                End If
            End If

        End If

        ' Same target-side unit step as the single-point Convert. ConvertUnitArray gets the result
        ' arrays as both source and destination, and a failure on either axis marks the result
        ' Failed.
        If loReturn.Result = eConversionResult.Success Then
            If aoTo.CoodinateSystem = eCoordinateSystem.MinnesotaCounties Or aoTo.CoodinateSystem = eCoordinateSystem.StatePlane Or aoTo.CoodinateSystem = eCoordinateSystem.Undefined Then
                If aoTo.Unit <> eUnit.Meters Then
                    If Not UnitConversion.ConvertUnitArray(loReturn.X, loReturn.X, eUnit.Meters, aoTo.Unit, False) OrElse Not UnitConversion.ConvertUnitArray(loReturn.Y, loReturn.Y, eUnit.Meters, aoTo.Unit, False) Then
                        loReturn.Result = eConversionResult.Failed
                        loReturn.Exception = New Exception("Unit conversion failed.")
                    End If
                End If
            End If
        End If

        Return loReturn

    End Function

    ''' <summary>
    ''' Passes afX and afY in the given order, so afX must hold longitudes. No range check is
    ''' applied here, unlike GPStoUTM below.
    ''' </summary>
    Public Shared Function GPStoNAD83(ByVal afX() As Double, ByVal afY() As Double, ByVal aiStatePlaneZone As Integer) As ArrayResult

        Return ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, GetStatePlaneProjection(aiStatePlaneZone))

    End Function

    ''' <summary>
    ''' afX must hold longitudes and afY latitudes. CheckUTM then marks the result Failed if the
    ''' first output point falls outside its bounds.
    ''' </summary>
    Public Shared Function GPStoUTM(ByVal afX() As Double, ByVal afY() As Double, ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afX, afY, KnownCoordinateSystems.Geographic.World.WGS1984, GetUTMProjection(aiUTMZone, aiHemisphere))
        CheckUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' Swaps the arrays so that longitudes become X, then CheckWebUTM tests the first output point.
    ''' </summary>
    Public Shared Function GPStoWebUTM(ByVal afLatitude() As Double, ByVal afLongitude() As Double) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afLongitude, afLatitude, KnownCoordinateSystems.Geographic.World.WGS1984, KnownCoordinateSystems.Projected.World.WebMercator)
        CheckWebUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' Arrays are passed easting first, as in the single-point UTMtoGPS.
    ''' </summary>
    Public Shared Function UTMtoGPS(ByVal afUTMNorthing() As Double, ByVal afUTMEasting() As Double,
                                    ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Return ArrayConversion(afUTMEasting, afUTMNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' Each Point's X is copied as easting and its Y as northing into separate arrays. An empty
    ''' input gives liLast = -1, which declares empty arrays and yields an empty Success result.
    ''' </summary>
    Public Shared Function UTMtoGPS(ByVal aoUTM() As Windows.Point,
                                    ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim liLast As Integer = aoUTM.Length - 1
        Dim lafX(liLast) As Double
        Dim lafY(liLast) As Double

        For i As Integer = 0 To liLast
            lafX(i) = aoUTM(i).X
            lafY(i) = aoUTM(i).Y
        Next

        Return ArrayConversion(lafX, lafY, GetUTMProjection(aiUTMZone, aiHemisphere), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' The arrays are swapped to easting/northing order, and an unknown aiSPZone throws before
    ''' conversion.
    ''' </summary>
    Public Shared Function UTMtoNAD83(ByVal afUTMNorthing() As Double, ByVal afUTMEasting() As Double,
                                          ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere, ByVal aiSPZone As Integer) As ArrayResult

        Return ArrayConversion(afUTMEasting, afUTMNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), GetStatePlaneProjection(aiSPZone))

    End Function

    ''' <summary>
    ''' CheckWebUTM looks only at the first converted point.
    ''' </summary>
    Public Shared Function UTMtoWebUTM(ByVal afUTMNorthing() As Double, ByVal afUTMEasting() As Double,
                                          ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afUTMEasting, afUTMNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), KnownCoordinateSystems.Projected.World.WebMercator)
        CheckWebUTM(loReturn)
        Return loReturn

    End Function


    ''' <summary>
    ''' No range check or unit step is applied to the county output.
    ''' </summary>
    Public Shared Function UTMtoMN(ByVal afUTMNorthing() As Double, ByVal afUTMEasting() As Double,
                                   ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere, ByVal aiCounty As eMinnesotaCounty) As ArrayResult

        Return ArrayConversion(afUTMEasting, afUTMNorthing, GetUTMProjection(aiUTMZone, aiHemisphere), GetMnCountyProjection(aiCounty))

    End Function

    ''' <summary>
    ''' State Plane arrays go to DotSpatial in the units given; no conversion to meters is applied.
    ''' </summary>
    Public Shared Function NAD83toGPS(ByVal afNorthing() As Double, ByVal afEasting() As Double, ByVal aiSPZone As Integer) As ArrayResult

        Return ArrayConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' CheckUTM tests the first converted point against its easting and northing bounds.
    ''' </summary>
    Public Shared Function NAD83toUTM(ByVal afNorthing() As Double, ByVal afEasting() As Double,
                                          ByVal aiSPZone As Integer, ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), GetUTMProjection(aiUTMZone, aiHemisphere))
        CheckUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' No Web Mercator range check here, unlike MNtoWebUTM.
    ''' </summary>
    Public Shared Function NAD83toWebUTM(ByVal afNorthing() As Double, ByVal afEasting() As Double, ByVal aiSPZone As Integer) As ArrayResult

        Return ArrayConversion(afEasting, afNorthing, GetStatePlaneProjection(aiSPZone), KnownCoordinateSystems.Projected.World.WebMercator)

    End Function

    ''' <summary>
    ''' CheckUTM tests the first converted point; the county comes before the arrays in this
    ''' signature.
    ''' </summary>
    Public Shared Function MNtoUTM(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing() As Double, ByVal afEasting() As Double,
                                   ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afEasting, afNorthing, GetMnCountyProjection(aiCounty), GetUTMProjection(aiUTMZone, aiHemisphere))
        CheckUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' CheckWebUTM tests the first converted point against the Web Mercator bounds.
    ''' </summary>
    Public Shared Function MNtoWebUTM(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing() As Double, ByVal afEasting() As Double) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afEasting, afNorthing, GetMnCountyProjection(aiCounty), KnownCoordinateSystems.Projected.World.WebMercator)
        CheckWebUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' Northing is passed as Y and easting as X.
    ''' </summary>
    Public Shared Function WebUTMtoGPS(ByVal afNorthing() As Double, ByVal afEasting() As Double) As ArrayResult

        Return ArrayConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, KnownCoordinateSystems.Geographic.World.WGS1984)

    End Function

    ''' <summary>
    ''' An unknown aiSPZone throws from GetStatePlaneProjection before ArrayConversion runs.
    ''' </summary>
    Public Shared Function WebUTMtoNAD83(ByVal afNorthing() As Double, ByVal afEasting() As Double,
                                         ByVal aiSPZone As Integer) As ArrayResult

        Return ArrayConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetStatePlaneProjection(aiSPZone))

    End Function

    ''' <summary>
    ''' CheckUTM tests the first converted point after reprojection from Web Mercator.
    ''' </summary>
    Public Shared Function WebUTMtoUTM(ByVal afUTMNorthing() As Double, ByVal afUTMEasting() As Double,
                                          ByVal aiUTMZone As Integer, ByVal aiHemisphere As eHemisphere) As ArrayResult

        Dim loReturn As ArrayResult = ArrayConversion(afUTMEasting, afUTMNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetUTMProjection(aiUTMZone, aiHemisphere))
        CheckUTM(loReturn)
        Return loReturn

    End Function

    ''' <summary>
    ''' The county comes first in this signature, unlike the single-point WebUTMtoMN.
    ''' </summary>
    Public Shared Function WebUTMtoMN(ByVal aiCounty As eMinnesotaCounty, ByVal afNorthing() As Double, ByVal afEasting() As Double) As ArrayResult

        Return ArrayConversion(afEasting, afNorthing, KnownCoordinateSystems.Projected.World.WebMercator, GetMnCountyProjection(aiCounty))

    End Function

#Region "Private Check functions"

    ''' <summary>
    ''' Post-check after conversions into UTM. It acts only on a Success result that has points, and
    ''' it tests only the first point. The point passes when IsValid holds for both values, X lies
    ''' within 166000..834000 and Y is at most 10000000. X=500000, Y=4980000 stays Success; X=900000
    ''' becomes Failed. Exception is left as the conversion set it.
    ''' </summary>
    Private Shared Sub CheckUTM(ByRef aoResult As ArrayResult)

        ' Results already marked other than Success are left untouched.
        If aoResult.Result <> eConversionResult.Success Then Return
        ' Empty arrays have no point to test and keep their Success.
        If aoResult.X.Length = 0 OrElse aoResult.Y.Length = 0 Then Return

        If aoResult.X(0).IsValid AndAlso aoResult.Y(0).IsValid Then
            If aoResult.X(0) >= 166000 AndAlso aoResult.X(0) <= 834000 AndAlso aoResult.Y(0) <= 10000000 Then Return
        End If

        ' Reached when the first point fails IsValid or lies outside the bounds.
        aoResult.Result = eConversionResult.Failed

    End Sub

    ''' <summary>
    ''' Same pattern as CheckUTM, for Web Mercator output: only the first point is tested, and X and
    ''' Y must both lie within -20037509..20037509. X=-10000000, Y=5000000 stays Success; Y=25000000
    ''' marks the result Failed.
    ''' </summary>
    Private Shared Sub CheckWebUTM(ByRef aoResult As ArrayResult)

        If aoResult.Result <> eConversionResult.Success Then Return
        ' An empty result has nothing to test and keeps its Success.
        If aoResult.X.Length = 0 OrElse aoResult.Y.Length = 0 Then Return

        If aoResult.X(0).IsValid AndAlso aoResult.Y(0).IsValid Then
            If aoResult.X(0) >= -20037509 AndAlso aoResult.X(0) <= 20037509 AndAlso aoResult.Y(0) >= -20037509 AndAlso aoResult.Y(0) <= 20037509 Then Return
        End If

        ' Reached when the first point fails IsValid or either value lies outside the bounds.
        aoResult.Result = eConversionResult.Failed

    End Sub

#End Region


#End Region

End Class

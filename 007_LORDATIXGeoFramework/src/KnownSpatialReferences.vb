Option Explicit On
Option Strict On
Option Infer Off

Imports System.Globalization

''' <summary>
''' The reference systems the program converts between: longitude and latitude on the GRS 1980
''' ellipsoid, which GPS positions are taken to be in, and the UTM zones on the same ellipsoid.
''' </summary>
Public NotInheritable Class KnownSpatialReferences

   Private Const GeographicWkt As String = "GEOGCS[""GRS 1980"",DATUM[""GRS 1980"",SPHEROID[""GRS 1980"",6378137,298.257222101]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"

   ''' <summary>
   ''' A UTM zone is a transverse Mercator projection with scale 0.9996 at its central meridian,
   ''' 500 km false easting, and 10,000 km false northing in the southern hemisphere.
   ''' </summary>
   Private Const UtmWkt As String = "PROJCS[""GRS 1980 / UTM zone {0}{1}"",{2},PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",{3}],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",{4}],UNIT[""metre"",1]]"

   Private Sub New()
   End Sub

   ''' <summary>
   ''' X is longitude and Y is latitude, in decimal degrees.
   ''' </summary>
   Public Shared ReadOnly Property GRS80 As SpatialReferenceSystem = New SpatialReferenceSystem(GeographicWkt)

   ''' <summary>
   ''' X is easting and Y is northing, in meters. Returns Nothing for a zone outside 1 to 60 or a
   ''' hemisphere that is neither North nor South, so callers can tell a zone that does not resolve.
   ''' </summary>
   Public Shared Function FromUTMZoneID(ByVal aiZone As Integer, ByVal aiHemisphere As eHemisphere) As SpatialReferenceSystem
      If aiZone < 1 OrElse aiZone > 60 OrElse (aiHemisphere <> eHemisphere.North AndAlso aiHemisphere <> eHemisphere.South) Then Return Nothing
      ' Zone 1 is centered on -177 degrees, and each zone is 6 degrees wide.
      Dim lbNorth As Boolean = aiHemisphere = eHemisphere.North
      Return New SpatialReferenceSystem(String.Format(CultureInfo.InvariantCulture, UtmWkt, aiZone, If(lbNorth, "N", "S"), GeographicWkt, aiZone * 6 - 183, If(lbNorth, 0, 10000000)))
   End Function

   ''' <summary>
   ''' The UTM zone that holds the given point.
   ''' </summary>
   Public Shared Function UtmZoneFromLatLong(ByVal afLatitude As Double, ByVal afLongitude As Double) As SpatialReferenceSystem
      Return FromUTMZoneID(GeoUtils.UTMZoneFromLongitude(afLongitude), GeoUtils.HemisphereFromLatitude(afLatitude))
   End Function

End Class

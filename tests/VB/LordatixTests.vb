Imports System.IO
Imports LORDATIX.GeoFramework
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports Xunit

''' <summary>
''' Tests of the LORDATIX property model (024) and GeoFramework (007).
''' </summary>
Public Class LordatixTests

    <Fact>
    Public Sub PropertiesWrittenWithXMLWriterAreReadBackWithXMLReader()
        Dim loInterval As New TGDouble(1, "Interval")
        loInterval.SetValue(0.25)
        loInterval.InitializeUnits(eUnit.Feet)
        Dim loName As New TGString(2, "Name")
        loName.SetValue("Left")
        Dim loElevations As New TGSingleArray(3, "Elevations")
        loElevations.SetValues(New Single() {1.5F, -2.25F})
        Dim loProperties As New PropertyCollection()
        loProperties.Add(loInterval)
        loProperties.Add(loName)
        loProperties.Add(loElevations)

        Dim loText As New StringWriter()
        Using loWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(loText)
            loWriter.WriteStartElement("Properties")
            LORDATIX.Properties.XMLWriter.Write(loProperties, loWriter)
            loWriter.WriteEndElement()
        End Using
        Dim loDocument As New System.Xml.XmlDocument()
        loDocument.LoadXml(loText.ToString())
        Dim loRead As New PropertyCollection()
        LORDATIX.Properties.XMLReader.Load(loRead, loDocument.DocumentElement)

        Dim loProperty As IProperty = Nothing
        Assert.True(loRead.TryGetValue(1, loProperty))
        Assert.Equal(0.25, DirectCast(loProperty, TGDouble).GetValue())
        Assert.Equal(eUnit.Feet, DirectCast(loProperty, TGDouble).Unit.ID)
        Assert.True(loRead.TryGetValue(2, loProperty))
        Assert.Equal("Left", DirectCast(loProperty, TGString).GetValue())
        Assert.True(loRead.TryGetValue(3, loProperty))
        Assert.Equal(New Single() {1.5F, -2.25F}, DirectCast(loProperty, TGSingleArray).GetValues())
    End Sub

    <Fact>
    Public Sub LatitudeAndLongitudeGoToUtmAndBack()
        Dim loUtm As SpatialReferenceSystem = KnownSpatialReferences.UtmZoneFromLatLong(45.0, -93.0)

        ' 93 degrees west is the central meridian of zone 15.
        Dim loResult As ScalarResult = Projection.ScalarConversion(-93.0, 45.0, KnownSpatialReferences.GRS80, loUtm)
        Assert.Equal(eConversionResult.Success, loResult.Result)
        Assert.Equal(500000.0, loResult.X, 3)
        Assert.Equal(4982950.4, loResult.Y, 1)

        Dim loBack As ArrayResult = Projection.ArrayConversion({loResult.X}, {loResult.Y}, loUtm, KnownSpatialReferences.GRS80)
        Assert.Equal(eConversionResult.Success, loBack.Result)
        Assert.Equal(-93.0, loBack.X(0), 8)
        Assert.Equal(45.0, loBack.Y(0), 8)
    End Sub

    <Fact>
    Public Sub ALatitudeOutOfRangeOrAnUnknownZoneIsRefused()
        Assert.False(GeoUtils.IsValidLatitude(90.5))
        Assert.True(GeoUtils.IsValidLatitude(-90.0))

        ' Longitude 180 gives zone 61, which does not exist, so nothing is converted.
        Dim loUtm As SpatialReferenceSystem = KnownSpatialReferences.FromUTMZoneID(GeoUtils.UTMZoneFromLongitude(180.0), eHemisphere.North)
        Assert.Null(loUtm)
        Dim loResult As ArrayResult = Projection.ArrayConversion({180.0}, {45.0}, KnownSpatialReferences.GRS80, loUtm)
        Assert.Equal(eConversionResult.Failed, loResult.Result)
        Assert.NotNull(loResult.Exception)
    End Sub

End Class

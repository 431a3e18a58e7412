' Represents one named grinding strategy: a GUID key kept outside the property collection,
' descriptive properties, a total ground length and the grinding locations it owns. Read and Write
' map the key to a Key child node, the properties to the node itself and the locations to a
' Locations child. Write therefore needs a node that already has Key and Locations children.
' UpdateTotalGround recomputes the total from a profile's distances, and SetUnits switches the
' total and every location to the metric choice.
Imports System.Xml
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties

Namespace Analyses.Grinding

    Public NotInheritable Class GrindingStrategy

#Region " Enumerations "

        Private Enum eProperty As Integer
            None = 0
            Name = 1
            Comments = 2
            AllowEdit = 3
            FileKey = 4
            TotalGrindingLength = 5
            OriginalKey = 6
        End Enum

#End Region

#Region " Private Properties "

        ''' <summary>
        ''' Kept apart from the property collection, so it is read and written on its own.
        ''' </summary>
        Private mosKey As String
        Private mosProperties As PropertyCollection
        Private moGrindingLocations As GrindingLocationCollection

#End Region

#Region " Constructors "

        ''' <summary>
        ''' A new strategy gets a fresh GUID as its key.
        ''' </summary>
        Friend Sub New(ByVal abMetric As Boolean)
            Me.New(abMetric, Globals.CreateGUID)
        End Sub

        Friend Sub New(ByVal abMetric As Boolean, ByVal asKey As String)
            mosKey = asKey
            moGrindingLocations = New GrindingLocationCollection
            mosProperties = New PropertyCollection
            ' Each property is added under an empty name, unlike GrindingLocation, which names its
            ' properties after their enum members.
            mosProperties.Add(eProperty.AllowEdit, String.Empty, eDataType.Boolean)
            mosProperties.Add(eProperty.Comments, String.Empty, eDataType.String)
            mosProperties.Add(eProperty.FileKey, String.Empty, eDataType.String)
            mosProperties.Add(eProperty.Name, String.Empty, eDataType.String)
            mosProperties.Add(eProperty.TotalGrindingLength, String.Empty, eDataType.Single)
            mosProperties.Add(eProperty.OriginalKey, String.Empty, eDataType.String)

            ' The total length uses distance units, with length as the alternate, and abMetric
            ' picks the unit system.
            DirectCast(TotalGrindingLength, IPropertyNumeric).InitializeUnits(abMetric, eUnit.Distance, eUnit.Length)
            ' Displayed as a whole number.
            DirectCast(TotalGrindingLength, IPropertyNumeric).NumberDecimalDigits = 0
        End Sub

#End Region

#Region " Private Methods "

        Private Function getProperty(ByVal aeProp As eProperty) As IProperty
            Return mosProperties.Item(CInt(aeProp))
        End Function

#End Region

#Region " Public Properties "

        Public ReadOnly Property Name() As TGString
            Get
                Return getProperty(eProperty.Name)
            End Get
        End Property

        Public ReadOnly Property Comments() As TGString
            Get
                Return getProperty(eProperty.Comments)
            End Get
        End Property

        Public ReadOnly Property AllowEdit() As TGBoolean
            Get
                Return getProperty(eProperty.AllowEdit)
            End Get
        End Property

        Public ReadOnly Property FileKey() As TGString
            Get
                Return getProperty(eProperty.FileKey)
            End Get
        End Property

        Public ReadOnly Property TotalGrindingLength() As TGSingle
            Get
                Return getProperty(eProperty.TotalGrindingLength)
            End Get
        End Property

        Public ReadOnly Property GrindingLocations() As GrindingLocationCollection
            Get
                Return moGrindingLocations
            End Get
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return mosKey
            End Get
        End Property

        Public ReadOnly Property OriginalKey() As TGString
            Get
                Return getProperty(eProperty.OriginalKey)
            End Get
        End Property

#End Region

#Region " Friend Methods "

        Friend Sub Read(ByVal aoNode As XmlNode)
            ' Only a Key child element is read here, not an attribute, so a node without one
            ' throws.
            mosKey = aoNode.SelectSingleNode("Key").InnerText
            XMLReader.LoadData(mosProperties, aoNode)
            Dim oLocationNodes As XmlNodeList
            oLocationNodes = aoNode.SelectNodes("Locations/Location")
            Dim oNode As XmlNode
            ' Locations are appended to the current collection, so reading into a strategy that
            ' already holds the same keys throws on Add.
            For Each oNode In oLocationNodes
                Dim oLocation As New GrindingLocation
                oLocation.Read(oNode)
                moGrindingLocations.Add(oLocation)
            Next
        End Sub

        Friend Sub Write(ByVal aoNode As XmlNode)
            aoNode.SelectSingleNode("Key").InnerText = mosKey
            XMLWriter.Write(mosProperties, aoNode)
            ' Save replaces the content of the Locations node with the current locations.
            GrindingLocations.Save(aoNode.SelectSingleNode("Locations"))
        End Sub

        ''' <summary>
        ''' For each enabled location, adds the stop distance minus the start distance, taking both
        ''' from aoFile.Distance at the location's indices. A location from 100.0 to 250.5 adds
        ''' 150.5. Disabled locations add nothing, and a location whose stop distance is below its
        ''' start distance reduces the total. The sum is built as a Double and stored as a Single in
        ''' the file's distance unit.
        ''' </summary>
        Public Sub UpdateTotalGround(ByVal aoFile As File)
            Dim lngSum As Double = 0.0
            For Each oLoc As GrindingLocation In GrindingLocations
                If oLoc.Enabled.GetValue Then
                    lngSum += aoFile.Distance.GetValue(oLoc.StopIndex.GetValue) - aoFile.Distance.GetValue(oLoc.StartIndex.GetValue)
                End If
            Next
            TotalGrindingLength.SetValue(CSng(lngSum), DirectCast(aoFile.Distance, IPropertyNumeric).Unit.ID)
        End Sub

        Friend Sub SetUnits(ByVal aoUnitInfo As UnitInformation)
            ' Only the metric flag is used, both for the total and for every location.
            DirectCast(TotalGrindingLength, IPropertyNumeric).SetUnitSystem(aoUnitInfo.UsingMetric)
            For Each oLocation As GrindingLocation In GrindingLocations
                oLocation.SetUnits(aoUnitInfo)
            Next
        End Sub

#End Region

    End Class

End Namespace

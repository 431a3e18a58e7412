' Holds one grinding region of a profile: an enabled flag, inclusive start and stop point indices,
' a head height, a direction, a pass count and a deep-grinding warning. Each value is a typed
' property stored in one PropertyCollection under an eProperty id. Every public accessor looks its
' property up by that id and casts it to the typed wrapper. Read copies another location or loads
' one from XML, Write emits a Location element that Read(XmlNode) can load back, and SetUnits
' switches the unit system of all properties.
Imports System.Windows
Imports System.Xml
Imports ZaldaTix.Common.Analyses.FaultLocations
Imports LORDATIX
Imports LORDATIX.Properties

Namespace Analyses.Grinding

    Public NotInheritable Class GrindingLocation
        Inherits Segment

#Region " Enumerations "

        ''' <summary>
        ''' The numeric values are the ids under which properties are stored and looked up, so they
        ''' must not be renumbered.
        ''' </summary>
        Private Enum eProperty As Integer
            None = 0
            Enabled = 1
            StartIndex = 2
            StopIndex = 3
            HeadHeight = 4
            GrindingDirection = 5
            Passes = 6
            DeepGrindingWarning = 7
            MetricHeadheight = 8
        End Enum

#End Region

#Region " Private Properties "

        Private moCollection As PropertyCollection

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Each new location gets a fresh GUID key. Events are switched off while the properties
        ''' are added, so building the collection raises none.
        ''' </summary>
        Friend Sub New()
            MyBase.New
            MyBase.Key = Globals.CreateGUID
            moCollection = New PropertyCollection
            moCollection.AllowEvents = False
            ' The direction is added as its own GrindingDirection property object under the
            ' GrindingDirection id, rather than as a plain typed value.
            moCollection.Add(New GrindingDirection(eProperty.GrindingDirection))
            moCollection.Add(eProperty.Enabled, eProperty.Enabled.ToString, eDataType.Boolean)
            moCollection.Add(eProperty.Passes, eProperty.Passes.ToString, eDataType.Int32)
            moCollection.Add(eProperty.StartIndex, eProperty.StartIndex.ToString, eDataType.Int32)
            moCollection.Add(eProperty.StopIndex, eProperty.StopIndex.ToString, eDataType.Int32)
            moCollection.Add(eProperty.HeadHeight, eProperty.HeadHeight.ToString, eDataType.Single)
            moCollection.Add(eProperty.DeepGrindingWarning, eProperty.DeepGrindingWarning.ToString, eDataType.Boolean)
            moCollection.AllowEvents = True

            ' HeadHeight is set up with height units and an alternate length unit, and
            ' GrindingFilter reads it in that alternate unit.
            DirectCast(HeadHeight, IPropertyNumeric).InitializeUnits(eUnit.Height, eUnit.Height, eUnit.AlternateLength)

        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Looks up by the integer value of the enum, which matches the ids the constructor used
        ''' when adding each property.
        ''' </summary>
        Private Function getProperty(ByVal aeProp As eProperty) As IProperty
            Return moCollection.Item(CInt(aeProp))
        End Function

#End Region

#Region " Public Properties "

        Public ReadOnly Property Enabled() As TGBoolean
            Get
                Return getProperty(eProperty.Enabled)
            End Get
        End Property

        Public Overrides ReadOnly Property StartIndex() As TGInt32
            Get
                Return getProperty(eProperty.StartIndex)
            End Get
        End Property

        Public Overrides ReadOnly Property StopIndex() As TGInt32
            Get
                Return getProperty(eProperty.StopIndex)
            End Get
        End Property

        Public ReadOnly Property HeadHeight() As TGSingle
            Get
                Return getProperty(eProperty.HeadHeight)
            End Get
        End Property

        Public ReadOnly Property Direction() As GrindingDirection
            Get
                Return getProperty(eProperty.GrindingDirection)
            End Get
        End Property

        Public ReadOnly Property Passes() As TGInt32
            Get
                Return getProperty(eProperty.Passes)
            End Get
        End Property

        Public ReadOnly Property DeepGrindingWarning() As TGBoolean
            Get
                Return getProperty(eProperty.DeepGrindingWarning)
            End Get
        End Property

#End Region

#Region " Friend Methods "

        ''' <summary>
        ''' Copies every value, the HeadHeight unit and the route from aoLocation, with events off
        ''' during the copy. The key is copied only when abReadKey is True; otherwise this location
        ''' keeps its own GUID.
        ''' </summary>
        Friend Sub Read(ByVal aoLocation As GrindingLocation, ByVal abReadKey As Boolean)
            If (abReadKey) Then
                Key = aoLocation.Key
            End If

            moCollection.AllowEvents = False

            Direction.SetValue(aoLocation.Direction.GetValue)
            Enabled.SetValue(aoLocation.Enabled.GetValue)
            HeadHeight.SetValue(aoLocation.HeadHeight.GetValue)
            Passes.SetValue(aoLocation.Passes.GetValue)
            StartIndex.SetValue(aoLocation.StartIndex.GetValue)
            StopIndex.SetValue(aoLocation.StopIndex.GetValue)

            DeepGrindingWarning.SetValue(aoLocation.DeepGrindingWarning.GetValue)
            DirectCast(HeadHeight, IPropertyNumeric).SetUnit(DirectCast(aoLocation.HeadHeight, IPropertyNumeric).Unit, False)

            ' Route points are copied as new Point values and appended to the existing Route,
            ' which is not cleared first.
            For Each oPoint As Point In aoLocation.Route
                Me.Route.Add(New Point(oPoint.X, oPoint.Y))
            Next

            moCollection.AllowEvents = True
        End Sub

        ''' <summary>
        ''' Reads the key from the Key attribute or a Key child node; a node without either throws.
        ''' </summary>
        Friend Sub Read(ByVal aoNode As XmlNode)
            Key = aoNode.SelectSingleNode("@Key | Key").InnerText
            XMLReader.LoadData(moCollection, aoNode)
        End Sub

        Friend Sub Write(ByVal aoWriter As XmlWriter)
            aoWriter.WriteStartElement("Location")
            ' The key is written as an attribute, which the "@Key" branch of Read(XmlNode)
            ' accepts.
            aoWriter.WriteAttributeString("Key", Key)
            XMLWriter.Write(moCollection, aoWriter)
            aoWriter.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Only the metric flag of aoUnitInformation is used.
        ''' </summary>
        Friend Sub SetUnits(ByVal aoUnitInformation As UnitInformation)
            moCollection.SetUnitSystem(aoUnitInformation.UsingMetric)
        End Sub

#End Region

    End Class

End Namespace

' Histogram settings read from an XML node into a property collection and exposed as typed
' properties: bounds, interval and an auto-create flag. Any change in the collection is re-raised
' as ValueChanged. Save writes the collection back to XML, and SetUnitSystem passes the metric
' switch to every property.
Imports LORDATIX.Properties
Imports System.Xml
Imports System.Xml.XPath

Public NotInheritable Class HistogramInputs
    Private WithEvents moProperties As PropertyCollection
    Friend Event ValueChanged()

    Friend Sub New(ByVal aoXML As IXPathNavigable)
        moProperties = New PropertyCollection
        XMLReader.Load(moProperties, aoXML.CreateNavigator())
    End Sub

    Private Function GetProperty(ByVal aeProperty As eProperty) As IProperty
        Return moProperties(aeProperty)
    End Function

    Public ReadOnly Property LowerBound() As TGSingle
        Get
            ' CType throws if the property stored under this key is not a TGSingle.
            Return CType(GetProperty(eProperty.LowerBound), TGSingle)
        End Get
    End Property
    Public ReadOnly Property UpperBound() As TGSingle
        Get
            Return CType(GetProperty(eProperty.UpperBound), TGSingle)
        End Get
    End Property
    Public ReadOnly Property Interval() As TGSingle
        Get
            Return CType(GetProperty(eProperty.Interval), TGSingle)
        End Get
    End Property
    Public ReadOnly Property AutoCreate() As TGBoolean
        Get
            Return CType(GetProperty(eProperty.AutoCreate), TGBoolean)
        End Get
    End Property

    Private Sub moProperties_ValueChanged(ByVal aiID As Integer) Handles moProperties.ValueChanged
        RaiseEvent ValueChanged()
    End Sub

    Friend Sub Save(ByVal aoXmlNode As XmlNode)
        XMLWriter.Write(moProperties, aoXmlNode)
    End Sub

    Friend Sub SetUnitSystem(ByVal abUseMetric As Boolean)
        moProperties.SetUnitSystem(abUseMetric)
    End Sub

    ''' <summary>
    ''' These values are the keys used to look up the properties loaded from XML. 1 is not used, and
    ''' AutoCreate is 5, after Interval.
    ''' </summary>
    Private Enum eProperty As Integer
        None = 0
        AutoCreate = 5
        LowerBound = 2
        UpperBound = 3
        Interval = 4
    End Enum

End Class

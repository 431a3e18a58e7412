' Holds one grinder's settings as a property collection that is read from and written back to an
' XML section. The section is chosen by grinder type. Typed accessors index the collection by the
' eProperty values.
Imports System.Xml

Imports LORDATIX.Properties

Namespace Analyses.Grinding
  Public NotInheritable Class Grinder
#Region "Constructor"
    Friend Sub New(ByVal aoNode As XmlNode, ByVal aeType As GrinderType.eGrinderType)
      ' The node path embeds the numeric enum value. For example, Wheelbase18Foot (2) reads
      ' "Grinder2/Properties", and Save writes to the same path.
      Dim loNode As XmlNode = aoNode.SelectSingleNode("Grinder" & CInt(aeType) & "/Properties")
      XMLReader.Load(moProperties, loNode)

      ' Decimal digits are set after loading so they override whatever the XML supplied.
      DirectCast(MaxGrindingDepth, IPropertyNumeric).NumberDecimalDigits = 2
      DirectCast(ShortWavelengthCutoff, IPropertyNumeric).NumberDecimalDigits = 3
    End Sub
#End Region

#Region "Enums"
    ''' <summary>
    ''' These values are the keys into moProperties, so they must match the IDs the loaded
    ''' properties carry.
    ''' </summary>
    Private Enum eProperty
      Wheelbase = 1
      HeadPosition = 2
      TandemSpread = 3
      MaxGrindingDepth = 4
      ShortWavelengthCutoff = 5
    End Enum
#End Region

#Region "Public Properties"
    ReadOnly Property Wheelbase As LORDATIX.Properties.TGSingle
      Get
        Return moProperties(eProperty.Wheelbase)
      End Get
    End Property

    ReadOnly Property HeadPosition As LORDATIX.Properties.TGSingle
      Get
        Return moProperties(eProperty.HeadPosition)
      End Get
    End Property

    ReadOnly Property TandemSpread As LORDATIX.Properties.TGSingle
      Get
        Return moProperties(eProperty.TandemSpread)
      End Get
    End Property

    ReadOnly Property MaxGrindingDepth As LORDATIX.Properties.TGSingle
      Get
        Return moProperties(eProperty.MaxGrindingDepth)
      End Get
    End Property

    ReadOnly Property ShortWavelengthCutoff As LORDATIX.Properties.TGSingle
      Get
        Return moProperties(eProperty.ShortWavelengthCutoff)
      End Get
    End Property
#End Region

#Region "Methods"
    Friend Sub Save(ByVal aoParent As XmlNode, ByVal aeType As GrinderType.eGrinderType)
      Dim loNode As XmlNode = aoParent.SelectSingleNode("Grinder" & CInt(aeType) & "/Properties")
      XMLWriter.Write(moProperties, loNode)
    End Sub

    ''' <summary>
    ''' Passes the metric or imperial choice on to every stored property through the collection.
    ''' </summary>
    Friend Sub SetUnitSystem(ByVal abUsingMetric As Boolean)
      moProperties.SetUnitSystem(abUsingMetric)
    End Sub
#End Region

#Region "Members"
    Private moProperties As New PropertyCollection
#End Region
  End Class
End Namespace

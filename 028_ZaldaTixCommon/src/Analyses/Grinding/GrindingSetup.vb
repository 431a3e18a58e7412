' Holds the grinding configuration: the selected grinder type and strategy key stored as
' properties, three grinder presets and the strategy collection. LoadFromXML must run before
' SelectedGrinder or Save, since only it fills the grinder dictionary. It reads the properties,
' builds the Custom, Wheelbase18Foot and Wheelbase25Foot grinders from the GrinderSettings node,
' and loads the strategies. SetUnits pushes the metric choice to every grinder and strategy.
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports ZaldaTix.Common.Analyses.Grinding
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties

Namespace Analyses.Grinding

    Public NotInheritable Class GrindingSetup
#Region " Enumerations "

        Private Enum eProperty As Integer
            None = 0
            GrinderType = 1
            StrategyKey = 2
        End Enum

#End Region

#Region " Private Properties "

        ''' <summary>
        ''' Empty until LoadFromXML runs; each load clears it and refills it with the same three
        ''' keys.
        ''' </summary>
        Private moGrinders As Dictionary(Of GrinderType.eGrinderType, Grinder) = New Dictionary(Of GrinderType.eGrinderType, Grinder)
        Private moStrategies As GrindingStrategyCollection
        ''' <summary>
        ''' Declared WithEvents so the UnknownProperty handler below can supply the GrinderType
        ''' property object.
        ''' </summary>
        Private WithEvents moProperties As PropertyCollection

#End Region

#Region " Constructors "

        Friend Sub New(ByVal abMetric As Boolean)
            moProperties = New PropertyCollection
            moProperties.Add(eProperty.GrinderType, eProperty.GrinderType.ToString, eDataType.Enumeration)
            moProperties.Add(eProperty.StrategyKey, eProperty.StrategyKey.ToString, eDataType.String)

            moStrategies = New GrindingStrategyCollection("Strategy", "Strategies", abMetric)

        End Sub

#End Region

#Region " Private Methods "

        Private Function getProperty(ByVal aeProp As eProperty) As IProperty
            Return moProperties.Item(CInt(aeProp))
        End Function

#End Region

#Region " Private/Public Properties "

        Public ReadOnly Property Strategies() As GrindingStrategyCollection
            Get
                Return moStrategies
            End Get
        End Property

        Public ReadOnly Property GrinderType() As GrinderType
            Get
                Return getProperty(eProperty.GrinderType)
            End Get
        End Property

        Public ReadOnly Property StrategyKey() As TGString
            Get
                Return getProperty(eProperty.StrategyKey)
            End Get
        End Property

        ''' <summary>
        ''' Looks up the grinder for the current GrinderType value, and throws KeyNotFoundException
        ''' if LoadFromXML has not run.
        ''' </summary>
        Public ReadOnly Property SelectedGrinder() As Grinder
            Get
                Return moGrinders.Item(GrinderType.GetValue)
            End Get
        End Property

        Public ReadOnly Property SelectedStrategy() As GrindingStrategy
            Get
                ' A nonzero key length converts to True. An empty key skips the lookup, so the
                ' property returns Nothing.
                If StrategyKey.GetValue.Length Then
                    Return moStrategies.Item(StrategyKey.GetValue)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only the GrinderType id gets a GrinderType object; any other id leaves aoProperty as it
        ''' was passed.
        ''' </summary>
        Private Sub moProperties_UnknownProperty(ByRef aoProperty As LORDATIX.Properties.IProperty, ByVal alTypeID As Integer) Handles moProperties.UnknownProperty
            Select Case CType(alTypeID, eProperty)
                Case eProperty.GrinderType
                    aoProperty = New GrinderType(alTypeID)
            End Select
        End Sub

#End Region

#Region " Friend Methods "

        Friend Sub LoadFromXML(ByVal aoNode As XmlNode)
            XMLReader.LoadData(moProperties, aoNode)
            Dim oSettingsNode As XmlNode
            oSettingsNode = aoNode.SelectSingleNode("GrinderSettings")
            moGrinders.Clear()
            ' All three presets read from the same GrinderSettings node and are told apart by the
            ' type argument.
            moGrinders.Add(GrinderType.eGrinderType.Custom, New Grinder(oSettingsNode, GrinderType.eGrinderType.Custom))
            moGrinders.Add(GrinderType.eGrinderType.Wheelbase18Foot, New Grinder(oSettingsNode, GrinderType.eGrinderType.Wheelbase18Foot))
            moGrinders.Add(GrinderType.eGrinderType.Wheelbase25Foot, New Grinder(oSettingsNode, GrinderType.eGrinderType.Wheelbase25Foot))

            moStrategies.Read(aoNode)

        End Sub

        Friend Sub Save(ByVal aoNode As XmlNode)
            ' Each preset writes back into the same GrinderSettings node under its own type, so
            ' that node must already exist.
            moGrinders.Item(GrinderType.eGrinderType.Custom).Save(aoNode.SelectSingleNode("GrinderSettings"), GrinderType.eGrinderType.Custom)
            moGrinders.Item(GrinderType.eGrinderType.Wheelbase18Foot).Save(aoNode.SelectSingleNode("GrinderSettings"), GrinderType.eGrinderType.Wheelbase18Foot)
            moGrinders.Item(GrinderType.eGrinderType.Wheelbase25Foot).Save(aoNode.SelectSingleNode("GrinderSettings"), GrinderType.eGrinderType.Wheelbase25Foot)

            ' Strategies are written into an existing Strategies child node.
            moStrategies.Write(aoNode.SelectSingleNode("Strategies"))

        End Sub

        ''' <summary>
        ''' Only the metric flag of the unit information is used.
        ''' </summary>
        Friend Sub SetUnits(ByVal aoUnitinfo As Common.UnitInformation)
            For Each oGrinder As Grinder In moGrinders.Values
                oGrinder.SetUnitSystem(aoUnitinfo.UsingMetric)
            Next
            Strategies.SetUnits(aoUnitinfo)
        End Sub

#End Region

    End Class

End Namespace

' Holds the settings for a comparison: the comparison kind, a straightedge wheelbase, a
' profilograph type and a nested set of wavelength-filter inputs. The first three live in one
' property collection that is loaded, saved and unit-switched as a group. The filter inputs sit
' outside that collection, so Read, Write and SetUnitSystem each pass them on by hand.
Imports ZaldaTix.Common.Analyses.PG
Imports LORDATIX.Geometry
Imports LORDATIX.Properties

Namespace Analyses.SAM


   Public NotInheritable Class ComparisonInputs
      ''' <summary>
      ''' Backs the Properties accessor. Every property added in the constructor must be in here to
      ''' take part in XML load, save and unit switching.
      ''' </summary>
      Private ReadOnly _Properties As New PropertyCollection
      Public ReadOnly Property ComparisonType As ComparisonType
      Public ReadOnly Property StraightedgeWheelbase As TGSingle
      Public ReadOnly Property ProfilographType As ProfilographType
      Public ReadOnly Property WavelengthFilter As WavelengthFilterInputs

      Friend Sub New()
         _ComparisonType = New Analyses.SAM.ComparisonType(eProperty.Type)
         Properties.Add(ComparisonType)

         _StraightedgeWheelbase = New TGSingle(eProperty.StraightedgeWheelbase, "StraightedgeWheelbase")
         StraightedgeWheelbase.InitializeUnits(LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
         StraightedgeWheelbase.SetValue(CSng(10))
         Properties.Add(StraightedgeWheelbase)

         _ProfilographType = New ProfilographType(eProperty.ProfilographType)
         ProfilographType.SetValue(ProfilographType.eProfilographType.Wheels12)
         Properties.Add(ProfilographType)

         _WavelengthFilter = New WavelengthFilterInputs()
      End Sub

      Friend Sub Read(aoParentNode As Xml.XmlNode)
         ' Read is handed the node above ComparisonInputs and descends into it, whereas Write
         ' looks for WavelengthFilterInputs directly under the node it receives.
         LORDATIX.Properties.XMLReader.LoadData(Properties, aoParentNode.SelectSingleNode("ComparisonInputs"))
         WavelengthFilter.Read(aoParentNode.SelectSingleNode("ComparisonInputs/WavelengthFilterInputs"))
      End Sub

      Friend Sub Write(aoParentNode As Xml.XmlNode)
         XMLWriter.Write(Properties, aoParentNode)
         WavelengthFilter.Save(aoParentNode.SelectSingleNode("WavelengthFilterInputs"))
      End Sub

      Friend Sub SetUnitSystem(abMetric As Boolean)
         Properties.SetUnitSystem(abMetric)
         WavelengthFilter.SetUnits(abMetric)
      End Sub

      Private ReadOnly Property Properties As PropertyCollection
         Get
            Return _Properties
         End Get
      End Property

      Private Enum eProperty As Integer
         ''' <summary>
         ''' IDs start at 1 and each one is passed to exactly one property's constructor, so they
         ''' must stay distinct.
         ''' </summary>
         Type = 1
         StraightedgeWheelbase
         ProfilographType
      End Enum
   End Class

End Namespace

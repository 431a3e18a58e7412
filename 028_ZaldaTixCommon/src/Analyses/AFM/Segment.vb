' Represents a faulting-analysis segment whose four statistics are stored in a property collection
' keyed by enum ID, together with its joints. Also defines a collection of segments keyed on
' segment key, and an integer-backed view-type property. Each typed accessor reads its value
' through the default Item property, so the constructor must register every property before it
' sets up units. A unit-system change is applied to both the segment's properties and its joints.
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports System.Collections.ObjectModel

Namespace Analyses.AFM
    Public NotInheritable Class Segment
        Inherits Common.Segment

#Region " Properties "
        ''' <summary>
        ''' These values are the keys under which the constructor registers each property. The typed
        ''' accessors rely on all four being present.
        ''' </summary>
        Friend Enum eProperty
            AccumulatedFaulting = 1
            MaximumFaulting = 2
            MinJointSpacing = 3
            MaxJointSpacing = 4
        End Enum

        Private ReadOnly Property Properties As LORDATIX.Properties.PropertyCollection
        Friend Default ReadOnly Property Item(ByVal aiID As eProperty) As LORDATIX.Properties.IProperty
            Get
                Return Properties.Item(aiID)
            End Get
        End Property

        Public ReadOnly Property AccumulatedFaulting As LORDATIX.Properties.TGSingle
            Get
                Return Item(eProperty.AccumulatedFaulting)
            End Get
        End Property

        Public ReadOnly Property MaximumFaulting As LORDATIX.Properties.TGSingle
            Get
                Return Item(eProperty.MaximumFaulting)
            End Get
        End Property

        Friend ReadOnly Property MinJointSpacing As LORDATIX.Properties.TGSingle
            Get
                Return Item(eProperty.MinJointSpacing)
            End Get
        End Property

        Public ReadOnly Property MaxJointSpacing As LORDATIX.Properties.TGSingle
            Get
                Return Item(eProperty.MaxJointSpacing)
            End Get
        End Property

        Public ReadOnly Property Joints As JointCollection

#End Region
#Region " Public "
        Public Sub New(abUsingMetric As Boolean)
            ' Properties must be added before the InitializeUnits calls below, because each
            ' accessor reads its property back from this collection.
            _Properties = New LORDATIX.Properties.PropertyCollection()

            Properties.Add(eProperty.AccumulatedFaulting, "", LORDATIX.Properties.eDataType.DTSingle)
            Properties.Add(eProperty.MaximumFaulting, "", LORDATIX.Properties.eDataType.DTSingle)
            Properties.Add(eProperty.MinJointSpacing, "", LORDATIX.Properties.eDataType.DTSingle)
            Properties.Add(eProperty.MaxJointSpacing, "", LORDATIX.Properties.eDataType.DTSingle)

            ' Faulting uses inches or millimeters and joint spacing uses feet or meters, with the
            ' metric flag choosing one unit from each pair.
            AccumulatedFaulting.InitializeUnits(abUsingMetric, eUnit.Inches, eUnit.Millimeters)
            MaximumFaulting.InitializeUnits(abUsingMetric, eUnit.Inches, eUnit.Millimeters)
            MinJointSpacing.InitializeUnits(abUsingMetric, eUnit.Feet, eUnit.Meters)
            MaxJointSpacing.InitializeUnits(abUsingMetric, eUnit.Feet, eUnit.Meters)

            _Joints = New JointCollection
        End Sub

#End Region
#Region " Friend "
        ''' <summary>
        ''' Sets the common information for the specified segment.
        ''' </summary>
        Friend Sub Read(aoSegment As Common.Segment)
            ' Only the key and the index values are copied; the joints and the four statistics are
            ' left as they are. The collection indexes a segment by Key when it is added, so Read
            ' should run before the segment is added to a SegmentCollection.
            Key = aoSegment.Key
            StartIndex.SetValue(aoSegment.StartIndex.GetValue)
            StopIndex.SetValue(aoSegment.StopIndex.GetValue)
        End Sub
#End Region
#Region " IPropertyContainer "
        ''' <summary>
        ''' Because this method shadows the base one, it runs only when called through an AFM
        ''' Segment reference. A call through a Common.Segment reference reaches the base method
        ''' instead.
        ''' </summary>
        Public Shadows Sub SetUnitSystem(ByVal abMetric As Boolean)
            Properties.SetUnitSystem(abMetric)
            Joints.SetUnitSystem(abMetric)
        End Sub
#End Region

    End Class

    Public NotInheritable Class SegmentCollection
        Inherits KeyedCollection(Of String, Segment)

#Region " Public "
        ''' <summary>
        ''' When the key is absent, aValue is set to Nothing and the result is False. Otherwise
        ''' aValue is filled by a second lookup.
        ''' </summary>
        Public Shadows Function TryGetValue(aKey As String, ByRef aValue As Segment) As Boolean
            Dim lbResult As Boolean
            If Contains(aKey) Then
                aValue = Item(aKey)
                lbResult = True
            Else
                aValue = Nothing
                lbResult = False
            End If
            Return lbResult
        End Function
#End Region
#Region " KeyedCollection "
        ''' <summary>
        ''' Segments are indexed by Key, so adding two segments with the same key fails.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As Segment) As String
            Return item.Key
        End Function
#End Region
    End Class
    ''' <summary>
    ''' ViewType property.
    ''' </summary>
    Public NotInheritable Class ViewType
        Inherits LORDATIX.Properties.TGInt32

#Region " Enums "
        ''' <summary>
        ''' View types.
        ''' </summary>
        Public Enum eViewType
            Undefined
            Inputs
            Joints
            Results
        End Enum
#End Region
#Region " Property "
        Public Function GetValue() As eViewType
            ' The stored integer is cast without a range check, so out-of-range values come back
            ' as unnamed eViewType values.
            Return CType(miValue, eViewType)
        End Function

        Public Sub SetValue(ByVal Value As eViewType)
            miValue = Value
        End Sub
#End Region
#Region " Static "
        Public Overloads Shared Function ToString(ByVal Value As eViewType) As String
            ' Undefined, and any value outside the three named views, maps to an empty string; the
            ' named views use localized strings.
            Select Case Value
                Case eViewType.Inputs : Return Languages.Strings.Inputs
                Case eViewType.Joints : Return Languages.Strings.Joints
                Case eViewType.Results : Return Languages.Strings.Results
                Case Else : Return ""
            End Select
        End Function
#End Region
#Region " Friend "
        Public Sub New(ByVal aiID As Integer)
            ID = aiID
            DataType = LORDATIX.Properties.eDataType.DTInheritedInt32
            moReady.Push(True)
        End Sub
#End Region
#Region " Object Overrides "
        ''' <summary>
        ''' Delegates to the shared overload using the current value.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Return ToString(GetValue)
        End Function
#End Region
    End Class

End Namespace

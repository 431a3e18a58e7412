' Holds the results of an APS analysis as a fixed set of typed, unit-aware property objects:
' offsets, crop start and stop indices, correlation arrays and cropped filtered profiles. Each
' field is created from its own eProperty member. The constructor then gives each length-like
' value its units and registers all of them in one private PropertyCollection. SetUnitSystem works
' only through that collection, so a value changes unit system only if the constructor added it.
' Callers read and write the values through the read-only properties, which return the stored
' objects.
Imports LORDATIX.Properties

Namespace Analyses.APS

''' <summary>
''' Class for collection of Properties.
''' </summary>
Public NotInheritable Class Results

#Region "Private Fields"

    ''' <summary>
    ''' Assigned only in the constructor. It gathers every result property so that a unit-system
    ''' change can be applied to all of them in one call.
    ''' </summary>
    Private _Properties As LORDATIX.Properties.PropertyCollection

    ''' <summary>
    ''' Field initializers run before the constructor body, so each of these objects already exists
    ''' when the constructor reaches it through the public properties.
    ''' </summary>
    Private _AbsoluteOffset As New TGDouble(eProperty.AbsoluteOffset)

    Private _AdjustedInterval As New TGSingle(eProperty.AdjustedInterval)

    Private _BasisFilteredStartIndex As New TGInt32(eProperty.BasisFilteredStartIndex)

    Private _BasisFilteredStopIndex As New TGInt32(eProperty.BasisFilteredStopIndex)

    Private _BasisStartIndex As New TGInt32(eProperty.BasisStartIndex)

    Private _BasisStopIndex As New TGInt32(eProperty.BasisStopIndex)

    Private _CompFilteredStartIndex As New TGInt32(eProperty.CompFilteredStartIndex)

    Private _CompFilteredStopIndex As New TGInt32(eProperty.CompFilteredStopIndex)

    Private _CompStartIndex As New TGInt32(eProperty.CompStartIndex)

    Private _CompStopIndex As New TGInt32(eProperty.CompStopIndex)

    Private _CorrelationOffsets As New TGSingleArray(eProperty.CorrelationOffsets)

    Private _CorrelationValues As New TGSingleArray(eProperty.CorrelationValues)

    Private _DifferenceOffset As New TGDouble(eProperty.DifferenceOffset)

    Private _FilteredBasisCropped As New TGSingleArray(eProperty.FilteredBasisCropped)

    Private _FilteredComparisonCropped As New TGSingleArray(eProperty.FilteredComparisonCropped)

    Private _MaxCorrelationValue As New TGSingle(eProperty.MaxCorrelationValue)

    Private _RelativeOffset As New TGSingle(eProperty.RelativeOffset)

#End Region 'Private Fields

#Region "Public Constructors"

    ''' <summary>
    ''' The abUsingMetric flag is passed to each paired InitializeUnits call with an imperial and a
    ''' metric unit. Offsets get feet or metres, and the interval gets inches or millimetres. The
    ''' two correlation values use the single-unit overload with no unit.
    ''' </summary>
    Public Sub New(ByVal abUsingMetric As Boolean)

        AbsoluteOffset.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        AdjustedInterval.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters)
        CorrelationOffsets.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        CorrelationValues.InitializeUnits(LORDATIX.Units.eUnit.None)
        DifferenceOffset.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        ' The cropped filtered profiles take the finer length units of elevations, unlike the
        ' offsets, which take feet or metres.
        FilteredBasisCropped.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters)
        FilteredComparisonCropped.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Millimeters)
        MaxCorrelationValue.InitializeUnits(LORDATIX.Units.eUnit.None)
        RelativeOffset.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)

        ' Create a new properties collection
        _Properties = New PropertyCollection()
        ' Events are switched off before any property is added, and this class never sets
        ' AllowEvents again.
        Properties.AllowEvents = False

        ' Add all the properties to the collection
        Properties.Add(AbsoluteOffset)
        Properties.Add(AdjustedInterval)
        ' The eight start and stop indices are plain Int32 values with no InitializeUnits call, so
        ' they are only registered.
        Properties.Add(BasisFilteredStartIndex)
        Properties.Add(BasisFilteredStopIndex)
        Properties.Add(BasisStartIndex)
        Properties.Add(BasisStopIndex)
        Properties.Add(CompFilteredStartIndex)
        Properties.Add(CompFilteredStopIndex)
        Properties.Add(CompStartIndex)
        Properties.Add(CompStopIndex)
        Properties.Add(CorrelationOffsets)
        Properties.Add(CorrelationValues)
        Properties.Add(DifferenceOffset)
        Properties.Add(FilteredBasisCropped)
        Properties.Add(FilteredComparisonCropped)
        Properties.Add(MaxCorrelationValue)
        Properties.Add(RelativeOffset)

    End Sub

#End Region 'Public Constructors

#Region "Private Properties"

    Private ReadOnly Property Properties As LORDATIX.Properties.PropertyCollection
        Get
            Return _Properties
        End Get
    End Property

#End Region 'Private Properties

#Region "Public Properties"

    Public ReadOnly Property AbsoluteOffset As TGDouble
        Get
            Return _AbsoluteOffset
        End Get
    End Property

    Public ReadOnly Property AdjustedInterval As TGSingle
        Get
            Return _AdjustedInterval
        End Get
    End Property

    Public ReadOnly Property BasisFilteredStartIndex As TGInt32
        Get
            Return _BasisFilteredStartIndex
        End Get
    End Property

    Public ReadOnly Property BasisFilteredStopIndex As TGInt32
        Get
            Return _BasisFilteredStopIndex
        End Get
    End Property

    Public ReadOnly Property BasisStartIndex As TGInt32
        Get
            Return _BasisStartIndex
        End Get
    End Property

    Public ReadOnly Property BasisStopIndex As TGInt32
        Get
            Return _BasisStopIndex
        End Get
    End Property

    Public ReadOnly Property CompFilteredStartIndex As TGInt32
        Get
            Return _CompFilteredStartIndex
        End Get
    End Property

    Public ReadOnly Property CompFilteredStopIndex As TGInt32
        Get
            Return _CompFilteredStopIndex
        End Get
    End Property

    Public ReadOnly Property CompStartIndex As TGInt32
        Get
            Return _CompStartIndex
        End Get
    End Property

    Public ReadOnly Property CompStopIndex As TGInt32
        Get
            Return _CompStopIndex
        End Get
    End Property

    Public ReadOnly Property CorrelationOffsets As TGSingleArray
        Get
            Return _CorrelationOffsets
        End Get
    End Property

    Public ReadOnly Property CorrelationValues As TGSingleArray
        Get
            Return _CorrelationValues
        End Get
    End Property

    Public ReadOnly Property DifferenceOffset As TGDouble
        Get
            Return _DifferenceOffset
        End Get
    End Property

    Public ReadOnly Property FilteredBasisCropped As TGSingleArray
        Get
            Return _FilteredBasisCropped
        End Get
    End Property

    Public ReadOnly Property FilteredComparisonCropped As TGSingleArray
        Get
            Return _FilteredComparisonCropped
        End Get
    End Property

    Public ReadOnly Property MaxCorrelationValue As TGSingle
        Get
            Return _MaxCorrelationValue
        End Get
    End Property

    Public ReadOnly Property RelativeOffset As TGSingle
        Get
            Return _RelativeOffset
        End Get
    End Property

#End Region 'Public Properties

#Region "Public Methods"

    ''' <summary>
    ''' Delegates to the collection, so it reaches exactly the seventeen properties added in the
    ''' constructor, including those set up with no unit.
    ''' </summary>
    Public Sub SetUnitSystem(ByVal abMetric As Boolean)
        ' Set unit system for applicable elements
        Properties.SetUnitSystem(abMetric)
    End Sub

#End Region 'Public Methods

#Region "Private Enumerations"

    ''' <summary>
    ''' Values are given explicitly, so member order does not matter and does not match the field
    ''' order. The value 3 is not used, so a new member can take any value not already listed.
    ''' </summary>
    Private Enum eProperty As Integer
        CorrelationOffsets = 1
        CorrelationValues = 2
        DifferenceOffset = 4
        FilteredBasisCropped = 5
        FilteredComparisonCropped = 6
        RelativeOffset = 7
        MaxCorrelationValue = 8
        BasisFilteredStartIndex = 9
        BasisFilteredStopIndex = 10
        CompFilteredStartIndex = 11
        CompFilteredStopIndex = 12
        AbsoluteOffset = 13
        AdjustedInterval = 14
        BasisStartIndex = 15
        BasisStopIndex = 16
        CompStartIndex = 17
        CompStopIndex = 18
    End Enum

#End Region 'Private Enumerations

End Class ' Results
End Namespace

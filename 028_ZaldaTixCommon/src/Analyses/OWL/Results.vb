' Holds one set of OWL analysis results. A cropped WIM index array and its uncropped start and
' stop indexes are kept as properties in a property collection. A comparison profile and a list of
' acceptable segments are kept as plain fields. The properties are registered in the constructor
' and later switched between unit systems through SetUnitSystem.
Imports LORDATIX

Namespace Analyses.OWL
Partial Public NotInheritable Class Results

#Region "Private Variables"
    Private moPlotWIMSeries As New WavelengthFilterResult
    Private maAcceptableWIMSegments As New List(Of SegmentStats)
#End Region 'Private Variables

#Region "Constructor"
    Friend Sub New(ByVal abUsingMetric As Boolean)
        ' Field initializers, including moProperties declared further down, run after MyBase.New
        ' and before the Add calls below, so the collection already exists here.
        MyBase.new()

        moProperties.Add(eProperty.WIMIndexCropped, String.Empty, Properties.eDataType.TGSingleArray)
        moProperties.Add(eProperty.UncroppedStartIndex, String.Empty, Properties.eDataType.TGInt32)
        moProperties.Add(eProperty.UncroppedStopIndex, String.Empty, Properties.eDataType.TGInt32)

        ' Only the WIM index carries units, inches per mile or millimetres per kilometre chosen by
        ' abUsingMetric; the two indexes are plain integers.
        DirectCast(Me.WIMIndexCropped, Properties.IPropertyNumeric).InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer)
    End Sub
#End Region 'Constructor

#Region "Properties"

    Private ReadOnly Property PropertyItem(ByVal aiProperty As eProperty) As Properties.IProperty
        Get
            Return moProperties.Item(aiProperty)
        End Get
    End Property

    Public ReadOnly Property WIMIndexCropped() As Properties.TGSingleArray
        Get
            Return PropertyItem(eProperty.WIMIndexCropped)
        End Get
    End Property

    Public ReadOnly Property UncroppedStartIndex() As Properties.TGInt32
        Get
            Return PropertyItem(eProperty.UncroppedStartIndex)
        End Get
    End Property

    Public ReadOnly Property UncroppedStopIndex() As Properties.TGInt32
        Get
            Return PropertyItem(eProperty.UncroppedStopIndex)
        End Get
    End Property

    Public ReadOnly Property ComparisonProfile() As WavelengthFilterResult
        Get
            Return moPlotWIMSeries
        End Get
    End Property

    Public ReadOnly Property AcceptableSegments() As ICollection(Of SegmentStats)
        Get
            Return maAcceptableWIMSegments
        End Get
    End Property

    Private WithEvents moProperties As New Properties.PropertyCollection
#End Region 'Properties

#Region "ZaldaTix Internal"
    ''' <summary>
    ''' Changes units only for properties held in moProperties, so ComparisonProfile and
    ''' AcceptableSegments are left untouched.
    ''' </summary>
    Friend Sub SetUnitSystem(ByVal abUsingMetric As Boolean)
        moProperties.SetUnitSystem(abUsingMetric)
    End Sub
#End Region 'ZaldaTix Internal
End Class
End Namespace

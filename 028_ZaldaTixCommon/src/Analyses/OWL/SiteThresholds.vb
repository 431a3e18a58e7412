' Stores lower and upper threshold values for two site types, Type 1 and Type 2, as four
' single-precision properties in one property collection. The constructor registers the four
' properties, gives each the inches-per-mile or millimetres-per-kilometre unit pair, and sets
' their defaults. Callers read them through the Lower and Upper lookups by site type, and SetUnits
' moves all four to another unit system together.
Imports LORDATIX

Namespace Analyses.OWL
Partial Public NotInheritable Class SiteThresholds
#Region "Private Member Variables"
    Private moProperties As New Properties.PropertyCollection
#End Region 'Private Member Variables

#Region "Constructor"
    Friend Sub New(ByVal abUsingMetric As Boolean)
        MyBase.new()

        ' Each enum key gets one property here, and the private accessors below return whatever is
        ' stored under that key as TGSingle, so the registered data type must stay TGSingle.
        moProperties.Add(eProperty.Type1Lower, String.Empty, Properties.eDataType.TGSingle)
        moProperties.Add(eProperty.Type1Upper, String.Empty, Properties.eDataType.TGSingle)
        moProperties.Add(eProperty.Type2Lower, String.Empty, Properties.eDataType.TGSingle)
        moProperties.Add(eProperty.Type2Upper, String.Empty, Properties.eDataType.TGSingle)

        DirectCast(Me.Type1Lower, Properties.IPropertyNumeric).InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer)
        DirectCast(Me.Type1Upper, Properties.IPropertyNumeric).InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer)
        DirectCast(Me.Type2Lower, Properties.IPropertyNumeric).InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer)
        DirectCast(Me.Type2Upper, Properties.IPropertyNumeric).InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MillimetersPerKilometer)

        ' Defaults are always supplied with millimetres per kilometre as their unit, whichever
        ' unit system abUsingMetric selected above.
        Me.Type1Lower.SetValue(1.339, eUnit.MillimetersPerKilometer)
        Me.Type1Upper.SetValue(2.7, eUnit.MillimetersPerKilometer)
        Me.Type2Lower.SetValue(1.861, eUnit.MillimetersPerKilometer)
        Me.Type2Upper.SetValue(3.752, eUnit.MillimetersPerKilometer)
    End Sub
#End Region 'Constructor

#Region "Properties"
    Private ReadOnly Property PropertyItem(ByVal aiProperty As eProperty) As Properties.IProperty
        Get
            Return moProperties.Item(aiProperty)
        End Get
    End Property

    Private ReadOnly Property Type1Lower() As Properties.TGSingle
        Get
            Return PropertyItem(eProperty.Type1Lower)
        End Get
    End Property

    Private ReadOnly Property Type1Upper() As Properties.TGSingle
        Get
            Return PropertyItem(eProperty.Type1Upper)
        End Get
    End Property

    Private ReadOnly Property Type2Lower() As Properties.TGSingle
        Get
            Return PropertyItem(eProperty.Type2Lower)
        End Get
    End Property

    Private ReadOnly Property Type2Upper() As Properties.TGSingle
        Get
            Return PropertyItem(eProperty.Type2Upper)
        End Get
    End Property

    ''' <summary>
    ''' As the default property, thresholds(SiteType.eSiteType.Type1) reads the Type 1 lower bound.
    ''' Only Type1 and Type2 are mapped, and any other value such as None leaves the getter
    ''' returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Lower(ByVal aiSiteType As SiteType.eSiteType) As Properties.TGSingle
        Get
            If aiSiteType = SiteType.eSiteType.Type1 Then
                Return PropertyItem(eProperty.Type1Lower)
            ElseIf aiSiteType = SiteType.eSiteType.Type2 Then
                Return PropertyItem(eProperty.Type2Lower)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same mapping as Lower but returns the upper bound. It is not the default property,
    ''' so it must be called by name.
    ''' </summary>
    Public ReadOnly Property Upper(ByVal aiSiteType As SiteType.eSiteType) As Properties.TGSingle
        Get
            If aiSiteType = SiteType.eSiteType.Type1 Then
                Return PropertyItem(eProperty.Type1Upper)
            ElseIf aiSiteType = SiteType.eSiteType.Type2 Then
                Return PropertyItem(eProperty.Type2Upper)
            End If
        End Get
    End Property
#End Region 'Properties

#Region "ZaldaTix Internal"
    ''' <summary>
    ''' Switches all four thresholds in one call because they share moProperties.
    ''' </summary>
    Friend Sub SetUnits(ByVal abUse As Boolean)
        moProperties.SetUnitSystem(abUse)
    End Sub
#End Region 'ZaldaTix Internal
End Class
End Namespace

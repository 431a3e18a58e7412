' Holds the results of one PC analysis as typed values in the inherited LORDATIX property
' collection. Result keeps summary figures for the run and a string-keyed dictionary of
' ComparisonStats, which carry the per-comparison figures and their measurement units. Each class
' registers its values under enum keys in its constructor and reads them back through a private
' Item lookup and typed getters. Result.SetUnitSystem passes a unit-system change to every stored
' ComparisonStats. ViewType is an Int32 property that stores which view is chosen and turns it
' into a localized caption.
Option Explicit On
Option Infer Off
Option Strict On

Imports ZaldaTix.Languages
Imports LORDATIX.Units

Namespace Analyses.PC
    Public NotInheritable Class Result
        Inherits TGClass

#Region " Class Declarations "

        ''' <summary>
        ''' Each member's integer value, starting at 1, is the key passed to Properties.Add and used
        ''' by Item, so a new member needs both an Add call in the constructor and a getter.
        ''' </summary>
        Private Enum eProperty
            Analyzed = 1
            Selected
            PercentPassing
            Mean
            Min
            Max
            Deviation
            Passed
        End Enum

#End Region ' Class Declarations

        ''' <summary>
        ''' Created empty for each instance and filled by callers through the ComparisonStats
        ''' property; the keys are whatever strings those callers choose.
        ''' </summary>
        Private _ComparisonStats As New Generic.Dictionary(Of String, ComparisonStats)

#Region " Class Properties "

        ''' <summary>
        ''' Turns the enum into its Int32 key and indexes the inherited Properties collection, so
        ''' every getter below depends on that key having been added in the constructor.
        ''' </summary>
        Private ReadOnly Property Item(ByVal aiID As Result.eProperty) As LORDATIX.Properties.IProperty
            Get
                Return Properties(CInt(aiID))
            End Get
        End Property

        Public ReadOnly Property Analyzed() As LORDATIX.Properties.TGBoolean
            Get
                ' The cast works only if the property stored under this key is a TGBoolean, so the
                ' data type given to Properties.Add must stay in step with each getter's return
                ' type.
                Return CType(Item(eProperty.Analyzed), LORDATIX.Properties.TGBoolean)
            End Get
        End Property

        ''' <summary>
        ''' Declared Friend, unlike the other getters, so only code in the same assembly can read or
        ''' set the selection flag.
        ''' </summary>
        Friend ReadOnly Property Selected() As LORDATIX.Properties.TGBoolean
            Get
                Return CType(Item(eProperty.Selected), LORDATIX.Properties.TGBoolean)
            End Get
        End Property

        Public ReadOnly Property PercentPassing() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.PercentPassing), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property Mean() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.Mean), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property Min() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.Min), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property Max() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.Max), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property Deviation() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.Deviation), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property Passed() As LORDATIX.Properties.TGBoolean
            Get
                Return CType(Item(eProperty.Passed), LORDATIX.Properties.TGBoolean)
            End Get
        End Property

#End Region ' Class Properties

#Region " Constructors "

        Public Sub New()

            ' All eight values are registered with an empty second argument.
            Call Properties.Add(eProperty.Analyzed, "", LORDATIX.Properties.eDataType.DTBoolean)
            Call Properties.Add(eProperty.Selected, "", LORDATIX.Properties.eDataType.DTBoolean)
            Call Properties.Add(eProperty.PercentPassing, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.Mean, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.Min, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.Max, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.Deviation, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.Passed, "", LORDATIX.Properties.eDataType.DTBoolean)
            ' Only Deviation gets a decimal-digit setting here; the other single values keep
            ' whatever default TGSingle gives them.
            Deviation.NumberDecimalDigits = 1

        End Sub

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' Only loops over the comparison entries in the dictionary; Result's own values get no
        ''' unit setup in this class.
        ''' </summary>
        Public Overrides Sub SetUnitSystem(ByVal abMetric As Boolean)

            For Each loComp As ComparisonStats In ComparisonStats.Values
                loComp.SetUnitSystem(abMetric)
            Next

        End Sub

#End Region ' Methods

#Region " Public Objects "

        ''' <summary>
        ''' Returns the same dictionary instance every time, so callers add and remove entries
        ''' directly, though they cannot replace the dictionary.
        ''' </summary>
        Public ReadOnly Property ComparisonStats As Generic.Dictionary(Of String, ComparisonStats)
            Get
                Return _ComparisonStats
            End Get
        End Property

#End Region ' Public Objects

    End Class

    ''' <summary>
    ''' Values for one comparison, with the unit setup fixed by the flag passed to the constructor.
    ''' </summary>
    Public NotInheritable Class ComparisonStats
        Inherits TGClass

#Region " Class Declarations "

        Private Enum eProperty
            Correlation = 1
            ShapeCoefficient
            RoughnessCoefficient
            OptimalDistanceOffset
            BasisIRI
            CandidateIRI
            IRIPercentDifference
            AdjustedInterval
        End Enum

#End Region ' Class Declarations

#Region " Class Properties "

        Private ReadOnly Property Item(ByVal aiID As eProperty) As LORDATIX.Properties.IProperty
            Get
                Return Properties.Item(CInt(aiID))
            End Get
        End Property

        Public ReadOnly Property Correlation() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.Correlation), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property ShapeCoefficient() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.ShapeCoefficient), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property RoughnessCoefficient() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.RoughnessCoefficient), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property OptimalDistanceOffset() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.OptimalDistanceOffset), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property BasisIRI() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.BasisIRI), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property CandidateIRI() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.CandidateIRI), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property IRIPercentDifference() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.IRIPercentDifference), LORDATIX.Properties.TGSingle)
            End Get
        End Property

        Public ReadOnly Property AdjustedInterval() As LORDATIX.Properties.TGSingle
            Get
                Return CType(Item(eProperty.AdjustedInterval), LORDATIX.Properties.TGSingle)
            End Get
        End Property

#End Region ' Class Properties

#Region " Constructors "

        ''' <summary>
        ''' The flag picks between the two units given for the offset, both IRI values and the
        ''' interval; SetUnitSystem, called through Result, can switch them later.
        ''' </summary>
        Public Sub New(ByVal abUsingMetric As Boolean)
            Call Properties.Add(eProperty.Correlation, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.ShapeCoefficient, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.RoughnessCoefficient, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.OptimalDistanceOffset, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.BasisIRI, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.CandidateIRI, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.IRIPercentDifference, "", LORDATIX.Properties.eDataType.DTSingle)
            Call Properties.Add(eProperty.AdjustedInterval, "", LORDATIX.Properties.eDataType.DTSingle)

            ' Correlation, RoughnessCoefficient and IRIPercentDifference are set up with
            ' eUnit.None instead of a unit pair, so the metric flag does not apply to them.
            Correlation.InitializeUnits(eUnit.None)
            Correlation.NumberDecimalDigits = 2

            RoughnessCoefficient.InitializeUnits(eUnit.None)
            RoughnessCoefficient.NumberDecimalDigits = 2

            ' Unit setup comes before the digit count for each value; BasisIRI and CandidateIRI
            ' below get units but no digit count.
            OptimalDistanceOffset.InitializeUnits(abUsingMetric, eUnit.Inches, eUnit.Millimeters)
            OptimalDistanceOffset.NumberDecimalDigits = 1

            BasisIRI.InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MetersPerKM)
            CandidateIRI.InitializeUnits(abUsingMetric, eUnit.InchesPerMile, eUnit.MetersPerKM)
            IRIPercentDifference.InitializeUnits(eUnit.None)
            IRIPercentDifference.NumberDecimalDigits = 2

            ' ShapeCoefficient gets a digit count but no InitializeUnits call.
            ShapeCoefficient.NumberDecimalDigits = 3

            ' AdjustedInterval gets units but keeps the default digit count.
            AdjustedInterval.InitializeUnits(abUsingMetric, eUnit.Feet, eUnit.Meters)
        End Sub

#End Region ' Constructors

    End Class

    ''' <summary>
    ''' A single Int32 property whose stored number is treated as an eViewType.
    ''' </summary>
    Public NotInheritable Class ViewType
        Inherits LORDATIX.Properties.TGInt32

#Region " Enumerations "

        Public Enum eViewType
            Undefined = 0
            Inputs = 1
            ResultsSummary = 2
            ResultsDetails = 3
        End Enum

#End Region ' Enumerations

#Region " Constructors "

        ''' <summary>
        ''' The base is built first, then the ID and data type are set, and only then is True pushed
        ''' onto the inherited moReady stack.
        ''' </summary>
        Public Sub New(ByVal aiID As Int32)

            Call MyBase.New()

            MyBase.ID = aiID

            MyBase.DataType = LORDATIX.Properties.eDataType.DTInt32

            Call moReady.Push(True)

        End Sub

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' CType does not check the range, so a stored number outside 0 to 3 comes back as an
        ''' undefined enum value instead of raising an error.
        ''' </summary>
        Public Function GetValue() As eViewType

            Return CType(Me.miValue, eViewType)

        End Function

        ''' <summary>
        ''' Stores the enum's integer directly in miValue, the same field GetValue reads.
        ''' </summary>
        Public Sub SetValue(Value As eViewType)

            Me.miValue = CType(Value, Integer)

        End Sub

        ''' <summary>
        ''' Hands the current stored value to the shared overload.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String

            Return ToString(Me.GetValue)

        End Function

        ''' <summary>
        ''' Maps each view to a localized string from Strings. For example, 2 returns
        ''' Strings.PCResultsSummary, while Undefined (0) or an unlisted number such as 7 falls to
        ''' Case Else and returns an empty string.
        ''' </summary>
        Public Overloads Shared Function ToString(Value As eViewType) As String

            Select Case Value
                Case eViewType.Inputs
                    Return Strings.Inputs
                Case eViewType.ResultsDetails
                    Return Strings.PCResultsDetails
                Case eViewType.ResultsSummary
                    Return Strings.PCResultsSummary
                Case Else
                    Return ""
            End Select

        End Function

#End Region ' Methods

    End Class

End Namespace

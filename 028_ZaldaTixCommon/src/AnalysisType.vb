' Wraps an analysis-type value as an ordinal integer property, built on TGInt32, so it can sit in
' property collections while still being read and written as the eAnalysisType enum. GetValue and
' SetValue convert between the stored integer miValue and the enum. The two ToString overloads and
' the two ToShortString overloads turn a value into a localized resource label. The long form
' defers to the short label for the three ride-statistics variants.
Imports LORDATIX.Properties

'extend an enum into a class
Public NotInheritable Class AnalysisType
    Inherits TGInt32

    ''' <summary>
    ''' Gaps in the numbering (5 and 12) are not members, so an integer 5 or 12 cast to this enum
    ''' matches no case in the conversions below.
    ''' </summary>
    Public Enum eAnalysisType
        None = 0
        RideStats = 1
        PowerSpectralDensity = 2
        Profilograph = 3
        RollingStraightedge = 4
        CrossCorrelation = 6
        PrecisionBias = 7
        SegmentedRideStats = 8
        LocalizedRoughness = 9
        RideStatsContinuous = 10
        SmoothnessAssurance = 11
        ProfilerCertification = 13
        RideQuality = 14
        AutomatedFaulting = 15
        OWL = 16
        APS = 17
    End Enum

#Region " Constructors "
    ''' <summary>
    ''' Sets only the ID and data type and leaves miValue at its default of 0 (None). It also pushes
    ''' True onto the base's moReady, which the other constructor does not do.
    ''' </summary>
    Public Sub New(ByVal aiID As Integer)

        Me.ID = aiID
        Me.DataType = eDataType.Ordinal
        moReady.Push(True)

    End Sub

    ''' <summary>
    ''' Passes ID and name to the base constructor and stores the enum as its integer value, so
    ''' GetValue returns ae right away.
    ''' </summary>
    Friend Sub New(ByVal ae As eAnalysisType, ByVal ai As Integer, ByVal asName As String)
        MyBase.New(ai, asName)
        Me.DataType = eDataType.Ordinal
        miValue = CInt(ae)
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Shadows hides the base GetValue only for calls made through an AnalysisType reference; a
    ''' call through a TGInt32 reference still runs the base method.
    ''' </summary>
    Public Shadows Function GetValue() As eAnalysisType
        Return CType(miValue, eAnalysisType)
    End Function
    Public Shadows Sub SetValue(ByVal Value As eAnalysisType)
        miValue = CInt(Value)
    End Sub
#End Region

#Region " Conversion "
    ''' <summary>
    ''' Declared Overloads, not Overrides, so this runs only when the call is made through an
    ''' AnalysisType reference.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return ToString(GetValue)
    End Function

    ''' <summary>
    ''' Values that match no case, such as an integer 5 cast to the enum, fall through the Select,
    ''' and the function returns Nothing.
    ''' </summary>
    Public Overloads Shared Function ToString(ByVal Value As eAnalysisType) As String
        Select Case Value
            Case eAnalysisType.None
                Return String.Empty
            Case eAnalysisType.CrossCorrelation
                Return My.Resources.Strings.AnalysisCC
            Case eAnalysisType.LocalizedRoughness
                Return My.Resources.Strings.AnalysisRoughness
            Case eAnalysisType.PowerSpectralDensity
                Return My.Resources.Strings.AnalysisPSD
            Case eAnalysisType.PrecisionBias
                Return My.Resources.Strings.AnalysisPB
            Case eAnalysisType.ProfilerCertification
                Return My.Resources.Strings.AnalysisCertification
            Case eAnalysisType.Profilograph
                Return My.Resources.Strings.AnalysisProfilograph
            Case eAnalysisType.RideQuality
                Return My.Resources.Strings.AnalysisRideQuality
            Case eAnalysisType.RollingStraightedge
                Return My.Resources.Strings.AnalysisStraightedge
            Case eAnalysisType.SmoothnessAssurance
                Return My.Resources.Strings.AnalysisSA
            Case eAnalysisType.AutomatedFaulting
                Return My.Resources.Strings.AnalysisFaulting
            Case eAnalysisType.OWL
                Return My.Resources.Strings.AnalysisOWL
            Case eAnalysisType.APS
                Return My.Resources.Strings.AnalysisAPS
            ' These three have no long resource string, so the long name is the short one, e.g.
            ' SegmentedRideStats yields ShortSegmentedStats.
            Case eAnalysisType.RideStats, eAnalysisType.SegmentedRideStats, eAnalysisType.RideStatsContinuous
                Return ToShortString(Value)
        End Select
    End Function

    ''' <summary>
    ''' Unlike ToString, this covers every enum member. Only values outside the enum return Nothing.
    ''' </summary>
    Public Shared Shadows Function ToShortString(ByVal aeValue As eAnalysisType) As String
        Select Case aeValue
            Case eAnalysisType.None
                Return String.Empty
            Case eAnalysisType.CrossCorrelation
                Return My.Resources.ShortCC
            Case eAnalysisType.LocalizedRoughness
                Return My.Resources.ShortLRI
            Case eAnalysisType.PowerSpectralDensity
                Return My.Resources.ShortPSD
            Case eAnalysisType.PrecisionBias
                Return My.Resources.ShortAccuracy
            Case eAnalysisType.ProfilerCertification
                Return My.Resources.ShortCertification
            Case eAnalysisType.Profilograph
                Return My.Resources.ShortProfilograph
            Case eAnalysisType.RideQuality
                Return My.Resources.ShortRideQuality
            Case eAnalysisType.RideStats
                Return My.Resources.ShortRideStats
            Case eAnalysisType.RideStatsContinuous
                Return My.Resources.ShortContinuousStats
            Case eAnalysisType.RollingStraightedge
                Return My.Resources.ShortStraightedge
            Case eAnalysisType.SegmentedRideStats
                Return My.Resources.ShortSegmentedStats
            Case eAnalysisType.SmoothnessAssurance
                Return My.Resources.ShortSmoothness
            Case eAnalysisType.AutomatedFaulting
                Return My.Resources.ShortFaulting
            Case eAnalysisType.OWL
                Return My.Resources.ShortOWL
            Case eAnalysisType.APS
                Return My.Resources.ShortAPS
        End Select
    End Function
    Public Shadows Function ToShortString() As String
        Return ToShortString(GetValue)
    End Function
#End Region

End Class

' Bundles a fixed set of unit choices: milepost or distance mode, metric or not, and distance and
' elevation units. The constructor sets them once, and read-only properties expose them.
' LocationText combines them into a localized location label.
Imports LORDATIX

Public Structure UnitInformation

    Public Sub New(ByVal abUsingMileposts As Boolean, ByVal abUsingMetric As Boolean, ByVal abDistanceUnit As LORDATIX.eUnit, ByVal abElevationUnit As LORDATIX.eUnit)

        UsingMetric = abUsingMetric
        UsingMileposts = abUsingMileposts

        DistanceUnit = abDistanceUnit
        ElevationUnit = abElevationUnit

    End Sub

    Public ReadOnly Property UsingMileposts As Boolean

    Public ReadOnly Property UsingMetric As Boolean

    Public ReadOnly Property DistanceUnit As LORDATIX.eUnit
    Public ReadOnly Property ElevationUnit As LORDATIX.eUnit

    Public ReadOnly Property LocationText As String
        Get
            ' In milepost mode only UsingMetric picks the unit, kilometer or foot, and
            ' DistanceUnit is ignored. Otherwise DistanceUnit is used. ElevationUnit plays no part
            ' here.
            If UsingMileposts Then
                If UsingMetric Then
                    Return "" & Languages.My.Resources.Strings.Milepost & LORDATIX.UnitConversion.Unit(eUnit.Kilometer).ToString(eUnitFormat.Singular)
                Else
                    Return "" & Languages.My.Resources.Strings.Milepost & LORDATIX.UnitConversion.Unit(eUnit.Foot).ToString(eUnitFormat.Singular)
                End If
            Else
                Return "" & Languages.My.Resources.Strings.Distance & LORDATIX.UnitConversion.Unit(DistanceUnit).ToString(eUnitFormat.Singular)
            End If
        End Get
    End Property

End Structure

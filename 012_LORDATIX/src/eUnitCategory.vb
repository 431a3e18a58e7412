''' <summary>
''' Lists unit categories with every value written out, from Undefined at 0 through
''' StrengthToMaturityRatio at 46, with no gaps or repeats. Undefined is 0, so it is the default for
''' an unassigned variable, and None is a real category at 1. Because the values are explicit,
''' members can be reordered in source without changing stored numbers.
''' </summary>
Public Enum eUnitCategory
    'A generic name so we can count on Undefined always being defined as the first enum to serve as the default
    Undefined = 0

    None = 1
    Distance = 2
    Area = 3
    SurfaceArea = 4
    Volume = 5
    Time = 6
    Velocity = 7
    Mass = 8
    Density = 9
    SpecificWeight = 10
    Force = 11
    Pressure = 12
    AbsoluteViscosity = 13
    KinematicViscosity = 14
    Temperature = 15
    CTE = 16
    ThermalConductivity = 17
    HeatFlux = 18
    HeatEnergy = 19
    SpecificHeat = 20
    HeatOfHydration = 21
    ActivationEnergy = 22
    PCCMaturityTempTimeFactor = 23
    InternationalRoughnessIndex = 24
    Inconvertible = 25
    PSDElevation = 26
    PSDSlopeWaveNumber = 27
    PSDAcceleration = 28
    Freqency = 29
    RMSVerticalAcceleration = 30
    Slope = 31
    UnitCostByArea = 32
    MaintenanceRate = 33
    Percentage = 34
    Strains = 35
    EvaporationRate = 36
    UnitCostByMass = 37
    UnitCostByVolume = 38
    VolumeFraction = 39
    VolumePerUnitMass = 40
    Charge = 41
    Bleeding = 42
    TemporalFrequencies = 43
    TranslationalStiffness = 44
    TemperatureDifferential = 45
    StrengthToMaturityRatio = 46

End Enum

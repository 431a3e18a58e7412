''' <summary>
''' Numbers every measurement unit, plus the Metric and USCS systems, as a single integer-valued
''' enum. Values are implicit from None at 0 up to 203; MeterPerMin is then fixed at 210 and USFeet
''' follows at 211, so 204 to 209 are unused and no two members share a value. The trailing comment
''' on each member records its current number. Because later values depend on position, inserting or
''' removing a member shifts every value after it.
''' </summary>
<System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True, Feature:="renaming")>
Public Enum eUnit
    ''' <summary>
    ''' As the first member it is 0, the value a new eUnit variable holds before assignment.
    ''' </summary>
    None

    ''' <summary>
    ''' Lengths run from 1 through 8, US customary first and then metric, from smallest to largest.
    ''' </summary>
    Inches  '1
    Feet    '2
    Yards   '3
    Miles   '4
    Millimeters '5
    Centimeters '6
    Meters      '7
    Kilometers  '8

    PCI     '9
    PCF     '10
    PCY     '11
    TonPerCUY '12
    KGPerCUM  '13
    GramPerCUCM '14
    MetricTonPerCUM '15

    ''' <summary>
    ''' Pressures occupy 16 to 20, and LBF at 21 begins the force units.
    ''' </summary>
    PSI     '16
    PSF     '17
    Pa      '18
    KiloPa  '19
    MegaPa  '20
    LBF     '21

    Kilogram    '22
    Newton      '23

    ''' <summary>
    ''' Speeds are 24 to 28; MeterPerMin, also a speed, sits at 210 rather than in this group.
    ''' </summary>
    FeetPerSec  '24
    FeetPerMin  '25
    KPH         '26
    MetersPerSec '27
    MPH         '28

    SQInches    '29
    SQFeet      '30
    SQYards     '31

    SQMeters    '32

    ''' <summary>
    ''' Temperatures are not contiguous: DegreesC is 33 and DegreesF is 35 with Slug between them,
    ''' while DegreesK and DegreesR are 86 and 87.
    ''' </summary>
    DegreesC    '33
    Slug        '34
    DegreesF    '35

    ''' <summary>
    ''' Durations run from 36 to 39, and Years continues them at 42, separated by the two tonnage
    ''' members.
    ''' </summary>
    Seconds     '36
    Minutes     '37
    Hours       '38
    Days        '39

    Ton         '40
    MetricTonne '41

    Years       '42
    ''' <summary>
    ''' Volumes from 43 to 49 mix cubic units with Gallons and Liters.
    ''' </summary>
    CUInches    '43
    CUFeet      '44
    CUYards     '45
    CUCentimeters '46
    CUMeters      '47
    Gallons     '48
    Liters      '49

    MicrostrainsPerF  '50
    MicrostrainsPerC  '51

    SQFtPer1000SQFt   '52
    FtPer500Ft        '53

    KiloNewton        '54
    KIP               '55

    InchesPerMile     '56
    MetersPerKM       '57

    WattHourPerSQMeter '58

    MillimeterPerMeter    '59
    KSI                   '60

    BTUPerSQFeet          '61

    Poise                 '62
    PascalsSecond         '63
    SlugPerFeetPerSecond  '64
    CP                    '65
    Stoke                 '66
    FeetPerFoot           '67

    FeetPerMile           '68

    Acre                  '69

    ''' <summary>
    ''' Metric and USCS name whole unit systems yet share this numbering, so a value typed as eUnit
    ''' can carry a system choice as 70 or 71.
    ''' </summary>
    Metric                '70
    USCS                  '71

    BTUPerHrFtDegF        '72

    Mils                  '73

    BTUInchPerHrSQFtDegF  '74
    KiloJPerHrMDegC       '75

    WattPerMDegC          '76

    BTUPerLbDegF          '77

    JoulPerKgDegC         '78

    BTUPerSecSQFt         '79
    BTUPerHrSQFt          '80
    WattPerSQM            '81

    Joul                  '82
    BTU                   '83
    JoulePerKg            '84
    JoulePerMole          '85

    DegreesK              '86
    DegreesR              '87

    MilliBar              '88
    LBFSub                '89

    NewtonSecondPerSQM    '90

    LBMass                  '91

    SQMetersPerKg           '92
    SQFeetPerLb             '93

    DegreeFHours            '94
    DegreeCHours            '95
    DegreeFDays             '96
    DegreeCDays             '97

    Percent                 '98
    Microstrains            '99

    '3/17/08  Beta 4
    PSIServiceability       '100

    '7/30/08
    DegreeDec               '101

    '1/4/2010
    MeterPerMeter           '102
    ''' <summary>
    ''' A run of 34 per-cycle members spans 103 to 136; counting from here, the 34th member,
    ''' MilesPerCycle, lands on 136 as its comment says.
    ''' </summary>
    SQMeterMeterPerCycle         '103
    SQCentimeterMeterPerCycle    '104
    SQCentimeterKilometerPerCycle '105
    SQMillimeterMeterPerCycle    '106
    SQMillimeterKilometerPerCycle '107
    SQMillsFeetPerCycle          '108
    SQMillsMilePerCycle          '109
    SQInchFeetPerCycle           '110
    SQInchMilePerCycle           '111
    SQFeetFeetPerCycle           '112
    SQFeetMilePerCycle           '113
    MeterPerCycle                '114
    CentimeterPerCycle           '115
    MilimeterPerCycle            '116
    MilsPerCycle                 '117
    InchPerCycle                 '118
    FeetPerCycle                 '119
    OnePerMeterPerCycle          '120
    MeterPerSQCentimeterPerCycle '121
    KilometerPerSQCentimeterPerCycle '122
    MeterPerSQMilimeterPerCycle      '123
    KilometerPerSQMilimeterPerCycle  '124
    FeetPerSQMilsPerCycle            '125
    MilsPerSQMilsPerCycle            '126
    FeetPerSQInchPerCycle            '127
    MilePerSQInchPerCycle            '128
    FeetPerSQFeetPerCycle            '129
    MilePerSQFeetPerCycle            '130
    CyclePerMeter                    '131
    CyclePerKilometer                '132
    CyclePerFeet                     '133
    CyclePerMile                     '134
    KilometersPerCycle               '135
    MilesPerCycle                    '136

    ''' <summary>
    ''' Eleven per-area members follow at 137 through 147.
    ''' </summary>
    FeetPerSQFeet                    '137
    FeetPerSQMiles                   '138
    InchesPerSQFeet                  '139
    InchesPerSQMiles                 '140
    MilsPerSQFeet                    '141
    MilsPerSQMiles                   '142
    CentimeterPerSQMeters            '143
    CentimeterPerSQKilometers        '144
    MillimeterPerSQMeters            '145
    MillimeterPerSQKilometers        '146
    MeterPerSQMeters                 '147

    ''' <summary>
    ''' Six ratio members take 148 to 153.
    ''' </summary>
    CentimetersPerMeter              '148
    CentimetersPerKilometer          '149
    MillimetersPerKilometer          '150
    MilsPerFeet                      '151
    MilsPerMile                      '152
    InchesPerFeet                    '153

    '6/13/06 change default from "/" to "Per" so currency can be used in string
    USDollarPerSQYards               '154
    USDollarPerSQMeters              '155
    SQYardsPerDay                    '156
    SQMetersPerDay                   '157

    StrainsDec                       '158

    PoundPerSQFeetPerHour            '159
    KilogramPerSQMetersPerHour       '160

    '1/31/06
    SpcWtPsiPerInch                  '161
    '8/28/06
    SpcWtPaPerMeter                  '162

    '11/21/07
    SpcWtMPaPerMeter                '163  '3/26/06
    SpcWtKPaPerMeter                '164  '3/26/06

    '12/20/06
    SpcWtLbfPerCUInches             '165
    SpcWtLbfPerCUFeet               '166
    SpcWtLbfPerCUYards              '167

    USDollarPerPound                '168
    USDollarPerKilogram             '169
    USDollarPerCUYards              '170
    USDollarPerCUMeters             '171

    Micron                          '172

    MilimetersPerMilimeter          '173  'Per percent factor
    InchesPerInch                   '174  'Per percent factor

    CUFeetPerCUYards                '175 '8/1/07
    CUMetersPerCUMeters             '176 '8/1/07

    ''' <summary>
    ''' Eight consecutive members take 177 to 184.
    ''' </summary>
    USDollarPerLiter                '177 '12/12/07
    USDollarPerFLOunce              '178 '12/12/07
    FLOuncePerLb                    '179 '12/12/07
    FLOuncePer100Lb                 '180 '12/12/07
    LiterPerKg                      '181 '12/12/07
    LiterPerCUMeters                '182 '12/12/07
    FLOuncePerCUYards               '183 '12/12/07
    CCPerKg                         '184 '12/12/07
    Coulomb                         '185
    mLPerKg                         '186
    KgPerSQMeter                    '187
    PoundPerSQYard                  '188

    USDollarPerTon                  '189

    FreqHertz                       '190
    FreqVPM                         '191

    MegaNewtonPerSQMeters           '192  '7/31/08
    MegaNewtonPerMeter              '193
    NewtonPerMeter                  '194
    NewtonPerMiliMeter              '195
    LbfPerFoot                      '196
    LbfPerInch                      '197  '3/16/07

    ''' <summary>
    ''' Temperature differences have their own four members, 198 to 201, distinct from the absolute
    ''' temperatures, so a difference and a reading never share a value.
    ''' </summary>
    TempDiffC                       '198
    TempDiffF                       '199
    TempDiffK                       '200
    TempDiffR                       '201

    ''' <summary>
    ''' These two end the implicit sequence at 202 and 203; the next member is assigned 210
    ''' explicitly.
    ''' </summary>
    KiloLbfPerInch                  '202
    MegaLbfPerInch                  '203

    '8/1/2014 LORDATIX-5002
    MeterPerMin = 210
    ''' <summary>
    ''' Takes 211 because an implicit value is one more than the member before it, here the explicit
    ''' 210; a new member after it would be 212.
    ''' </summary>
    USFeet                          '211

    'If ANY new enums are to be added to any public enum,
    'ADD THEM AT THE END FOR EACH PUBLIC ENUM so the order is not changed from release to release.

  End Enum

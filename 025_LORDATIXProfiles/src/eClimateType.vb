' Weather conditions, running from clear to heavy rain, with zero as undefined.
Imports LORDATIX.Common

Public Enum eClimateType
    Undefined = 0
    Sunny = 1
    HazeOrFog = 2
    PartlyCloudy = 3
    MostlyCloudy = 4
    Overcast = 5
    LightRainOrSnow = 6
    ModerateRain = 7
    HeavyRain = 8
End Enum

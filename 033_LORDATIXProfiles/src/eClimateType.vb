''' <summary>
''' Weather conditions from clear to heavy rain, with Undefined first.
''' </summary>
Public Enum eClimateType
  Undefined
  Sunny
  HazeOrFog
  PartlyCloudy
  MostlyCloudy
  Overcast
  LightRainOrSnow
  ModerateRain
  HeavyRain
End Enum

/*
 * Weather condition codes, ordered roughly from clearest to wettest, with 0 as undefined.
 */
namespace LORDATIX.Profiles
{
    public enum eClimateType : int
    {
        Undefined = 0,
        Sunny = 1,
        HazeOrFog = 2,
        PartlyCloudy = 3,
        MostlyCloudy = 4,
        Overcast = 5,
        LightRainOrSnow = 6,
        ModerateRain = 7,
        HeavyRain = 8
    }
}

namespace LORDATIX.Profiles
{
    /// <summary>
    /// Numbering skips 2 and 4; 0 means no coordinate system.
    /// </summary>
    public enum eCoordinateSystem : int
    {
        None = 0,
        UTM = 1,//Universal transverse mercator
        WGS84 = 3,//World geodetic system
        SphericalMercator = 5
    }

}

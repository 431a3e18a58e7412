/*
 * Column roles used when importing; numbering starts at 1, so 0 is not a member.
 */
namespace LORDATIX.Profiles
{
    public enum eImportColumnType : int
    {
        NotAProfile = 1,
        UnknownLocation = 2,
        Left = 3,
        Center = 4,
        Right = 5,
        EventMarker = 6,
        Latitude = 7,
        Longitude = 8
    }
}

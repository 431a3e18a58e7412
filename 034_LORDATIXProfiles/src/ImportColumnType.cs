/*
 * Maps an import column role to its localized label from the resource strings.
 */
namespace LORDATIX.Profiles
{
    public class ImportColumnType
    {
        public static string ToString(eImportColumnType value)
        {
            // There is no default case. Any value not listed falls through to the NotAProfile
            // label below, including 0, which is not an enum member.
            switch (value)
            {
                case eImportColumnType.Center:
                    return Resources.Strings.ImportColumnTypeCenter;
                case eImportColumnType.EventMarker:
                    return Resources.Strings.ImportColumnTypeEvent;
                case eImportColumnType.Latitude:
                    return Resources.Strings.ImportColumnTypeLatitude;
                case eImportColumnType.Left:
                    return Resources.Strings.ImportColumnTypeLeft;
                case eImportColumnType.Longitude:
                    return Resources.Strings.ImportColumnTypeLongitude;
                case eImportColumnType.NotAProfile:
                    return Resources.Strings.ImportColumnTypeNotProfile;
                case eImportColumnType.Right:
                    return Resources.Strings.ImportColumnTypeRight;
                case eImportColumnType.UnknownLocation:
                    return Resources.Strings.ImportColumnTypeUnknown;
            }
            return Resources.Strings.ImportColumnTypeNotProfile;
        }
    }
}

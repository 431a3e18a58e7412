/*
 * Gives the display caption for each eMetadata field that describes a profile, such as agency,
 * location, dates, vehicle and weather. Every caption comes from the resource strings rather than
 * from literals in the code, unlike the fixed English labels in JointType or SectionType. A value
 * with no case returns an empty string, so callers get a blank caption rather than an exception.
 */
namespace LORDATIX.Profiles
{
    public static class Metadata
    {
        public static string GetName(eMetadata value)
        {
            // Each case returns at once, so the order of the cases does not matter. A member added
            // to eMetadata needs a matching case and resource entry here, or its caption will be
            // empty.
            switch (value)
            {
                case (eMetadata.Comments):
                    return Resources.Strings.Comments;
                case (eMetadata.AgencyName):
                    return Resources.Strings.AgencyName;
                case (eMetadata.AgencyNumber):
                    return Resources.Strings.AgencyNumber;
                case (eMetadata.AmbientTemp):
                    return Resources.Strings.AmbientTemp;
                case (eMetadata.BeginStation):
                    return Resources.Strings.BeginStation;
                case (eMetadata.ClimaticConditions):
                    return Resources.Strings.ClimaticConditions;
                case (eMetadata.CountryName):
                    return Resources.Strings.CountryName;
                case (eMetadata.CountyName):
                    return Resources.Strings.CountyName;
                case (eMetadata.CountyNumber):
                    return Resources.Strings.CountyNumber;
                case (eMetadata.DateDataCollected):
                    return Resources.Strings.DataDataCollected;
                case (eMetadata.DateImported):
                    return Resources.Strings.DateImported;
                case (eMetadata.DateLastModified):
                    return Resources.Strings.DateLastModified;
                case (eMetadata.Direction):
                    return Resources.Strings.Direction;
                case (eMetadata.EndStation):
                    return Resources.Strings.EndStation;
                case (eMetadata.LaneID):
                    return Resources.Strings.LaneID;
                case (eMetadata.NearbyCity):
                    return Resources.Strings.NearbyCity;
                case (eMetadata.OriginalFile):
                    return Resources.Strings.OriginalFile;
                case (eMetadata.PavementSurface):
                    return Resources.Strings.PavementSurface;
                case (eMetadata.ProfilerOperatorName):
                    return Resources.Strings.ProfilerOperatorName;
                case (eMetadata.ProfilerType):
                    return Resources.Strings.ProfilerType;
                case (eMetadata.ProfilingInstrumentID):
                    return Resources.Strings.ProfilingInstrumentID;
                case (eMetadata.Roadway):
                    return Resources.Strings.Roadway;
                case (eMetadata.RunNumber):
                    return Resources.Strings.RunNumber;
                case (eMetadata.SectionTitle):
                    return Resources.Strings.SectionTitle;
                case (eMetadata.StateProvinceName):
                    return Resources.Strings.StateProvinceName;
                case (eMetadata.SurfaceTemp):
                    return Resources.Strings.SurfaceTemp;
                case (eMetadata.TimeDataCollected):
                    return Resources.Strings.TimeDataCollected;
                case (eMetadata.TimeImported):
                    return Resources.Strings.TimeImported;
                case (eMetadata.TimeLastModified):
                    return Resources.Strings.TimeLastModified;
                case (eMetadata.VehicleID):
                    return Resources.Strings.VehicleID;
                case (eMetadata.VehicleSpeed):
                    return Resources.Strings.VehicleSpeed;
                case (eMetadata.WindDirection):
                    return Resources.Strings.WindDirection;
                case (eMetadata.WindSpeed):
                    return Resources.Strings.WindSpeed;
            }
            // Reached only for values with no case above, including integers cast to eMetadata
            // that match no member.
            return "";
        }
    }
}

/*
 * Builds chart-ready arrays for one profile over one section. Locations are milepost values when
 * units.UsingMileposts is set, otherwise distances in the distance unit. Elevations are read in
 * the elevation unit and widened from float to double, and both axis titles are fixed from the
 * same unit settings.
 */
using ZaldaTix.Common;
using LORDATIX.Profiles;
using static ZaldaTix.Languages.Strings;
using static LORDATIX.Units.UnitConversion;

namespace ZaldaTix.Reports.Analyses.CW
{
    public class ProfileChartVM
    {
        #region Properties (4) 

        public double[] Elevations { get; }

        public double[] Locations { get; }

        public string XAxisTitle { get; } = "";

        public string YAxisTitle { get; } = "";

        #endregion Properties 

        #region Constructors (1) 

        public ProfileChartVM(DataFile file, string profileKey, string sectionkey, UnitInformation units)
        {
            if (units.UsingMileposts)
            {
                Locations = file.GetMilepostArray(sectionkey, units.UsingMetric);
            }
            else
            {
                Locations = file.GetDistanceArray(sectionkey, units.DistanceUnit);
            }

            float[] elevs = file.GetElevationArray(profileKey, sectionkey, units.ElevationUnit);
            Elevations = new double[elevs.Length];
            // Array.CopyTo widens each float into the double array; Locations comes from a
            // separate call, so the two lengths match only if the data file returns matching
            // arrays.
            elevs.CopyTo(Elevations, 0);

            XAxisTitle = units.LocationText;
            YAxisTitle = $@"{Elevation} ({LORDATIX.Units.UnitConversion.Units[units.ElevationUnit]})";
        }

        #endregion Constructors 
    }
}

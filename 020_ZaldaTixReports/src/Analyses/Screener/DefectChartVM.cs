/*
 * Holds what DefectChart needs to draw one profile: x locations, elevations as doubles, their
 * minimum and maximum, axis and legend titles in the chosen units, and defects as start and stop
 * locations. Two base constructors fill the arrays and texts. One reads a section from the file
 * and the other takes arrays already cut out. The public constructors taking Segment2 defects
 * chain to these, then turn each segment's indices into locations. HasThreshold and Threshold are
 * the only settable members and are filled in after construction.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;

using LORDATIX.Profiles;
using ZaldaTix.Common;
using LORDATIX.Units;
using ZaldaTix.Languages;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public class DefectChartVM
    {
        public string DefectTitle { get; }
        public string ProfileTitle { get; }

        public NumberFormatInfo LocationFormat { get; }
        public string LocationStartText { get; }
        public string LocationStopText { get; }

        public double XMax { get; }
        public double XMin { get; }
        public string XTitle { get; }

        public double YMax { get; }
        public double YMin { get; }
        public string YTitle { get; }

        public double[] Locations { get; }
        public double[] Elevations { get; }
        public bool HasThreshold { get; set; }
        public double Threshold { get; set; }

        public ReadOnlyCollection<DefectItem> Defects { get; }

        DefectChartVM(DataFile file, string profileKey, string sectionkey, UnitInformation units, string defectTitle)
        {
             if (units.UsingMileposts)
            {
                Locations = file.GetMilepostArray(sectionkey, units.UsingMetric);
            }
            else
            {
                Locations = file.GetDistanceArray(sectionkey, units.DistanceUnit);
            }

            // Min and Max throw on an empty array, so the section must hold at least one point.
            XMin = Locations.Min();
            XMax = Locations.Max();

            var values = file.GetElevationArray(profileKey, sectionkey, units.ElevationUnit);
            Elevations = new double[values.Length];
            values.CopyTo(Elevations, 0);

            YMin = Elevations.Min();
            YMax = Elevations.Max();

            DefectTitle = defectTitle;
            // For example, file name A and profile name B give the legend title A_B.
            ProfileTitle = file.Name + "_" + file.Profiles[profileKey].Name.GetValue();


            LocationFormat = units.LocationFormat;
            XTitle = units.LocationText;
            // The localized elevation label is followed by the unit's display text in parentheses.
            YTitle = string.Format("{0} ({1})", Strings.Elevation, UnitConversion.Units[units.ElevationUnit]);

            LocationStartText = Strings.LocationStart + " " + units.LocationText;
            LocationStopText = Strings.LocationStop + " " + units.LocationText;
        }

        public DefectChartVM(DataFile file, string profileKey, double[] locations, float[] elevations, UnitInformation units, string defectTitle)
        {
            // The caller's array is kept by reference, not copied, so later changes to it show in
            // this view model.
            Locations = locations;
            XMin = Locations.Min();
            XMax = Locations.Max();

            Elevations = new double[elevations.Length];
            // Array.CopyTo widens each float to a double while copying into the new array.
            elevations.CopyTo(Elevations, 0);

            YMin = Elevations.Min();
            YMax = Elevations.Max();

            DefectTitle = defectTitle;
            ProfileTitle = file.Name + "_" + file.Profiles[profileKey].Name.GetValue();


            LocationFormat = units.LocationFormat;
            XTitle = units.LocationText;
            YTitle = string.Format("{0} ({1})", Strings.Elevation, UnitConversion.Units[units.ElevationUnit]);

            LocationStartText = Strings.LocationStart + " " + units.LocationText;
            LocationStopText = Strings.LocationStop + " " + units.LocationText;
        }

        public DefectChartVM(DataFile file, string profileKey, string sectionkey, UnitInformation units, IEnumerable< Segment2> defects, string defectTitle) : this(file, profileKey, sectionkey, units, defectTitle)
        {
            List<DefectItem> list = new List<DefectItem>();

            foreach (var item in defects)
            {
                // Each index is looked up directly in Locations. For example, Locations {10.0,
                // 10.1, 10.2, 10.3} and a segment from 1 to 3 give a defect from 10.1 to 10.3. An
                // index outside the array throws.
                list.Add(new DefectItem(Locations[item.StartIndex], Locations[item.StopIndex]));
            }

            Defects = new ReadOnlyCollection<DefectItem>( list);
        }

        public DefectChartVM(DataFile file, string profileKey, double[] locations, float[] elevations, UnitInformation units, IEnumerable <Segment2> defects, string defectTitle) : this(file, profileKey, locations, elevations, units, defectTitle)
        {
            List<DefectItem> list = new List<DefectItem>();

            foreach (var item in defects)
            {
                list.Add(new DefectItem(Locations[item.StartIndex], Locations[item.StopIndex]));
            }

            Defects = new ReadOnlyCollection<DefectItem>(list);
        }
    }

    /// <summary>
    /// One defect, stored as a location interval in the chart's x units.
    /// </summary>
    public class DefectItem
    {
        public double StartLocation { get; }
        public double StopLocation { get; }

        public DefectItem (double start, double stop)
        {
            StartLocation = start;
            StopLocation = stop;
        }
    }
}

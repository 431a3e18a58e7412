using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;

using LORDATIX.Profiles;

using ZaldaTix.Common;
using ZaldaTix.Languages;

namespace ZaldaTix.Reports.Analyses.Screener
{
    /// <summary>
    /// Turns a list of defect segments, given as sample indexes, into start and stop locations in
    /// the report's units, and carries the localized column headers that go with them.
    /// </summary>
    public class DefectTable
    {
        #region Public Properties
        /// <summary>
        /// Gets an object to use when formatting the location values.
        /// </summary>
        public NumberFormatInfo LocationFormat { get; }
        /// <summary>
        /// Gets the location start text including units.
        /// </summary>
        public string LocationStartText { get; }
        /// <summary>
        /// Gets the location stop text including units.
        /// </summary>
        public string LocationStopText { get; }
        /// <summary>
        /// Gets the title for the location values.
        /// </summary>
        public string XTitle { get; }
        /// <summary>
        /// Gets the defects.
        /// </summary>
        public ReadOnlyCollection<DefectItem> Defects { get; }
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="DefectTable"/> class.
        /// </summary>
        /// <param name="units">The units.</param>
        private DefectTable(UnitInformation units)
        {
            // The header texts below take the unit label from the same UnitInformation as the
            // locations, so the headers always match the numbers under them.
            LocationFormat = units.LocationFormat;
            XTitle = units.LocationText;
            LocationStartText = $"{Strings.LocationStart} {units.LocationText}";
            LocationStopText = $"{Strings.LocationStop} {units.LocationText}";
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="DefectTable"/> class.
        /// </summary>
        /// <param name="file">The data file.</param>
        /// <param name="sectionkey">The section key.</param>
        /// <param name="units">The units.</param>
        /// <param name="defects">The defects.</param>
        public DefectTable(DataFile file, string sectionkey, UnitInformation units, IEnumerable<Common.Segment2> defects)
            :this(units)
        {
            // A table built from an empty sequence is legal and has no rows; the callers never
            // build one for an empty list.
            var items = new List<DefectItem>();

            // Segment indexes are positions in this array, so a StartIndex or StopIndex past its
            // end throws when the item is built.
            double[] locations = GetLocations(file, sectionkey, units);

            // The sequence is enumerated once, so a lazy query such as a Where filter is evaluated
            // here, in input order, and that order is kept in Defects.
            foreach(Common.Segment2 segment in defects)
            {
                items.Add(new DefectItem(locations[segment.StartIndex], locations[segment.StopIndex]));
            }

            Defects = new ReadOnlyCollection<DefectItem>(items);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="DefectTable"/> class.
        /// </summary>
        /// <param name="file">The data file.</param>
        /// <param name="sectionkey">The section key.</param>
        /// <param name="units">The units.</param>
        /// <param name="defects">The defects.</param>
        public DefectTable(DataFile file, string sectionkey, UnitInformation units, IList<Common.Segment2> defects)
            : this(units)
        {
            // This overload is picked for lists, so the capacity can be set from Count before the
            // loop.
            var items = new List<DefectItem>(defects.Count);

            double[] locations = GetLocations(file, sectionkey, units);

            foreach(Common.Segment2 segment in defects)
            {
                items.Add(new DefectItem(locations[segment.StartIndex], locations[segment.StopIndex]));
            }

            Defects = new ReadOnlyCollection<DefectItem>(items);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="DefectTable"/> class with the defects of a
        /// chart, placed where the chart places them.
        /// </summary>
        /// <param name="units">The units.</param>
        /// <param name="chart">The defect chart.</param>
        public DefectTable(UnitInformation units, DefectChartVM chart)
            : this(units)
        {
            Defects = chart.Defects;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Gets the locations.
        /// </summary>
        /// <param name="file">The file.</param>
        /// <param name="sectionkey">The sectionkey.</param>
        /// <param name="units">The units.</param>
        /// <returns>The locations.</returns>
        private static double[] GetLocations(DataFile file, string sectionkey, UnitInformation units)
        {
            double[] locations;

            // Mileposts take precedence over plain distance; the metric flag only affects milepost
            // values, and the distance unit only affects distance values.
            if (units.UsingMileposts)
            {
                locations = file.GetMilepostArray(sectionkey, units.UsingMetric);
            }
            else
            {
                locations = file.GetDistanceArray(sectionkey, units.DistanceUnit);
            }

            return locations;
        }
        #endregion
    }
}

/*
 * Holds the settings for reading a generic text profile file: the sample interval and its unit,
 * the elevation unit, the decimal symbol, the first data line and the role of each column. IsValid
 * checks that all of these are usable and that at least one column holds a profile location.
 */
using System.Collections.Generic;
using System.Linq;

using LORDATIX.Units;

namespace LORDATIX.Profiles.IO
{
    public class GenericTextReaderParams
    {
        public enum eDecimalSymbol
        {
            Undefined = 0,
            Period = 1,
            Comma = 2
        }

        public float SampleInterval { get; set; }
        public eUnit SampleIntervalUnit { get; set; }
        public eUnit ElevationUnit { get; set; }
        public eDecimalSymbol DecimalSymbol { get; set; }
        public int DataStartLine { get; set; }
        public IList<eImportColumnType> ColumnLocations { get; }

        public string DecimalSymbolToString
        {
            get
            {
                switch (this.DecimalSymbol)
                {
                    case eDecimalSymbol.Period:
                        return ".";
                    case eDecimalSymbol.Comma:
                        return ",";
                }
                // Undefined, or any other value, yields an empty string.
                return "";
            }
        }

        public GenericTextReaderParams()
        {
            // The decimal symbol defaults to Period. ColumnLocations is get-only, so callers fill
            // this list rather than replace it.
            this.DecimalSymbol = eDecimalSymbol.Period;
            this.ColumnLocations = new List<eImportColumnType>();
        }

        public bool ContainsProfiles()
        {
            // True if any column is Left, Right, Center or UnknownLocation. An empty list gives
            // false.
            return this.ColumnLocations.Any(x =>
                x == eImportColumnType.Left
                || x == eImportColumnType.Right
                || x == eImportColumnType.Center
                || x == eImportColumnType.UnknownLocation);
        }

        public bool IsValid()
        {
            // A DataStartLine of zero passes. A non-positive interval, a None unit, an Undefined
            // symbol or a negative start line fails.
            return this.SampleInterval > 0.0 &&
                this.SampleIntervalUnit != eUnit.None &&
                this.ElevationUnit != eUnit.None &&
                this.DecimalSymbol != eDecimalSymbol.Undefined &&
                this.DataStartLine >= 0 &&
                this.ContainsProfiles();
        }
    }
}

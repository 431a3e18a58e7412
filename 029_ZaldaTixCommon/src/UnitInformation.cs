/*
 * Fixes a set of display units at construction. Milepost, ride-quality and pseudo-gradient units
 * are derived from the metric flag, the decimal places for location values come from the distance
 * unit, and a location axis label is built. All properties are read-only, so a new instance is
 * needed whenever the settings change.
 */
using System.Globalization;
using ZaldaTix.Languages;
using LORDATIX.Units;

namespace ZaldaTix.Common
{
    public class UnitInformation
    {
        #region Properties

        public bool UsingMileposts { get; }

        public bool UsingMetric { get; }

        public eUnit DistanceUnit { get; }

        public eUnit MilepostUnit { get; }

        public eUnit ElevationUnit { get; }

        public eUnit RideQualityUnit { get; }

        public eUnit PseudoGradient { get; }

        public NumberFormatInfo LocationFormat { get; }

        public string LocationText { get; }

        public eUnit LocationUnit { get; }

        #endregion Properties

        #region Constructors

        public UnitInformation( bool usingMileposts, bool usingMetric, eUnit distanceUnit, eUnit elevationUnit )
        {
            this.UsingMetric = usingMetric;
            this.UsingMileposts = usingMileposts;
            this.DistanceUnit = distanceUnit;
            this.ElevationUnit = elevationUnit;
            if( this.UsingMetric )
            {
                this.MilepostUnit = eUnit.Kilometers;
                this.RideQualityUnit = eUnit.MillimeterPerMeter;
                this.PseudoGradient = eUnit.MicrostrainsPerMillimeter;
            }
            else
            {
                this.MilepostUnit = eUnit.Miles;
                this.RideQualityUnit = eUnit.InchesPerMile;
                this.PseudoGradient = eUnit.MicrostrainsPerInch;
            }
            // Builds a new culture from the current culture's name so its NumberFormat can be
            // changed without touching the shared current-culture object.
            this.LocationFormat = new CultureInfo( CultureInfo.CurrentCulture.Name ).NumberFormat;
            // Digits follow DistanceUnit even in milepost mode. Example: Miles or Kilometers give
            // 5 digits, Meters gives 3, and Inches or any other unit gives 2.
            switch( this.DistanceUnit )
            {
                case eUnit.Inches:
                    this.LocationFormat.NumberDecimalDigits = 2;
                    break;
                case eUnit.Meters:
                    this.LocationFormat.NumberDecimalDigits = 3;
                    break;
                case eUnit.Miles:
                    this.LocationFormat.NumberDecimalDigits = 5;
                    break;
                case eUnit.Kilometers:
                    this.LocationFormat.NumberDecimalDigits = 5;
                    break;
                default:
                    this.LocationFormat.NumberDecimalDigits = 2;
                    break;
            }
            // In milepost mode, locations are shown in miles or kilometers whatever the distance
            // unit is.
            this.LocationUnit = this.UsingMileposts ? this.MilepostUnit : this.DistanceUnit;
            // The label joins the localized word "Milepost" or "Distance" to the unit's short name
            // in parentheses; metric mileposts use kilometers.
            if( this.UsingMileposts )
            {
                if( this.UsingMetric )
                {
                    this.LocationText = ZaldaTix.Languages.Strings.Milepost + UnitConversion.Units[eUnit.Kilometers].ToString( UnitFormat.ShortNameSpaceAndParantheses );
                }
                else
                {
                    this.LocationText = ZaldaTix.Languages.Strings.Milepost + UnitConversion.Units[eUnit.Miles].ToString( UnitFormat.ShortNameSpaceAndParantheses );
                }
            }
            else
            {
                this.LocationText = ZaldaTix.Languages.Strings.Distance + UnitConversion.Units[this.DistanceUnit].ToString( UnitFormat.ShortNameSpaceAndParantheses );
            }
        }

        #endregion Constructors
    }
}

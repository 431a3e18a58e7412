/*
 * Builds chart view models for a longitudinal or transverse cut through gridded float data,
 * converting positions and values from meters into the units of a DataFormatSpec. Each method
 * reads one line of the grid, pairs positions with values into points, and titles both axes with
 * the units' short names. An out-of-range location gives a chart whose DataPoints is null instead
 * of throwing.
 */
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Model;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Profiles
{
    public class ProfileChartFactory
    {
        private UnitConversion UnitConversion { get; }

        public ProfileChartFactory(UnitConversion unitConversion)
        {
            UnitConversion = unitConversion;
        }

        public ProfileChartViewModel CreateLongitudinalChart(ImageData<float> imageData, double location, DataFormatSpec dataFormatSpec)
        {
            // Floors the location, so 3.7 selects 3 and -0.5 becomes -1, which is out of range and
            // yields a chart without points.
            return CreateLongitudinalChart(imageData, (int)Math.Floor(location), dataFormatSpec);
        }

        public ProfileChartViewModel CreateLongitudinalChart(ImageData<float> imageData, int location, DataFormatSpec dataFormatSpec)
        {
            List<ChartDataPoint> points = null!;
            // Valid longitudinal locations run from 0 to RowWidth - 1. Otherwise points stays null
            // and only the titles are filled.
            if (location >= 0 && location < imageData.RowWidth)
            {
                var positions = imageData.GetColumnPositions();
                UnitConversion.Convert(positions, UnitId.Meters, dataFormatSpec.LongDistance.Unit);
                var values = imageData.GetColumnValues(location);
                UnitConversion.Convert(values, UnitId.Meters, dataFormatSpec.Elevation.Unit);
                points = new List<ChartDataPoint>(positions.Length);
                // Pairs by index over positions.Length, so the value array must be at least as
                // long as the position array.
                for(int i = 0; i < positions.Length; i++)
                {
                    points.Add(new ChartDataPoint { X = positions[i], Y = values[i] });
                }
            }
            return new ProfileChartViewModel
            {
                Title = "Longitudinal",
                DataPoints = points,
                XAxisTitle = $"Distance ({UnitConversion.Units[dataFormatSpec.LongDistance.Unit].ShortName})",
                YAxisTitle = $"Elevation ({UnitConversion.Units[dataFormatSpec.Elevation.Unit].ShortName})"
            };
        }

        public ProfileChartViewModel CreateTransverseChart(ImageData<float> imageData, int location, DataFormatSpec dataFormatSpec)
        {
            List<ChartDataPoint> points = null!;
            // Transverse locations are checked against ColumnLength instead. The distance axis
            // still uses the long-distance unit.
            if (location >= 0 && location < imageData.ColumnLength)
            {
                var positions = imageData.GetRowPositions();
                UnitConversion.Convert(positions, UnitId.Meters, dataFormatSpec.LongDistance.Unit);
                var values = imageData.GetRowValues(location);
                UnitConversion.Convert(values, UnitId.Meters, dataFormatSpec.Elevation.Unit);
                points = new List<ChartDataPoint>(positions.Length);
                for (int i = 0; i < positions.Length; i++)
                {
                    points.Add(new ChartDataPoint { X = positions[i], Y = values[i] });
                }
            }
            return new ProfileChartViewModel
            {
                Title = "Transverse",
                DataPoints = points,
                XAxisTitle = $"Distance ({UnitConversion.Units[dataFormatSpec.LongDistance.Unit].ShortName})",
                YAxisTitle = $"Elevation ({UnitConversion.Units[dataFormatSpec.Elevation.Unit].ShortName})"
            };
        }
    }
}

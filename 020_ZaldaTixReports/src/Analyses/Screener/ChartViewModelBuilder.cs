/*
 * Turns a spike-detection result into a DefectChartVM for charting. The x values are read from the
 * file over the filtered profile's absolute index range, as mileposts or as distance depending on
 * the units, and the y values are the cropped elevations in the chosen elevation unit.
 */
using ZaldaTix.Common.Analyses.Screener;
using LORDATIX.Profiles;
using LORDATIX.Units;
using ZaldaTix.Common;
using ZaldaTix.Languages;
using LORDATIX;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public class ChartViewModelBuilder : IChartViewModelBuilder
    {
        public DefectChartVM Build(DataFile file, string profileKey, UnitInformation units, SpikeResult spikeResult)
        {
            var start = spikeResult.FilteredProfile.AbsoluteStartIndex;
            var stop = spikeResult.FilteredProfile.AbsoluteStopIndex;

            double[] locations;
            if (units.UsingMileposts)
            {
                locations = file.GetMilepostArray(start, stop, units.UsingMetric);
            }
            else
            {
                locations = file.GetDistanceArray(start, stop, units.DistanceUnit);
            }

            float[] elevation = spikeResult.FilteredProfile.CroppedValues.GetValues(units.ElevationUnit);

            // Spike start and stop indices are later looked up in this locations array, so each
            // must be a valid index into it.
            var viewModel = new DefectChartVM(file, profileKey, locations, elevation, units, spikeResult.Spikes, Strings.ScreenerAnalysisSpikes);

            double threshold;
            // The threshold is converted into the chart's elevation unit. If the conversion fails,
            // HasThreshold stays false and DefectChart.DrawChart draws no threshold line.
            if (UnitConversion.ConvertScalar(spikeResult.Threshold, out threshold, spikeResult.ThresholdUnit, units.ElevationUnit))
            {
                viewModel.Threshold = threshold;
                viewModel.HasThreshold = true;
            }

            return viewModel;
        }
    }
}

/*
 * Declares one operation that turns a file's profile and a spike result into a defect chart view
 * model.
 */
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.Screener;
using LORDATIX.Profiles;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public interface IChartViewModelBuilder
    {
        DefectChartVM Build(DataFile file, string profileKey, UnitInformation units, SpikeResult spikeResult);
    }
}

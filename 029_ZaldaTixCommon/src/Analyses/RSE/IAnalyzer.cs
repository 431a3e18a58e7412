/*
 * Contract for running an analysis over data files and returning a success flag.
 */
namespace ZaldaTix.Common.Analyses.RSE
{
    public interface IAnalyzer
    {
        bool Analyze(Analysis analysis, LORDATIX.Profiles.DataFileCollection files);
    }
}

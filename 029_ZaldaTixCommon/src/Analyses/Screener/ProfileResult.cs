/*
 * Collects every screener check for one profile of one file and section. The Analyzer sets each
 * result through the internal setters after construction, so each property stays null until its
 * check has run.
 */
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class ProfileResult
    {
        public string FileKey { get; }
        public string ProfileKey { get; }
        public string SectionKey { get; }
        public LowPassFilterResult LowPassFilterResult { get; internal set; }
        public HighPassFilterResult HighPassFilterResult { get; internal set; }
        public SkewedPsdResult SkewedPsdResult { get; internal set; }
        public StraightedgeResult StraightedgeResult { get; internal set; }
        public SpikeResult SpikeResult { get; internal set; }
        public HighRoughnessResult HighRoughnessResult { get; internal set; }
        public LowRoughnessResult LowRoughnessResult { get; internal set; }

        public ProfileResult(string fileKey, string profileKey, string sectionKey)
        {
            FileKey = fileKey;
            ProfileKey = profileKey;
            SectionKey = sectionKey;
        }
    }
}

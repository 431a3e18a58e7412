/*
 * Holds the per-file screener output: the key of the file and whether its sample interval is too
 * large.
 */
using ZaldaTix.Common.Analyses.RSE;
using LORDATIX.Profiles;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// The Analyzer creates one instance for each distinct file, then assigns SampleIntervalResult
    /// through the internal setter.
    /// </summary>
    public class FileResult
    {
        public string FileKey { get; }
        public SampleIntervalResult SampleIntervalResult { get; internal set; }

        public FileResult(string fileKey)
        {
            FileKey = fileKey;
        }
    }
}

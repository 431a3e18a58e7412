/*
 * Maps the save dialog's filter list to export formats.
 */
using ZaldaTix.Clarity.Api.IO;

namespace ZaldaTix.Clarity.Profiles
{
    internal static class ProfileExportHelper
    {
        public static string CreateFileFilter()
        {
            return "Pavement Profile 1.05|*.ppf|Pavement Profile 1.06|*.ppf|Tab-delimited File|*.tsv";
        }

        /// <summary>
        /// Indices are 1-based in filter order. Both PPF entries share *.ppf, so only the index
        /// tells the versions apart; any other index gives Unknown.
        /// </summary>
        public static ProfileFileFormat GetFormatFromFilterIndex(int filterIndex)
        {
            return filterIndex switch
            {
                1 => ProfileFileFormat.PPF105,
                2 => ProfileFileFormat.PPF106,
                3 => ProfileFileFormat.TSV,
                _ => ProfileFileFormat.Unknown
            };
        }
    }
}

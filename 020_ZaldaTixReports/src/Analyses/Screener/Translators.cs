/*
 * Maps Screener filter-severity and skewed-PSD values to localized warning text from Strings,
 * returning an empty string for any value without a message; the PDF writer treats that empty
 * string as nothing to report and writes no warning.
 */
using ZaldaTix.Common.Analyses.Screener;
using ZaldaTix.Languages;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public static class Translators
    {
        public static string ToString(HighPassFilterSeverity value)
        {
            switch (value)
            {
                case HighPassFilterSeverity.Filtered: return Strings.ScreenerHighPassFiltered;
                default: return string.Empty;
            }
        }

        public static string ToString(LowPassFilterSeverity value)
        {
            // Low-pass filtering has two message levels, mild and severe; any other value yields
            // no text.
            switch (value)
            {
                case LowPassFilterSeverity.MildlyFiltered: return Strings.ScreenerLowPassFilteredMild;
                case LowPassFilterSeverity.SeverelyFiltered: return Strings.ScreenerLowPassFilteredSevere;
                default: return string.Empty;
            }
        }

        public static string ToString(SkewedPsdType value)
        {
            switch (value)
            {
                case SkewedPsdType.Choppy: return Strings.ScreenerSkewedPsdChoppy;
                case SkewedPsdType.Wavy: return Strings.ScreenerSkewedPsdWavy;
                default: return string.Empty;
            }
        }
    }
}

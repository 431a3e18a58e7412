/*
 * Screener result kinds; the values run from 0 for StraightedgeLow to 5 for Summary, in declared
 * order.
 */
using ZaldaTix.Common.Analyses.Screener;
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Common;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms.Analyses.Screener
{
    public enum ResultId : int
    {
        StraightedgeLow,
        StraightedgeHigh,
        Spikes,
        LowRoughness,
        HighRoughness,
        Summary
    }
}

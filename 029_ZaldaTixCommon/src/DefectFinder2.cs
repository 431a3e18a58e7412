/*
 * Scans a float series for runs of consecutive samples that pass a threshold test and reports each
 * run as a SegmentStats with start and stop indexes. Callers set Method, Threshold, Data and the
 * options, then call Find. Find picks a scan, optionally fills in each run's peak value and index
 * according to Method, and finally shifts all indexes by OffsetIndex. Both scans use the same run
 * logic and TestValue; the NaN-aware one marks NaN samples as failing before testing.
 */
using System;
using System.Collections.ObjectModel;

namespace ZaldaTix.Common;

sealed class DefectFinder2
{
    #region Properties (6)

    public DefectFinderMethod Method { get; set; }
    public float Threshold { get; set; }
    /// <summary>
    /// Added to every defect's locations at the end of Find, and only when the value is positive.
    /// </summary>
    public int OffsetIndex { get; set; }
    /// <summary>
    /// When true, Find fills each defect's Value and ValueIndex. With Method set to Undefined,
    /// nothing is filled.
    /// </summary>
    public bool FindPeak { get; set; }
    public bool ExcludeNaN { get; set; }
    /// <summary>
    /// Must be set before Find is called, because Find reads Data.Length immediately.
    /// </summary>
    public float[] Data { get; set; }

    #endregion Properties

    #region Enums (1)

    /// <summary>
    /// Undefined makes TestValue return false for every sample, so Find then reports no defects.
    /// </summary>
    public enum DefectFinderMethod
    {
        Undefined,
        GreaterThanThreshold,
        LessThanThreshold,
        AbsoluteValue
    }

    #endregion Enums

    #region Methods (7)

    public Collection<SegmentStats> Find()
    {
        // Empty data returns an empty collection before any scan, peak search or offset takes
        // place.
        if (Data.Length == 0)
        {
            return [];
        }

        Collection<SegmentStats> defects;
        if (ExcludeNaN)
        {
            defects = FindDefectsUsingLeaveOuts();
        }
        else
        {
            defects = FindDefectsWithoutUsingLeaveOuts();
        }

        if (FindPeak)
        {
            if (Method == DefectFinderMethod.GreaterThanThreshold)
            {
                FindMaximum(defects);
            }
            else if (Method == DefectFinderMethod.LessThanThreshold)
            {
                FindMinimum(defects);
            }
            else if (Method == DefectFinderMethod.AbsoluteValue)
            {
                FindPeakValue(defects);
            }
        }

        // The offset is applied after the peak search, so the peak lookups index into Data itself
        // and not the shifted positions.
        if (OffsetIndex > 0)
        {
            foreach (SegmentStats defect in defects)
            {
                defect.AddLocationOffset(OffsetIndex);
            }
        }

        return defects;
    }

    /// <summary>
    /// The comparisons are strict, so a sample equal to Threshold never starts a run. For
    /// AbsoluteValue with Threshold 4, both -5 and 5 match, but -4 does not.
    /// </summary>
    private bool TestValue(float value)
    {
        bool bResult;
        switch (Method)
        {
            case DefectFinderMethod.GreaterThanThreshold:
                bResult = value > Threshold;
                break;

            case DefectFinderMethod.LessThanThreshold:
                bResult = value < Threshold;
                break;

            case DefectFinderMethod.AbsoluteValue:
                bResult = Math.Abs(value) > Threshold;
                break;
            default:
                bResult = false;
                break;
        }
        return bResult;
    }

    private Collection<SegmentStats> FindDefectsWithoutUsingLeaveOuts()
    {
        bool bInDefect = false;
        SegmentStats tempDefect = null;
        var oDefects = new Collection<SegmentStats>();

        var iStopIndex = Data.Length - 1;
        for (int i = 0; i <= iStopIndex; i++)
        {
            // start of defect
            if (TestValue(Data[i]))
            {
                if (!bInDefect)
                {
                    tempDefect = new SegmentStats();
                    tempDefect.StartIndex.SetValue(i);
                    bInDefect = true;
                }
            }
            // end of defect
            else if (bInDefect)
            {
                // A run closes at the first failing sample, and that sample's index becomes
                // StopIndex. For example, GreaterThanThreshold with Threshold 4 on [1,5,6,2] gives
                // one run from 1 to 3.
                tempDefect.StopIndex.SetValue(i);
                oDefects.Add(tempDefect);
                bInDefect = false;
            }
        }
        //if last point was in defect, end
        if (bInDefect)
        {
            // A run still open at the end of the data is closed at the last index, which is itself
            // a matching sample. For example, [1,5,6] gives a run from 1 to 2.
            tempDefect.StopIndex.SetValue(iStopIndex);
            oDefects.Add(tempDefect);
        }
        return oDefects;
    }

    private Collection<SegmentStats> FindDefectsUsingLeaveOuts()
    {
        bool bValue;
        bool bInDefect = false;

        SegmentStats tempDefect = null;
        var oDefects = new Collection<SegmentStats>();

        for (int i = 0; i <= Data.Length - 1; i++)
        {
            // The left half of the 'If' is to avoid False results when Slope or Curvature = NaN.
            // We can treat NaNs as Leave outs - GT or LT comparisons return False regardless.
            if (float.IsNaN(Data[i]))
            {
                bValue = false;
            }
            else
            {
                bValue = TestValue(Data[i]);
            }

            // start of defect
            if (bValue)
            {
                if (!bInDefect)
                {
                    tempDefect = new SegmentStats();
                    tempDefect.StartIndex.SetValue(i);
                    bInDefect = true;
                }
            }
            // end of defect
            else if (bInDefect)
            {
                tempDefect.StopIndex.SetValue(i);
                oDefects.Add(tempDefect);
                bInDefect = false;
            }
        }
        //if last point was in defect, end
        if (bInDefect)
        {
            tempDefect.StopIndex.SetValue(Data.Length - 1);
            oDefects.Add(tempDefect);
        }
        return oDefects;
    }

    private void FindMaximum(System.Collections.Generic.IReadOnlyList<SegmentStats> defects)
    {
        foreach (SegmentStats defect in defects)
        {
            // Searches Data between the run's start and stop indexes and stores the extreme value
            // and its index into Data.
            var oExtreme = LORDATIX.Arrays.Maximum(Data, defect.StartIndex.GetValue(), defect.StopIndex.GetValue());
            defect.Value.SetValue(oExtreme.Value);
            defect.ValueIndex = oExtreme.Index;
        }
    }

    private void FindMinimum(System.Collections.Generic.IReadOnlyList<SegmentStats> defects)
    {
        foreach (SegmentStats defect in defects)
        {
            var oExtreme = LORDATIX.Arrays.Minimum(Data, defect.StartIndex.GetValue(), defect.StopIndex.GetValue());
            defect.Value.SetValue(oExtreme.Value);
            defect.ValueIndex = oExtreme.Index;
        }
    }

    private void FindPeakValue(System.Collections.Generic.IReadOnlyList<SegmentStats> defects)
    {
        foreach (SegmentStats defect in defects)
        {
            int iStartIndex = defect.StartIndex.GetValue();
            int iStopIndex = defect.StopIndex.GetValue();

            LORDATIX.ArrayExtreme<float> oExtreme;
            // The run's first sample picks the search. Above Threshold means the run is high, so
            // the maximum is taken. Otherwise the run is below the negative threshold, so the
            // minimum is taken. For example, Threshold 4 and run values [-5,-7] give -7.
            if (Data[iStartIndex] > Threshold)
            {
                oExtreme = LORDATIX.Arrays.Maximum(Data, iStartIndex, iStopIndex);
            }
            else
            {
                oExtreme = LORDATIX.Arrays.Minimum(Data, iStartIndex, iStopIndex);
            }

            defect.Value.SetValue(oExtreme.Value);
            defect.ValueIndex = oExtreme.Index;
        }
    }

    #endregion Methods
}

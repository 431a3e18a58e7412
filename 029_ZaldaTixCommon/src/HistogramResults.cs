/*
 * Holds a computed histogram: per-bin lower and upper bounds, a statistic and a distance per bin,
 * overall bad percentage and distance, and flags for capped bounds, registered under IDs 1 to 8.
 * The constructor fixes the units, but leaves the bound arrays without units for the TwoProfileRN
 * index. CreateHistogramLots sizes all four arrays through CalculateIntervals and fills in the bin
 * bounds from the inputs. Statistic, Distance and the totals are sized here but never filled by
 * this class.
 */
using System;
using ZaldaTix.Languages;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common;

public class HistogramResults
{
    #region Properties (9)

    private PropertyCollection Properties { get; }
    public TGSingleArray LowerBounds { get; }
    public TGSingleArray UpperBounds { get; }
    public TGSingleArray Statistic { get; }
    public TGSingleArray Distance { get; }
    public TGSingle TotalPercentBad { get; }
    public TGSingle TotalDistanceBad { get; }
    public TGBoolean LowerBoundCapped { get; }
    public TGBoolean UpperBoundCapped { get; }

    #endregion Properties

    #region Constructors (1)

    public HistogramResults(RideQualityIndex aiRQIndex)
    {
        Properties = new PropertyCollection();
        LowerBounds = new TGSingleArray(1);
        Properties.Add(LowerBounds);
        UpperBounds = new TGSingleArray(2);
        Properties.Add(UpperBounds);
        Statistic = new TGSingleArray(3);
        Properties.Add(Statistic);
        TotalPercentBad = new TGSingle(4);
        Properties.Add(TotalPercentBad);
        UpperBoundCapped = new TGBoolean(5, "");
        Properties.Add(UpperBoundCapped);
        LowerBoundCapped = new TGBoolean(6, "");
        Properties.Add(LowerBoundCapped);
        Distance = new TGSingleArray(7);
        Properties.Add(Distance);
        TotalDistanceBad = new TGSingle(8);
        Properties.Add(TotalDistanceBad);

        if (aiRQIndex != RideQualityIndex.TwoProfileRN)
        {
            // Note: The calculated histogram intervals do not deal with negative bounds
            //       like the _ALLGAGEBUMP and _LEFTGAGEBUMP values could be.
            //       Therefore, just setting the unit information to _DEFAULTUNITS for bounds.
            LowerBounds.InitializeUnits(
                eUnit.MillimeterPerMeter,
                eUnit.InchesPerMile,
                eUnit.MillimeterPerMeter);
            UpperBounds.InitializeUnits(
                eUnit.MillimeterPerMeter,
                eUnit.InchesPerMile,
                eUnit.MillimeterPerMeter);
        }
        Statistic.InitializeUnits(eUnit.None);
        Distance.InitializeUnits(
            eUnit.Meters,
            eUnit.Feet,
            eUnit.Meters);
        Distance.NumberDecimalDigits = 0;
        TotalDistanceBad.InitializeUnits(
            eUnit.Meters,
            eUnit.Feet,
            eUnit.Meters);
        TotalDistanceBad.NumberDecimalDigits = 0;
    }

    #endregion Constructors

    #region Methods (3)

    public void CreateHistogramLots(HistogramInputs aoInputs)
    {
        int iIterations = CalculateIntervals(aoInputs);
        if (iIterations <= 0)
        {
            //Error creating histogram bounds.
            return;
        }
        float fInterval = aoInputs.Interval.GetValue();

        // Bin 0 runs from 0 to LowerBound and bin 1 starts at LowerBound. Inner bins step by
        // Interval, bin n-2 ends exactly at UpperBound, and the last bin runs from UpperBound to
        // UpperBound plus Interval. For example, bounds 0 to 5 with interval 2 give [0,0], [0,2],
        // [2,4], [4,5] and [5,7].
        for (int i = 0; i < iIterations; i++)
        {
            if (i == 0)
            {
                LowerBounds.SetValue(0f, i);
                UpperBounds.SetValue(aoInputs.LowerBound.GetValue(), i);
            }
            else if (i == 1)
            {
                LowerBounds.SetValue(aoInputs.LowerBound.GetValue(), i);
                // With three bins, bin 1 is also the second-to-last bin, so it must end at
                // UpperBound. For example, bounds 0 to 1 with interval 1 give [0,0], [0,1] and
                // [1,2].
                UpperBounds.SetValue(i == iIterations - 2 ? aoInputs.UpperBound.GetValue() : LowerBounds.GetValue(i) + fInterval, i);
            }
            else if (i == iIterations - 2)
            {
                LowerBounds.SetValue(UpperBounds.GetValue(i - 1), i);
                UpperBounds.SetValue(aoInputs.UpperBound.GetValue(), i);
            }
            else
            {
                LowerBounds.SetValue(UpperBounds.GetValue(i - 1), i);
                UpperBounds.SetValue(LowerBounds.GetValue(i) + fInterval, i);
            }
        }
        // The bounds take the interval's unit, or the eUnit default when the interval has none.
        var unit = aoInputs.Interval.HasUnits ? aoInputs.Interval.Unit!.ID : default(eUnit);
        LowerBounds.SetUnit(unit, false);
        UpperBounds.SetUnit(unit, false);

        LowerBoundCapped.SetValue(LowerBounds.GetValue(0) == 0);
        // When the interval has no unit, the upper bound is compared with the default of 5; when
        // it has a unit, the flag is set to false.
        if (unit == default(eUnit))
        {
            UpperBoundCapped.SetValue(aoInputs.UpperBound.GetValue() == 5);
        }
        else
        {
            UpperBoundCapped.SetValue(false);
        }
    }
    private int CalculateIntervals(HistogramInputs inputs)
    {
        bool bError;
        int iSize = 0;

        try
        {
            // Note: Lower and Upper are the defaults of 0 and 5
            float fResult = (inputs.UpperBound.GetValue() - inputs.LowerBound.GetValue()) /
                inputs.Interval.GetValue();
            iSize = Convert.ToInt32(Math.Floor(fResult));
            // A fractional part above 0.00001 adds a bin for the partial last interval. For
            // example, bounds 0 to 5 with interval 2 give 2.5, which floors to 2 and rounds up to
            // 3; the two outer bins then make 5. With interval 1, the count is 5 + 2 = 7.
            if (fResult - iSize > .00001)
            {
                iSize += 1;
            }
            // +2 because leaves out first and last cells
            iSize += 2;

            // Resize arrays to fit results
            bError = !LowerBounds.Resize(iSize, false) ||
            !UpperBounds.Resize(iSize, false) ||
            !Statistic.Resize(iSize, false) ||
            !Distance.Resize(iSize, false);
        }
        catch (OverflowException)
        {
            //value too large
            bError = true;
        }
        catch (Exception e)
        {
            bError = true;
            Instrumentation.AddException(e, typeof(HistogramResults));
        }

        // An overflow, any other exception, or a failed resize empties all four arrays and returns
        // 0. For example, an interval of 0 gives an infinite ratio, which overflows. A return of 0
        // makes CreateHistogramLots stop without filling any bounds.
        if (bError)
        {
            iSize = 0;
            LowerBounds.Resize(0, false);
            UpperBounds.Resize(0, false);
            Statistic.Resize(0, false);
            Distance.Resize(0, false);
        }
        return iSize;
    }

    /// <summary>
    /// Delegates to the collection holding all eight result properties, so bounds, distances and
    /// totals switch together.
    /// </summary>
    public void SetUnitSystem(bool abMetric)
    {
        Properties.SetUnitSystem(abMetric);
    }

    #endregion Methods
}

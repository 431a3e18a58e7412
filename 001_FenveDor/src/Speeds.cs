/*
 * Keeps speed samples in three location-ordered lists: before the collection, the collection
 * itself, and after it. Each Add method appends only when the whole-foot location passes the
 * list's last one, and clears a flag so the next read through that list's property collapses equal
 * neighbouring locations once. Statistics, the indexer and the averages use the collection list
 * alone. FullLocations, FullSpeedMPH and BuildCubicSpline join all three lists in pre, collection,
 * post order. Reverse mirrors every location about a distance and swaps the pre and post lists.
 */
namespace FenveDor
{
using System;
using System.Collections.Generic;
using System.Linq;
using Analysis.Interpolation;
using Analysis.Statistics;
using UnitsLib;
[Serializable]
public class Speeds
{
    List<Speed> _speeds = new List<Speed>();
    public AnalysisDirection AnalysisDir;
    List<Speed> _preSpeeds = new List<Speed>();
    List<Speed> _postSpeeds = new List<Speed>();
    /// <summary>
    /// Each flag is true once the matching getter has collapsed equal adjacent locations; the
    /// matching Add method clears it.
    /// </summary>
    bool _preDuplicateChecked;
    bool _colDuplicateChecked;
    bool _pstDuplicateChecked;

    //For use in the Highlight
    public List<double> FullLocations
    {
        // Reads the fields directly, so no duplicate collapse runs here; entries line up index for
        // index with FullSpeedMPH.
        get
        {
            var value = new List<double>(_preSpeeds.Count + _speeds.Count + _postSpeeds.Count);
            foreach (Speed s in _preSpeeds)
            {
                value.Add(s.Location);
            }
            foreach (Speed s in _speeds)
            {
                value.Add(s.Location);
            }
            foreach (Speed s in _postSpeeds)
            {
                value.Add(s.Location);
            }
            return value;
        }
    }

    //For use in the Visuallization
    public List<double> FullSpeedMPH
    {
        get
        {
            var value = new List<double>(_preSpeeds.Count + _speeds.Count + _postSpeeds.Count);
            foreach (Speed s in _preSpeeds)
            {
                value.Add(s.SpeedMPH);
            }
            foreach (Speed s in _speeds)
            {
                value.Add(s.SpeedMPH);
            }
            foreach (Speed s in _postSpeeds)
            {
                value.Add(s.SpeedMPH);
            }
            return value;
        }
    }
    public List<Speed> CollectionValues
    {
        get
        {
            //remove one that is zero, otherwise remove later
            if (!_colDuplicateChecked)
            {
                // Collapses equal adjacent locations in the stored list: of each pair, the later
                // sample is removed if its speed is zero, otherwise the earlier one is removed.
                // Example: locations 10, 10, 20 with speeds 30, 0, 40 leave 10/30 and 20/40; with
                // speeds 30, 35, 40 they leave 10/35 and 20/40.
                for (int i = 0; i < _speeds.Count - 1; i++)
                {
                    if (_speeds[i].Location == _speeds[i + 1].Location)
                    {
                        if (_speeds[i + 1].SpeedMPH == 0)
                        {
                            _speeds.RemoveAt(i + 1);
                        }
                        else
                        {
                            _speeds.RemoveAt(i);
                        }
                        // Steps back so the same index is compared again with its new neighbour,
                        // which handles three or more equal locations in a row; at i = 0 this
                        // gives -1, and the loop increment brings it back to 0.
                        i--;
                    }
                }
                _colDuplicateChecked = true;
            }
            // Returns the live list, so a caller that changes it changes this object's data.
            return _speeds;
        }
        set { _speeds = value; }
    }
    public List<Speed> PreRunValues
    {
        get
        {
            //remove one that is zero, otherwise remove later
            if (!_preDuplicateChecked)
            {
                // Same collapse as CollectionValues, applied to the pre-run list; PostRunValues
                // does the same for the post-run list.
                for (int i = 0; i < _preSpeeds.Count - 1; i++)
                {
                    if (_preSpeeds[i].Location == _preSpeeds[i + 1].Location)
                    {
                        if (_preSpeeds[i + 1].SpeedMPH == 0)
                        {
                            _preSpeeds.RemoveAt(i + 1);
                        }
                        else
                        {
                            _preSpeeds.RemoveAt(i);
                        }
                        i--;
                    }
                }
                _preDuplicateChecked = true;
            }
            return _preSpeeds;
        }
        set { _preSpeeds = value; }
    }
    public List<Speed> PostRunValues
    {
        get
        {
            //remove one that is zero, otherwise remove later
            if (!_pstDuplicateChecked)
            {
                for (int i = 0; i < _postSpeeds.Count - 1; i++)
                {
                    if (_postSpeeds[i].Location == _postSpeeds[i + 1].Location)
                    {
                        if (_postSpeeds[i + 1].SpeedMPH == 0)
                        {
                            _postSpeeds.RemoveAt(i + 1);
                        }
                        else
                        {
                            _postSpeeds.RemoveAt(i);
                        }
                        i--;
                    }
                }
                _pstDuplicateChecked = true;
            }
            return _postSpeeds;
        }
        set { _postSpeeds = value; }
    }

    public double Average
    {
        get
        {
            double value = 0;
            // Finds the distance-weighted mean over the collection list by the trapezoid rule:
            // each segment's mean speed is weighted by its width over the total span. Example:
            // locations 0, 10, 30 with speeds 20, 40, 40 give a span of 30 and 30*10/30 + 40*20/30
            // = 36.67. An empty list returns 0. Reads the field, so duplicates are not collapsed
            // first.
            Speed[] data = _speeds.ToArray();
            if (data.Length == 1)
            {
                // A single sample has no width to weight, so its speed is returned as is, with an
                // infinite speed replaced by 10.0.
                return double.IsInfinity(data[0].SpeedMPH) ? 10.0 : data[0].SpeedMPH;
            }
            if (data != null && data.Length > 1)
            {
                double sum = 0;
                for (int i = 1; i < data.Length; i++)
                {
                    sum += data[i].Location - (data[i - 1].Location);
                }
                value = 0;
                for (int i = 1; i < data.Length; i++)
                {
                    double height = 0.5 * (data[i].SpeedMPH + data[i - 1].SpeedMPH);
                    double width = data[i].Location - (data[i - 1].Location);
                    value += height * (width / sum);
                }
            }
            return value;
        }
    }
    public double AverageMph(double beginFeet, double endFeet)
    {
        // Takes the plain mean of collection samples inside the inclusive range, with no distance
        // weighting; if none fall inside, 0/0 yields NaN.
        var value = 0.0;
        double count = 0.0;
        foreach (Speed s in CollectionValues)
        {
            if (beginFeet <= s.Location && s.Location <= endFeet)
            {
                count++;
                value += s.SpeedMPH;
            }
        }
        return value / count;
    }
    public double AverageKph(double beginMeter, double endMeter)
    {
        // Converts the metre bounds to feet for AverageMph, then converts its mph result to km/h.
        double beginFeet = beginMeter * Conversions.METERS_TO_FEET;
        double endFeet = endMeter * Conversions.METERS_TO_FEET;
        return AverageMph(beginFeet, endFeet) * Conversions.MPH_TO_KPH;
    }
    /// <summary>
    /// Last, LastPreRun and FirstPostRun give the speeds at the list edges next to the collection
    /// boundaries, or 0.0 for an empty list.
    /// </summary>
    public double Last
    => _speeds.Count > 0 ? _speeds[_speeds.Count - 1].SpeedMPH : 0.0;
    public double LastPreRun
    => _preSpeeds.Count > 0 ? _preSpeeds[_preSpeeds.Count - 1].SpeedMPH : 0.0;
    public double FirstPostRun
    => _postSpeeds.Count > 0 ? _postSpeeds[0].SpeedMPH : 0.0;

    public double Max
    {
        get
        {
            // Starts at 0, so an empty list, or one with only negative speeds, yields 0.
            double value = 0;
            for (int i = 0; i < _speeds.Count; i++)
            {
                if (_speeds[i].SpeedMPH > value)
                {
                    value = _speeds[i].SpeedMPH;
                }
            }
            return value;
        }
    }
    public double Min
    {
        get
        {
            // double.MaxValue marks that nothing was seen; an empty list returns 0 instead.
            double value = double.MaxValue;
            for (int i = 0; i < _speeds.Count; i++)
            {
                if (_speeds[i].SpeedMPH < value)
                {
                    value = _speeds[i].SpeedMPH;
                }
            }
            return (value != double.MaxValue) ? value : 0;
        }
    }
    public double this[double key]
    {
        get
        {
            // Interpolates linearly between the first pair of collection samples that bracket the
            // key. Example: (100, 30) and (200, 50) at key 150 give 30*50/100 + 50*50/100 = 40. A
            // key outside the samples, or fewer than two samples, returns -1.0.
            for (int i = 0; i < CollectionValues.Count - 1; i++)
            {
                if (CollectionValues[i].Location <= key && key <= CollectionValues[i + 1].Location)
                {
                    double x1, x2, y1, y2;
                    x1 = CollectionValues[i].Location;
                    y1 = CollectionValues[i].SpeedMPH;
                    x2 = CollectionValues[i + 1].Location;
                    y2 = CollectionValues[i + 1].SpeedMPH;
                    return (y1 * (x2 - key)) / (x2 - x1) + (y2 * (key - x1)) / (x2 - x1);
                }
            }
            return -1.0;
        }
    }
    public CubicSpline BuildCubicSpline(bool average)
    {
        //now build map points
        List<Speed> tempAllSpeeds = new List<Speed>();
        // At least one sample across the three lists is needed, since tempAllSpeeds[0] is read
        // below.
        tempAllSpeeds.AddRange(PreRunValues);
        tempAllSpeeds.AddRange(CollectionValues);
        tempAllSpeeds.AddRange(PostRunValues);
        //Fix the duplicates accross the boarders
        for (int i = 1; i < tempAllSpeeds.Count; i++)
        {
            if (tempAllSpeeds[i - 1].Location == tempAllSpeeds[i].Location)
            {
                tempAllSpeeds.RemoveAt(i - 1);
            }
        }
        double[] mapX;
        double[] mapY;
        // Two padding points lie 100 feet beyond the first and last locations and repeat the end
        // speeds; samples from 0 to 500 give knots from -100 to 600.
        mapX = new double[tempAllSpeeds.Count + 2];
        mapY = new double[tempAllSpeeds.Count + 2];
        mapX[0] = tempAllSpeeds[0].Location - 100.0;//make it easier to upate a spline in the middle.
        mapY[0] = tempAllSpeeds[0].SpeedMPH;
        for (int i = 0; i < tempAllSpeeds.Count; i++)
        {
            mapX[i + 1] = tempAllSpeeds[i].Location;
            mapY[i + 1] = tempAllSpeeds[i].SpeedMPH;
        }
        mapX[mapX.Length - 1] = tempAllSpeeds[tempAllSpeeds.Count - 1].Location + 100.0;//make it easier to upate a spline in the middle.
        mapY[mapY.Length - 1] = tempAllSpeeds[tempAllSpeeds.Count - 1].SpeedMPH;
        if (average)
        {
            // Takes a three-point moving average from an unchanged copy, so each point uses its
            // neighbours' original speeds; the padding points keep their values. Example: 30, 30,
            // 60, 30, 30 become 30, 40, 40, 40, 30.
            double[] tempMapY = new double[mapY.Length];
            Array.Copy(mapY, tempMapY, tempMapY.Length);
            for (int i = 1; i < mapY.Length - 1; i++)
            {
                mapY[i] = (tempMapY[i + 1] + tempMapY[i] + tempMapY[i - 1]) / 3.0;
            }
        }
        return new CubicSpline(mapX, mapY, true);
    }

    public void AddSpeed(double location, double speed)
    {
        // Compares only the truncated whole-foot part: after 120.7, a sample at 120.9 is dropped
        // and one at 121.1 is kept, so the list stays ascending. The flag is cleared even when
        // nothing was added.
        if (_speeds.Count == 0 || (int)location > (int)_speeds[_speeds.Count - 1].Location)
        {
            _speeds.Add(new Speed(location, speed));
        }
        _colDuplicateChecked = false;
    }

    public void AddPreSpeed(double location, double speed)
    {
        if (_preSpeeds.Count == 0 || (int)location > (int)_preSpeeds[_preSpeeds.Count - 1].Location)
        {
            _preSpeeds.Add(new Speed(location, speed));
        }
        _preDuplicateChecked = false;
    }
    public void AddPostSpeed(double location, double speed)
    {
        if (_postSpeeds.Count == 0 || (int)location > (int)_postSpeeds[_postSpeeds.Count - 1].Location)
        {
            _postSpeeds.Add(new Speed(location, speed));
        }
        _pstDuplicateChecked = false;
    }
    /// <summary>
    /// Returns the sample standard deviation of the collection speeds, read from the field without
    /// the duplicate collapse.
    /// </summary>
    public double Variance => StandardDeviation.SampleStandardDeviation(_speeds.Select(x => x.SpeedMPH).ToArray());
    /// <summary>
    /// Reverses all speeds
    /// </summary>
    /// <param name="distanceFeet">The total distance from the end</param>
    public void Reverse(double distanceFeet)
    {
        // Each location becomes distanceFeet minus itself, and each list is then reversed so it
        // stays ascending. Example: distance 1000 with locations 100, 300 gives 900, 700, then
        // 700, 900. Pre and post swap because the stretch after the run now comes first.
        foreach (Speed s in _preSpeeds)
        {
            s.Location = distanceFeet - (s.Location);
        }
        _preSpeeds.Reverse();
        foreach (Speed s in _speeds)
        {
            s.Location = distanceFeet - (s.Location);
        }
        _speeds.Reverse();
        foreach (Speed s in _postSpeeds)
        {
            s.Location = distanceFeet - (s.Location);
        }
        _postSpeeds.Reverse();
        var temp = _preSpeeds;
        _preSpeeds = _postSpeeds;
        _postSpeeds = temp;
    }
}
}

/*
 * Records surface temperature, ambient temperature and humidity along a distance, each as parallel
 * PsmMeasurment lists filled together at one offset: surface with a reference list, ambient and
 * humidity with two extra channels each. The lists can be sorted by offset, read back as arrays,
 * interpolated at a distance through MeasurementAt, and mirrored by Reverse. Averages use only the
 * first list of each group, and the temperatures are also given in Celsius. The measurement arrays
 * are excluded from XML, while FileVersion and the sensor model strings are public members.
 */
namespace FenveDor
{
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using FenveDor;
using UnitsLib;
[Serializable]
[XmlRoot("TemperatureHeader")]
public class Temperature
{
    private List<PsmMeasurment> _surfaceTemperature = new List<PsmMeasurment>();
    /// <summary>
    /// Filled only by AddSurfaceTemperature, at the same offsets and indices as
    /// _surfaceTemperature.
    /// </summary>
    private List<PsmMeasurment> _surfaceTemperatureRef = new List<PsmMeasurment>();
    private List<PsmMeasurment> _ambientTemperature = new List<PsmMeasurment>();
    /// <summary>
    /// The two extra ambient channels, index-aligned with _ambientTemperature.
    /// </summary>
    private List<PsmMeasurment> _ambientTemperature1 = new List<PsmMeasurment>();
    private List<PsmMeasurment> _ambientTemperature2 = new List<PsmMeasurment>();
    private List<PsmMeasurment> _humidityPercent = new List<PsmMeasurment>();
    /// <summary>
    /// The two extra humidity channels, index-aligned with _humidityPercent.
    /// </summary>
    private List<PsmMeasurment> _humidityPercent1 = new List<PsmMeasurment>();
    private List<PsmMeasurment> _humidityPercent2 = new List<PsmMeasurment>();
    [XmlElement]
    public string FileVersion;
    public Temperature()
    {
        // Sensor models start as empty strings rather than null.
        this.AmbientSensorModel = "";
        this.SurfaceSensorModel = "";
    }
    public string AmbientSensorModel { get; set; }
    public string SurfaceSensorModel { get; set; }

    public void AddSurfaceTemperature(double distanceFt, double value, double refvalue)
    {
        // Skips a reading only when its offset exactly equals the last offset kept in the first
        // list, and the parallel lists skip with it so their indices stay aligned. Example:
        // offsets 10, 10, 20, 10 keep 10, 20, 10.
        if (_surfaceTemperature.Count == 0 || _surfaceTemperature.Last().OffsetFeet != distanceFt)
        {
            _surfaceTemperature.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.SurfaceTemperatureF, value));
            _surfaceTemperatureRef.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.SurfaceTemperatureF, refvalue));
        }
    }
    public void AddAmbientTemperature(double distanceFt, double value, double value1, double value2)
    {
        if (_ambientTemperature.Count == 0 || _ambientTemperature.Last().OffsetFeet != distanceFt)
        {
            _ambientTemperature.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.AmbientTemperatureF, value));
            _ambientTemperature1.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.AmbientTemperatureF, value1));
            _ambientTemperature2.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.AmbientTemperatureF, value2));
        }
    }
    public void AddHumidityPercent(double distanceFt, double value, double value1, double value2)
    {
        if (_humidityPercent.Count == 0 || _humidityPercent.Last().OffsetFeet != distanceFt)
        {
            _humidityPercent.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.HumidityPercent, value));
            _humidityPercent1.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.HumidityPercent, value1));
            _humidityPercent2.Add(new PsmMeasurment(distanceFt, PsmMeasurementType.HumidityPercent, value2));
        }
    }
    public void SortSurfaceTemperature()
    {
        // Sorts each list on its own. OrderBy is stable, so readings with equal offsets keep their
        // insertion order, and parallel lists that share offsets stay index-aligned. MeasurementAt
        // needs this ascending order.
        _surfaceTemperature = _surfaceTemperature.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
        _surfaceTemperatureRef = _surfaceTemperatureRef.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
    }
    public void SortAmbientTemperature()
    {
        _ambientTemperature = _ambientTemperature.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
        _ambientTemperature1 = _ambientTemperature1.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
        _ambientTemperature2 = _ambientTemperature2.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
    }
    public void SortHumidityPercent()
    {
        _humidityPercent = _humidityPercent.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
        _humidityPercent1 = _humidityPercent1.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
        _humidityPercent2 = _humidityPercent2.OrderBy(x => x.OffsetFeet).
            Distinct().ToList();
    }
    [XmlIgnore]
    public PsmMeasurment[] SurfaceTemperature => _surfaceTemperature.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] SurfaceTemperatureRef => _surfaceTemperatureRef.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] AmbientTemperature => _ambientTemperature.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] AmbientTemperature1 => _ambientTemperature1.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] AmbientTemperature2 => _ambientTemperature2.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] eHumidity => _humidityPercent.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] eHumidity1 => _humidityPercent1.ToArray();
    [XmlIgnore]
    public PsmMeasurment[] eHumidity2 => _humidityPercent2.ToArray();

    /// <summary>
    /// The offset and measurement arrays taken from the same list line up index for index.
    /// </summary>
    public double[] SurfaceTemperatureOffsetFeet()
    {
        return _surfaceTemperature.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] SurfaceTemperatureRefOffsetFeet()
    {
        return _surfaceTemperatureRef.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] AmbientTemperatureOffsetFeet()
    {
        return _ambientTemperature.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] AmbientTemperature1OffsetFeet()
    {
        return _ambientTemperature1.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] AmbientTemperature2OffsetFeet()
    {
        return _ambientTemperature2.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] HumidityPercentOffsetFeet()
    {
        return _humidityPercent.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] HumidityPercent1OffsetFeet()
    {
        return _humidityPercent1.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] HumidityPercent2OffsetFeet()
    {
        return _humidityPercent2.Select(x => x.OffsetFeet).ToArray();
    }
    public double[] SurfaceTemperaturMeasurement()
    {
        return _surfaceTemperature.Select(x => x.Measurement).ToArray();
    }
    public double[] SurfaceTemperatureRefMeasurement()
    {
        return _surfaceTemperatureRef.Select(x => x.Measurement).ToArray();
    }
    public double[] AmbientTemperatureMeasurement()
    {
        return _ambientTemperature.Select(x => x.Measurement).ToArray();
    }
    public double[] AmbientTemperature1Measurement()
    {
        return _ambientTemperature1.Select(x => x.Measurement).ToArray();
    }
    public double[] AmbientTemperature2Measurement()
    {
        return _ambientTemperature2.Select(x => x.Measurement).ToArray();
    }
    public double[] HumidityPercentMeasurement()
    {
        return _humidityPercent.Select(x => x.Measurement).ToArray();
    }
    public double[] HumidityPercent1Measurement()
    {
        return _humidityPercent1.Select(x => x.Measurement).ToArray();
    }
    public double[] HumidityPercent2Measurement()
    {
        return _humidityPercent2.Select(x => x.Measurement).ToArray();
    }
    /// <summary>
    /// Finds the first pair where left offset &lt;= distance &lt; right offset and interpolates
    /// linearly, so data must be ascending by offset. Example: (100, 60) and (200, 80) at 125 give
    /// relativeLoc 0.25 and 60*0.75 + 80*0.25 = 65. A distance before the first offset or at or
    /// past the last, or fewer than two readings, gives NaN. A pair with equal offsets never
    /// matches, so width is never zero.
    /// </summary>
    public static double MeasurementAt(double distanceFeet, PsmMeasurment[] data)
    {
        for (int i = 1; i < data.Length; i++)
        {
            if (data[i - 1].OffsetFeet <= distanceFeet && distanceFeet < data[i].OffsetFeet)
            {
                //interpolate
                double x2 = data[i - 1].OffsetFeet;
                double value2 = data[i - 1].Measurement;
                double x1 = data[i].OffsetFeet;
                double value1 = data[i].Measurement;
                double width = x1 - x2;
                double relativeLoc = (distanceFeet - x2) / width;
                double inverseRatio = 1.0 - relativeLoc;
                return value2 * inverseRatio + value1 * relativeLoc;
            }
        }
        return double.NaN;
    }
    public double AverageSurfaceTemperatureF
    {
        get
        {
            // Takes the plain mean of the first surface list only, with no distance weighting;
            // returns 0 when empty.
            if (_surfaceTemperature != null && _surfaceTemperature.Count > 0)
            {
                return _surfaceTemperature.Average(x => x.Measurement);
            }
            return 0;
        }

    }
    /// <summary>
    /// Converts the Fahrenheit average, so an empty list gives the Celsius value of 0 °F rather
    /// than 0.
    /// </summary>
    public double AverageSurfaceTemperatureC => UnitConverter.Convert(AverageSurfaceTemperatureF,
                                                                      TemperatureUnits.Fahrenheit,
                                                                      TemperatureUnits.Celsius);

    public double AverageAmbientTemperatureF
    {
        get
        {
            // Takes the mean of the first ambient list only, ignoring the two extra channels;
            // returns 0 when empty.
            if (_ambientTemperature != null && _ambientTemperature.Count > 0)
            {
                return _ambientTemperature.Average(x => x.Measurement);
            }
            return 0;
        }

    }
    public double AverageAmbientTemperatureC => UnitConverter.Convert(AverageAmbientTemperatureF,
                                                                      TemperatureUnits.Fahrenheit,
                                                                      TemperatureUnits.Celsius);

    public double AverageHumidityPercent
    {
        get
        {
            if (_humidityPercent != null && _humidityPercent.Count > 0)
            {
                // Takes the mean of the first humidity list only; returns 0 when empty.
                return _humidityPercent.Average(x => x.Measurement);
            }
            return 0;
        }

    }
    /// <summary>
    /// C to F
    /// </summary>
    /// <param name="c"></param>
    /// <returns></returns>
    public static double CtoF(double c) => 1.8 * c + 32;
    /// <summary>
    /// F to C
    /// </summary>
    /// <param name="f"></param>
    /// <returns></returns>
    public static double FtoC(double f) => (5.0 * (f - 32.0)) / 9.0;
    /// <summary>
    /// Reverses all measurements
    /// </summary>
    /// <param name="distanceFeet">The total distance from the end</param>
    public void Reverse(double distanceFeet)
    {
        // Mirrors all eight lists with the same distance. Example: 500 with offsets 100, 200 gives
        // 400, 300, then reversed to 300, 400.
        Reverse(_surfaceTemperature, distanceFeet);
        Reverse(_surfaceTemperatureRef, distanceFeet);
        Reverse(_ambientTemperature, distanceFeet);
        Reverse(_ambientTemperature1, distanceFeet);
        Reverse(_ambientTemperature2, distanceFeet);
        Reverse(_humidityPercent, distanceFeet);
        Reverse(_humidityPercent1, distanceFeet);
        Reverse(_humidityPercent2, distanceFeet);
    }
    public void Reverse(List<PsmMeasurment> list, double distanceFeet)
    {
        // Changes the given list and its objects in place; reversing after the mirror keeps
        // offsets ascending.
        foreach (PsmMeasurment p in list)
        {
            p.OffsetFeet = distanceFeet - p.OffsetFeet;
        }
        list.Reverse();
    }
}
}

/*
 * Stores one reading taken at a distance along a run: its offset in feet, its kind and its value,
 * with the offset also available in meters.
 */
namespace FenveDor
{
using System;
using UnitsLib;
[Serializable]
public class PsmMeasurment
{
    private double _offsetFeet;

    private PsmMeasurementType _type;
    private double _measurement;
    public PsmMeasurment()
    {
    }
    public PsmMeasurment(double offsetFt, PsmMeasurementType type, double value)
    {
        _offsetFeet = offsetFt;
        _type = type;
        _measurement = value;
    }

    public double OffsetFeet
    {
        get => _offsetFeet;
        // Temperature.Reverse rewrites offsets through this setter.
        set => _offsetFeet = value;
    }
    public double OffsetMeters => _offsetFeet * Conversions.FEET_TO_METERS;

    public PsmMeasurementType MeasurementType => _type;
    public double Measurement => _measurement;
}
}

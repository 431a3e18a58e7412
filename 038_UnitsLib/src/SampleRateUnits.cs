/*
 * SampleRateUnits picks a branch in UnitConverter's sample-rate Convert, where SamplesPerFt is the
 * reciprocal form.
 */
namespace UnitsLib
{
    public enum SampleRateUnits
    {
        SamplesPerFt = 0,
        InPerSample,
        MMPerSample
    }

    public enum SpacingUnits
    {
        SamplesPerFoot = 0,
        FeetPerSample,
        InchesPerSample,
        SamplesPerMeter,
        MetersPerSample,
        MillimetersPerSample
    }
}

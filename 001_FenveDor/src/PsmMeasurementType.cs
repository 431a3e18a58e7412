/*
 * Serializable codes 1 to 5 for surface and ambient temperatures in C or F, and for humidity; 0 is
 * Unknown.
 */
using System;

namespace FenveDor
{
    [Serializable]
    public enum PsmMeasurementType
    {
        Unknown = 0,

        SurfaceTemperatureC = 1,

        SurfaceTemperatureF = 2,

        AmbientTemperatureC = 3,

        AmbientTemperatureF = 4,

        HumidityPercent = 5
    }
}

/*
 * Sensor engine kinds coded 0 to 4, with Undefined as 0 and the default.
 */
namespace FenveDor
{
    public enum SensorEngine
    {
        Undefined = 0,

        Analog = 1,

        Digital = 2,

        DigitalVirtual = 3,

        DigitalVirtualRtp = 4
    }
}

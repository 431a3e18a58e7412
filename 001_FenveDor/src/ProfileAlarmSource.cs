namespace FenveDor
{
    /// <summary>
    /// Lists the sources an alarm can come from.
    /// </summary>
    public enum ProfileAlarmSource
    {
        Laser,

        Accelerometer,

        Temperature,

        DMI
    }
}

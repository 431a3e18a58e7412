namespace Packets.NMEA
{
    /// <summary>
    /// RMC status values as a sequential enum, from 0 (Valid) to 4 (No_Link).
    /// </summary>
    public enum RmcStatus
    {
        Valid = 0,
        Differential = 1,
        Estimated = 2,
        Invalid = 3,
        No_Link = 4
    }
}

namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Names three IMU models; IsmTimeDomainImu_G354PDH0 parses packets for the first.
    /// </summary>
    public enum ImuModel
    {
        EPSON_G354PDH0,
        EPSON_G365PDC0,
        EPSON_G365PDF0
    }
}

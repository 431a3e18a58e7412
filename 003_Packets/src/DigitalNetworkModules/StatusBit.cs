namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Bit indexes of the IsmDiagnosticsStatus flag field, in the order of its properties.
    /// </summary>
    public enum StatusBit
    {
        ProximitySensorEnabled = 0,
        ProximitySensorReading = 1,
        WaningLightEnable = 2,
        CameraPowerSwitchOn = 3,
        CoolingPowerSwitchOn = 4,
        LaserPowerSwitchOn = 5,
        WatchDogTimeout = 6,
        ProximitySensorLatch = 7,
        LaserSpeedLockout = 8,
        CameraPowerOn = 9,
        LaserPowerOn = 10,
        LaserModulationOn = 11,
        ImuPresent = 12,
        ImuSelfTestFailed = 13,
        ProxSelftTestFault = 14
    }
}

namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Implicit values 0 to 3, starting with Disconnected. Reordering the members changes the
    /// numbers.
    /// </summary>
    public enum IsmLaserState
    {
        // GET_LASER_STATUS (Same as external Status 1)
        Disconnected,
        Off,                //Laser disabled
        Ready,              //Computer inside Z and presence detect windows ± 1MM. Ready to enable laser 
        LaserOn             //Laser is enabled
    }
}

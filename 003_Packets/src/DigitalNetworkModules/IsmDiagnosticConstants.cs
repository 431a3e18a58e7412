/*
 * Holds fixed resolution and laser power limit values as static read-only doubles, visible within
 * the assembly and carrying no logic of their own.
 */
namespace Packets.DigitalNetworkModules
{
    class IsmDiagnosticConstants
    {
        internal static readonly double TEMPERATURE_RESOLUTION = 0.5;
        internal static readonly double VOLTAGE_RESOLUTION = 0.12;
        internal static readonly double CURRENT_RESOLUTION = 0.02;
        internal static readonly double LASER_MAX_OFF_WATT = 0.5;
        internal static readonly double LASER_MAX_READY_WATT = 5;
    }
}

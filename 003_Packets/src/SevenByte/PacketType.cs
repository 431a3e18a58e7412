/*
 * Sequential packet kinds from 0 (ErrorCode) to 11. Inserting a member renumbers every member
 * after it.
 */
namespace Packets.SevenByte
{
    public enum PacketType : int
    {
        ErrorCode,
        SpeedAndBattery,                            //aka Status2
        GPS_1,
        GPS_2,
        GPS_3,
        GPS_4,
        GPS_FutureExpansion1,
        GPS_FutureExpansion2,
        Sensor3and4Data,
        Sensor5and6Data,
        Sensor7and8Data,
        Sensor9and10Data
    }
}

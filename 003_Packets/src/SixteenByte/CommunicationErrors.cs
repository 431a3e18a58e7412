/*
 * Splits one error byte into per-sensor flags, bit 0 for sensor 1 up to bit 4 for sensor 5. Any
 * set bit, including bits 5–7, clears NoErrors.
 */
namespace Packets.SixteenByte;

public class CommunicationErrors
{
    private readonly byte _rawData;

    public CommunicationErrors(byte Data)
    {
        _rawData = Data;
    }

    public bool NoErrors => _rawData == 0;

    public bool CommErrorSensor1 => (_rawData & 0x01) == 0x01;

    public bool CommErrorSensor2 => (_rawData & 0x02) == 0x02;

    public bool CommErrorSensor3 => (_rawData & 0x04) == 0x04;

    public bool CommErrorSensor4 => (_rawData & 0x08) == 0x08;

    public bool CommErrorSensor5 => (_rawData & 0x10) == 0x10;
}

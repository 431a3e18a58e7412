namespace Packets.UdpHandshaking;

public class Packet
{
    private readonly byte[] _rawData = new byte[4];

    public Packet(byte[] aPacket)
    {
        if (aPacket.Length == 4)
            aPacket.CopyTo(_rawData, 0);
    }

    /// <summary>
    /// Valid when its first byte is non-zero and its CRC is the expected crc.
    /// </summary>
    public bool IsValid(ushort crc)
    {
        return _rawData[0] != 0 && CRC == crc;
    }

    public bool ACK => _rawData[0] == 0x06;

    public bool NAK => _rawData[0] == 0x15;

    public byte SEQ => _rawData[1];

    /// <summary>
    /// Big-endian: bytes 0x12, 0x34 give 0x1234.
    /// </summary>
    public ushort CRC => (ushort)((_rawData[2] << 8) | _rawData[3]);
}

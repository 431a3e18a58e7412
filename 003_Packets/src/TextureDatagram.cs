/*
 * Splits a 4098-byte datagram into 4096 data bytes and a sequence number taken high byte first
 * from its last two bytes. Other lengths leave the data zeroed and the sequence at 0.
 */
using System;

namespace Packets;

public class TextureDatagram
{
    public byte[] Data = new byte[4096];
    public ushort Sequence;

    public TextureDatagram(byte[] dgram)
    {
        if (dgram.Length == 4098)
        {
            Array.Copy(dgram, 0, Data, 0, Data.Length);
            Sequence = (ushort)((dgram[4096] << 8) | dgram[4097]);
        }
    }

    public TextureDatagram(ushort sequence, byte[] data)
    {
        Sequence = sequence;
        Data = data;
    }

    public int EncoderMarks
    {
        get
        {
            var result = 0;

            // Checks every other byte from index 3 on, 2047 bytes for a full buffer, and counts
            // those with bit 0x40 set.
            for (var i = 3; i < Data.Length; i += 2)
                if ((Data[i] & 0x40) == 0x40)
                    result++;

            return result;
        }
    }
}

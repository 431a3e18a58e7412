/*
 * Computes a 16-bit CRC byte by byte, starting from zero, over length bytes from offset. Input
 * that is empty or all zero returns 0xFFFF instead.
 */
namespace Packets;

public class CyclicRedundancyCheck
{
    public static ushort Calculate(byte[] b, int offset, int length)
    {
        var hasData = false;

        ushort result = 0;

        for (var i = offset; i < offset + length; i++)
            unchecked
            {
                if (b[i] != 0)
                    hasData = true;

                var x = (ushort)((result >> 8) ^ b[i]);
                result <<= 8;
                ushort y = (ushort)(x ^ (x >> 4));
                result ^= y;
                y <<= 5;
                result ^= y;
                y <<= 7;
                result ^= y;
            }

        if (hasData == false)
            result = 0xFFFF;

        return result;
    }
}

/*
 * Lists the kinds of run; Standard is 0, the default of an unset value.
 */
using FenveDor;
using FileFormatsStorage.ARD.Header;
using FileFormatsStorage.Packets;
using FileFormatsStorage.Packets.SevenByte;

namespace FileFormatsStorage.ARD
{
    public enum RaltalinRunType
    {
        Standard = 0,
        TextureReference,
        TransverseReference,
        Compaction,
        RTP,
        RTP_NetMod3,
        RTP_Time

    }
}

namespace Packets.DigitalNetworkModules
{
    public enum RtpDnmType : byte
    {
        /// <summary>
        /// Subset of DnmType for the two RTP spatial codes; the values are copied from DnmType.
        /// </summary>
        SpatialDomainRTPi = (byte)DnmType.SpatialDomainRTPi,
        SpatialDomainRTPg = (byte)DnmType.SpatialDomainRTPg,
    }
}

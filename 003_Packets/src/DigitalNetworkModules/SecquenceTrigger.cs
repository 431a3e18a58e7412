/*
 * Filters time-domain profile packets by trigger sequence: a valid packet is accepted only once
 * its sequence reaches the last accepted one plus Divisor. Callers test a packet first, then
 * record it with UpdateTriggerSequence.
 */
using System;

namespace Packets.DigitalNetworkModules
{
    public class SecquenceTrigger
    {
        public DnmType Type { get; private set; }
        public int Divisor { get; private set; } = 1;
        public UInt32? LastValidTriggerSecquence { get; private set; }
        /// <summary>
        /// Summed as ulong and then truncated. Last 100 with divisor 4 gives 104, while last
        /// 0xFFFFFFFF with divisor 1 wraps to 0.
        /// </summary>
        public UInt32 NextTriggerSecquence { get { return (UInt32)((ulong)(LastValidTriggerSecquence ?? 0) + (ulong)Divisor); } }

        public SecquenceTrigger(DnmType type, int divisor = 1)
        {
            Type = type;
            Divisor = divisor;
        }

        public void Zero() { LastValidTriggerSecquence = 0; }

        public bool TestTriggerSequence(TimeDomainProfilePacket tdpp)
        {
            if (!tdpp.IsValid) return false;
            if (!LastValidTriggerSecquence.HasValue) return true;

            return (tdpp.LongTriggerSecquence >= NextTriggerSecquence);
        }

        public void UpdateTriggerSequence(TimeDomainProfilePacket tdpp)
        {
            if (tdpp.IsValid) LastValidTriggerSecquence = tdpp.LongTriggerSecquence;
        }

    }
}

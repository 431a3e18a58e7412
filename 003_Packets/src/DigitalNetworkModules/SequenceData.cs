using System;

namespace Packets.DigitalNetworkModules
{
    /// <summary>
    /// Keeps track of sequence numbers and enumerates statistics for given DNM
    /// </summary>
    public class SequenceData
    {
        public SequenceData(DnmType type)
        {
            Type = type;
        }

        /// <summary>
        /// datasequence type, unique for each module type
        /// </summary>
        public DnmType Type { get; private set; }

        /// <summary>
        /// the last recorded valid data sequence number
        /// </summary>
        public ushort? LastValidDataSequence { get; private set; }

        /// <summary>
        /// the last nak request number
        /// </summary>
        public ushort? NakDataSequence { get; set; }

        /// <summary>
        /// the next expected packet sequence number
        /// </summary>
        public ushort NextDataSequence
        {
            get {
                // With no packet seen yet this gives -1, so the first expected number is 0. A last
                // value of 65535 wraps to 0 through the ushort cast.
                Int32 lastPacket = LastValidDataSequence ?? -1;
                return (ushort)(lastPacket + 1);
            }
        }

        /// <summary>
        /// Gets the total number of sample samples analyzed
        /// </summary>
        public int TotalSampleCount { get; private set; }

        /// <summary>
        /// Gets the total number of samples that contained accelerometer alarms
        /// </summary>
        public int AccelerometerAlarmCount { get; private set; }

        /// <summary>
        /// Gets the number of samples that contained laser alarms
        /// </summary>
        public int LaserAlarmCount { get; private set; }

        /// <summary>
        /// Gets the number of samples that contained temperature alarms
        /// </summary>
        public int TemperatureAlarmCount { get; private set; }

        /// <summary>
        /// tests the data sequence in the packet and returns true if the data
        /// was not seen before
        /// </summary>
        public bool TestDataSequence(TimeDomainProfilePacket tdpp)
        {
            // don't test Data sequence if invalid
            if (!tdpp.IsValid) return false;

            // if first packet then it's good enough
            if (!LastValidDataSequence.HasValue) return true;

            // passses when the data sequnce matches the expected one
            return tdpp.DataSequence == NextDataSequence;
        }

        /// <summary>
        /// Updates the data sequence for the packets and accumulates statistics
        /// about the sensor
        /// </summary>
        public void UpdateDataSequence(TimeDomainProfilePacket tdpp)
        {
            // update the datasequence if the packet is valid
            if (tdpp.IsValid)
            {
                // Only valid packets advance the sequence, clear a pending NAK and count toward
                // the statistics. TotalSampleCount grows by one per packet, not per laser point.
                LastValidDataSequence = tdpp.DataSequence;
                NakDataSequence = null;

                // accumulate file statistics
                TotalSampleCount++;
                if (tdpp.Events.AccelerometerAlarm) AccelerometerAlarmCount++;
                if (tdpp.Events.LaserAlarm) LaserAlarmCount++;
                if (tdpp.Events.TemperatureAlarm) TemperatureAlarmCount++;
            }
        }

        /// <summary>
        /// Computes the number of dropped packets
        /// </summary>
        public int DroppedPackets(ushort DataSequence)
        {
            int count = 0;
            // Counts the numbers from NextDataSequence up to but not including DataSequence, wrapping
            // past 65535 to 0. With NextDataSequence 11 and DataSequence 15 it counts 11, 12, 13 and
            // 14, giving 4.
            for (ushort ii = NextDataSequence; ii != DataSequence; ii++) count++;
            return count;
        }

        /// <summary>
        /// Gets the percentage of readings that contained accelerometer alarms
        /// </summary>
        public double AccelerometerAlarmPercent
        {
            get {
                // Returns a fraction from 0 to 1, not scaled by 100. An empty tally gives 0
                // instead of dividing by zero.
                if (TotalSampleCount == 0) return 0.0f;
                return (double)AccelerometerAlarmCount / (double)TotalSampleCount;
            }
        }

        /// <summary>
        /// Gets the percentage of readings that contained laser alarms
        /// </summary>
        public double LaserAlarmPercent
        {
            get
            {
                // Same fraction range and zero guard as AccelerometerAlarmPercent.
                if (TotalSampleCount == 0) return 0.0f;
                return (double)LaserAlarmCount / (double)TotalSampleCount;
            }
        }

        /// <summary>
        /// Gets the percentage of readings that contained temperature alarms
        /// </summary>
        public double TemperatureAlarmPercent
        {
            get
            {
                // Same fraction range and zero guard as AccelerometerAlarmPercent.
                if (TotalSampleCount == 0) return 0.0f;
                return (double)TemperatureAlarmCount / (double)TotalSampleCount;
            }
        }
    }
}

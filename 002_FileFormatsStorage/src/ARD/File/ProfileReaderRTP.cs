/*
 * Decodes road-profile recordings from a byte stream into a Profile's elevation series, with one
 * reader per recording format. The three Integrate-based readers read fixed-size records, turn a
 * trigger or distance count into feet, feed laser readings to an RtpProfileGenerator, and take a
 * sample each time the distance passes the next sample step. The 900-series reader instead groups
 * packets by trigger sequence, pushes them into a generator, and then resamples elevation at even
 * spacing. Each reader sets fields on the Profile passed by reference and writes any exception to
 * the console rather than throwing it.
 */
using FenveDor;
using Analysis.RTP;
using FileFormatsStorage.ARD.Header;
using Packets.DigitalNetworkModules;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using UnitsLib;

namespace FileFormatsStorage.ARD.File
{
    class ProfileReaderRTP
    {
        /// <summary>
        /// Read RTP time-encoded (RTP-3.1)
        /// </summary>
        internal static void ReadRtp1(MetadataHeader meta
            , ProfileHeader ph
            , ref RaltalinData ad
            , ref Profile p
            , ref MemoryStream ms)
        {
            // Each 10-byte record holds a 32-bit distance count at offset 0 and three 16-bit laser
            // counts at offsets 4, 6 and 8. For example, with HorizontalCalibrationFactor 1000, a
            // count of 5000 gives 5000 / 1000 * 2 = 10 ft, and with LaserScaleOneInch 100 a raw
            // value of 250 gives 2.5 in.
            p.Algorithm = ProfileAlgorithm.RTP_Standard;
            RtpProfileGenerator prg = new RtpProfileGenerator(ph.HorizontalCalibrationFactor / 2, ph.TriggersPerFoot, 2, true);
            double feetPerSample = 1.0 / ph.TriggersPerFoot;
            // A value of -1 marks that no record has been read yet. The first record sets lastFeet
            // to its own distance, so the first Integrate call gets a step of zero.
            double lastFeet = -1;
            byte[] dataBuffer = new byte[10];
            double sampledFeet = 0;
            try
            {
                while (ms.Position < ms.Length)
                {
                    ms.Read(dataBuffer, 0, dataBuffer.Length);
                    double currentFeet = BitConverter.ToUInt32(dataBuffer, 0) / ph.HorizontalCalibrationFactor * 2;
                    double laserAElevationInch = BitConverter.ToUInt16(dataBuffer, 4) / ph.LaserScaleOneInch;
                    double laserBElevationInch = BitConverter.ToUInt16(dataBuffer, 6) / ph.LaserScaleOneInch;
                    double laserCElevationInch = BitConverter.ToUInt16(dataBuffer, 8) / ph.LaserScaleOneInch;
                    if (lastFeet < 0)
                    {
                        sampledFeet = 0;
                        lastFeet = currentFeet;
                    }
                    prg.Integrate(currentFeet - lastFeet, laserAElevationInch, laserBElevationInch, laserCElevationInch);

                    // sampledFeet counts up from zero, not from the first record's distance, and
                    // moves forward by one step per record at most. So each record emits no more
                    // than one sample. For example, with TriggersPerFoot 4 the step is 0.25 ft.
                    if ((currentFeet - sampledFeet) >= feetPerSample)
                    {
                        p.ElevationInch.Run.Add(prg.Sample());
                        sampledFeet += feetPerSample;
                    }
                    lastFeet = currentFeet;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Read RTP spatially encoded (RTP-3.2)
        /// </summary>
        internal static void ReadRtp2(MetadataHeader meta
            , ProfileHeader ph
            , ref RaltalinData ad
            , ref Profile p
            , ref MemoryStream ms)
        {
            RtpProfileGenerator prg = new RtpProfileGenerator(ph.HorizontalCalibrationFactor / 2, ph.TriggersPerFoot, 2, true);
            double feetPerSample = 1.0 / ph.TriggersPerFoot;
            double lastFeet = -1;
            // Records here are 13 bytes long, but only the first 10 are decoded. The read of the
            // whole buffer moves the stream past the rest.
            byte[] dataBuffer = new byte[13];
            double sampledFeet = 0;
            try
            {
                while (ms.Position < ms.Length)
                {
                    ms.Read(dataBuffer, 0, dataBuffer.Length);
                    double currentFeet = BitConverter.ToUInt32(dataBuffer, 0) / ph.HorizontalCalibrationFactor * 2;
                    double laserAElevationInch = BitConverter.ToUInt16(dataBuffer, 4) / ph.LaserScaleOneInch;
                    double laserBElevationInch = BitConverter.ToUInt16(dataBuffer, 6) / ph.LaserScaleOneInch;
                    double laserCElevationInch = BitConverter.ToUInt16(dataBuffer, 8) / ph.LaserScaleOneInch;
                    if (lastFeet < 0)
                    {
                        sampledFeet = 0;
                        lastFeet = currentFeet;
                    }
                    prg.Integrate(currentFeet - lastFeet, laserAElevationInch, laserBElevationInch, laserCElevationInch);

                    if ((currentFeet - sampledFeet) >= feetPerSample)
                    {
                        p.ElevationInch.Run.Add(prg.Sample());
                        sampledFeet += feetPerSample;
                    }
                    lastFeet = currentFeet;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Read RTP digitally encoded (RTP-4)
        /// </summary>
        internal static void ReadRtp3(MetadataHeader meta
            , ProfileHeader ph
            , ref RaltalinData ad
            , ref Profile p
            , ref MemoryStream ms)
        {
            p.Algorithm = ProfileAlgorithm.RTP_NetworkModule;
            // The divisor scales both the generator's calibration and the conversion from trigger
            // sequence to feet. Its default is 2, and a negative metadata value falls back to 2.
            double divisor = 2;
            // The divisor defaults to 2 and is overridden only by a parseable metadata value; a
            // failed TryParse leaves the default of 2.
            string rtp_digital_divisor = meta.GetParameter("RTP_DIGITAL_DIVISOR");
            if (!String.IsNullOrWhiteSpace(rtp_digital_divisor))
                if (!double.TryParse(rtp_digital_divisor, out divisor))
                    divisor = 2;
            if (divisor < 0)
                divisor = 2;
            RtpProfileGenerator prg = new RtpProfileGenerator(ph.HorizontalCalibrationFactor / divisor, ph.TriggersPerFoot, (int)divisor, false);
            double feetPerSample = 1.0 / ph.TriggersPerFoot;
            double lastFeet = -1;
            // This converts a packet's long trigger sequence to feet. For example, divisor 2 and
            // HorizontalCalibrationFactor 1000 turn sequence 5000 into 5000 * 0.002 = 10 ft.
            double correction = divisor / ph.HorizontalCalibrationFactor;
            byte[] dataBuffer = new byte[SpatialDomainPacketRTPg.FileLength];
            uint prc = 0;
            List<double> samples = new List<double>();
            double sampledFeet = 0;
            try
            {
                while (ms.Position < ms.Length)
                {

                    ms.Read(dataBuffer, 0, dataBuffer.Length);
                    SpatialDomainPacketRTPg packet = new SpatialDomainPacketRTPg(dataBuffer);
                    prc++;
                    double currentFeet = packet.LongTriggerSequence * correction;

                    if (lastFeet < 0)
                    {
                        sampledFeet = 0;
                        lastFeet = currentFeet;
                    }
                    // A packet with any laser error is not integrated and lastFeet is left
                    // unchanged. The next good packet then integrates across the whole gap since
                    // the last good one.
                    if (!packet.LaserAError && !packet.LaserBError && !packet.LaserCError)
                    {
                        prg.Integrate(currentFeet - lastFeet, packet.LaserAInch, packet.LaserBInch, packet.LaserCInch);
                        lastFeet = currentFeet;
                    }
                    else
                    {
                        Console.WriteLine();
                    }

                    if ((currentFeet - sampledFeet) >= feetPerSample)
                    {
                        samples.Add(prg.Sample());
                        sampledFeet += feetPerSample;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
            // The first buffered sample goes to Pre, the last to Post, and the ones in between to
            // Run. With a single sample, that same value goes to both Pre and Post and Run stays
            // empty.
            if (samples.Count > 0)
            {
                p.ElevationInch.Pre.Add(samples.First());
                for (int i = 1; i < samples.Count - 1; i++)
                {
                    p.ElevationInch.Run.Add(samples[i]);
                }
                p.ElevationInch.Post.Add(samples.Last());
            }
            p.ReverseFilterApplied = !prg.Filtered;
        }

        /// <summary>
        /// Read RTP time-encoded variant (RTP-6.#/4.5)
        /// </summary>
        /// <param name="hpf_m">When specified, applies a high pass filter: -1 (default) to disable; greater than zero specifies wavelength in meters</param>
        internal static void ReadRtpTimeOriginal(MetadataHeader meta
            , ProfileHeader ph
            , ref RaltalinData ad
            , ref Profile p
            , ref MemoryStream ms
            , double hpf_m = -1)
        {
            p.Algorithm = ProfileAlgorithm.RTP_ProfileEngine;
            // The integer cast truncates. For example, HorizontalCalibrationFactor 1000 and
            // TriggersPerFoot 3 give a divisor of 333, so feetPerSample is 333 / 1000 = 0.333 ft.
            double divisor = (int)(ph.HorizontalCalibrationFactor / ph.TriggersPerFoot);
            meta.GetParameter("RTP_DIGITAL_DIVISOR");

            IRtpProfileGenerator900 prg;
            // Recordings collected after a fixed cutoff use the 900_4a generator, and earlier ones
            // use 900_4. Both produce displacement in inches.
            if (ad.CollectedDateTime > new DateTime(2021, 9, 20))
                prg = new RtpProfileGenerator900_4a(RtpOutput.DisplacementIn);
            else
                prg = new RtpProfileGenerator900_4(RtpOutput.DisplacementIn);

            double feetPerSample = divisor / ph.HorizontalCalibrationFactor;
            byte[] dataBuffer = new byte[RtpNetModTimeDomain2.FileLength];
            uint prc = 0;
            double sampledFeet = 0;
            // This is a rolling history of recent packets that FixPacket uses to repair the
            // current packet. It is kept across loop passes.
            RtpNetModTimeDomain2.AR900 p1 = null, p2 = null, p3 = null;
            try
            {
                int prcAdded = 0;
                int prcValids = 0;
                p1 = null; p2 = null; p3 = null;
                Queue<RtpNetModTimeDomain2> buffer = new Queue<RtpNetModTimeDomain2>();
                while (ms.Position < ms.Length)
                {
                    ms.Read(dataBuffer, 0, dataBuffer.Length);
                    RtpNetModTimeDomain2 packet = new RtpNetModTimeDomain2(dataBuffer);
                    prcAdded++;

                    // Packets that are not valid are counted in prcAdded but are never queued,
                    // repaired or pushed.
                    if (!packet.IsValid)
                    { continue; }

                    RtpNetModTimeDomain2.FixPacket(packet, ref p1, ref p2, ref p3);
                    // prcValids counts every change of trigger sequence, including a decrease.
                    // That count later sets how many evenly spaced samples are taken.
                    bool newline = prc != packet.TriggerSequence;

                    buffer.Enqueue(packet);
                    if (newline)
                    {
                        prcValids++;
                    }
                    // The queue is flushed only when the trigger sequence rises. Every queued
                    // packet, including the current one, is pushed at the position of the previous
                    // trigger. A laser reading with an error is pushed as NaN.
                    if (newline && packet.TriggerSequence > prc)
                    {
                        while (buffer.Count > 0)
                        {
                            RtpNetModTimeDomain2 b = buffer.Dequeue();
                            double a, aa;
                            a = b.A.Error ? Double.NaN : b.A.Inch;
                            aa = b.B.Error ? Double.NaN : b.B.Inch;
                            prg.Push(Math.Round(sampledFeet, 4), a, aa, b.C.Error ? Double.NaN : b.C.Inch, b.SpeedMph);
                        }
                        prc = packet.TriggerSequence;
                        sampledFeet = prc * feetPerSample;
                    }
                }

                // Elevation is resampled at i * feetPerSample. Sample indexes below
                // BeginningTrigger go to Pre, those below EndingTrigger go to Run, and the rest go
                // to Post, in all four channels.
                for (int i = 0; i < prcValids; i++)
                {
                    double sampleFeet = i * feetPerSample;
                    prg.ElevationAt(sampleFeet
                        , out double elevationInch
                        , out double accelerometerG
                        , out double laserInch
                        , out double temperatureF
                    );
                    if (i < meta.BeginningTrigger)
                    {
                        p.ElevationInch.Pre.Add(elevationInch);
                        p.AccelerometerG.Pre.Add(accelerometerG);
                        p.LaserInch.Pre.Add(laserInch);
                        p.TemperatureF.Pre.Add((float)temperatureF);
                    }
                    else if (i < meta.EndingTrigger)
                    {
                        p.ElevationInch.Run.Add(elevationInch);
                        p.AccelerometerG.Run.Add(accelerometerG);
                        p.LaserInch.Run.Add(laserInch);
                        p.TemperatureF.Run.Add((float)temperatureF);
                    }
                    else
                    {
                        p.ElevationInch.Post.Add(elevationInch);
                        p.AccelerometerG.Post.Add(accelerometerG);
                        p.LaserInch.Post.Add(laserInch);
                        p.TemperatureF.Post.Add((float)temperatureF);
                    }
                }

                // A positive hpf_m is converted from meters to feet. Otherwise the cutoff passed
                // is 0.
                p.HighPassFilter(hpf_m > 0 ? hpf_m * Conversions.METERS_TO_FEET : 0);
                p.ReverseFilterApplied = true;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// A sliding window of three packets is kept, and the middle one, p2, gives the position
        /// and the laser values. At the start, empty slots are filled with the newest packet.
        /// </summary>
        private static void ReadRtpTime1(MetadataHeader meta
             , ProfileHeader ph
             , ref RaltalinData ad
             , ref Profile p
             , ref MemoryStream ms)
        {
            double divisor = 2;
            string rtp_digital_divisor = meta.GetParameter("RTP_DIGITAL_DIVISOR");
            if (!String.IsNullOrWhiteSpace(rtp_digital_divisor))
                double.TryParse(rtp_digital_divisor, out divisor);
            divisor = 1;
            RtpProfileGenerator prg = new RtpProfileGenerator(ph.HorizontalCalibrationFactor / divisor, ph.TriggersPerFoot, 2, false);
            // The integer truncation of HorizontalCalibrationFactor / TriggersPerFoot, divided
            // again by HorizontalCalibrationFactor, gives feet per trigger. For example, 1000 and
            // 3 give 0.333 ft.
            double feetPerSample = (int)(ph.HorizontalCalibrationFactor / ph.TriggersPerFoot);
            feetPerSample = feetPerSample / ph.HorizontalCalibrationFactor;
            double lastFeet = -1;
            byte[] dataBuffer = new byte[RtpNetModTimeDomain2.FileLength];
            uint prc = 0;
            double sampledFeet = 0;
            RtpNetModTimeDomain2 p1 = null, p2 = null, p3 = null;
            try
            {
                while (ms.Position < ms.Length)
                {
                    ms.Read(dataBuffer, 0, dataBuffer.Length);
                    p1 = p2;
                    p2 = p3;
                    p3 = new RtpNetModTimeDomain2(dataBuffer);
                    if (p1 == null) { p1 = p3; }
                    if (p2 == null) { p2 = p3; }
                    double currentFeet = p2.TriggerSequence * feetPerSample;
                    if (lastFeet < 0)
                    {
                        sampledFeet = 0;
                        lastFeet = currentFeet;
                    }

                    // The reading is integrated only when all three packets in the window are free
                    // of laser errors. Otherwise a laser alarm is recorded at the current
                    // distance.
                    if (!p1.LaserError && !p2.LaserError && !p3.LaserError)
                    {
                        prg.Integrate(currentFeet - lastFeet, p2.A.Inch, p2.B.Inch, p2.C.Inch);
                        lastFeet = currentFeet;
                    }
                    else
                    {
                        p.AddAlarm(ProfileAlarmSource.Laser, currentFeet);
                    }

                    if ((currentFeet - sampledFeet) >= feetPerSample)
                    {
                        // A step that does not match feetPerSample to four decimal places is
                        // logged to the console by its distance.
                        if (Math.Round(currentFeet - sampledFeet, 4) != Math.Round(feetPerSample, 4)) { Console.WriteLine(currentFeet); }
                        // prc counts emitted samples here, not trigger sequences, and it is
                        // compared against the metadata trigger bounds. In the run section, p2's
                        // A, B and C readings also go into the AccelerometerG, LaserInch and
                        // TemperatureF channels.
                        if (prc < meta.BeginningTrigger)
                        {
                            p.ElevationInch.Pre.Add(prg.Sample());
                        }
                        else if (prc < meta.EndingTrigger)
                        {
                            p.ElevationInch.Run.Add(prg.Sample());
                            p.AccelerometerG.Run.Add(p2.A.Inch);
                            p.LaserInch.Run.Add(p2.B.Inch);
                            p.TemperatureF.Run.Add((float)p2.C.Inch);
                        }
                        else
                        {
                            p.ElevationInch.Post.Add(prg.Sample());
                        }
                        prc++;
                        sampledFeet += feetPerSample;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
            p.ReverseFilterApplied = !prg.Filtered;
        }


    }
}

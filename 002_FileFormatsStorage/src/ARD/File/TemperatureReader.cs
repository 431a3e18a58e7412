/*
 * Reads a length-prefixed XML Temperature header and then fixed 16-byte packets, turning surface
 * and ambient readings into distance-indexed series in Fahrenheit, plus humidity. Each distance is
 * (trigger + rollovers × 65536 - BeginTrigger) / TriggersPerFoot, kept only within 500 ft before
 * the start and 500 ft past the run's end. The surface and ambient channels each skip their
 * packets until the trigger moves off the first value seen. Both channels share one rollover
 * count, raised by explicit rollover packets or by a surface wrap in version 1.0 files. The series
 * are sorted once all packets are read.
 */
using FileFormatsStorage.ADF;
using System;
using System.IO;
using System.Linq;
using FenveDor;
using Packets.DigitalNetworkModules;

using System.Xml.Serialization;
using System.Xml;

namespace FileFormatsStorage.ARD.File
{
    internal class TemperatureReader
    {
        /// <summary>
        /// TriggersPerFoot divides here, so 4 triggers per foot turns 400 triggers into 100 ft.
        /// </summary>
        internal static Temperature Read(MemoryStream ms, double TriggersPerFoot, double BeginTrigger, double EndTrigger)
        {
            // The 2-byte prefix, read with BitConverter byte order, gives the XML length, so the
            // header can be at most 65535 bytes.
            byte[] buffer = new byte[2];
            ms.Read(buffer, 0, 2);
            buffer = new byte[BitConverter.ToUInt16(buffer, 0)];
            ms.Read(buffer, 0, buffer.Length);
            // If deserialization fails, this default object is kept and the packets are still read
            // into it.
            Temperature temperature = new Temperature();
            try
            {
                using (MemoryStream outer_mem = new MemoryStream(buffer))
                {
                    outer_mem.Seek(0L, SeekOrigin.Begin);
                    XmlSerializer xmlSerializer = new XmlSerializer(typeof(Temperature));
                    // DTDs are ignored and no resolver is set, so the XML cannot pull in outside
                    // content.
                    using (XmlReader reader = XmlReader.Create(outer_mem, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
                    {
                        temperature = ((Temperature)xmlSerializer.Deserialize(reader));
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Profile > Deserialize - " + ex.Message);
            }
            // The same 16-byte buffer is reused for each packet; the first byte is the packet
            // type.
            buffer = new byte[16];
            int rolloverCount = 0;
            bool surfaceStarted = false;
            bool ambientStarted = false;
            bool surfaceFirstSeen = false;
            bool ambientFirstSeen = false;
            ushort firstSurfaceTrigger = 0;
            ushort firstAmbientTrigger = 0;
            ushort lastSurfaceTrigger = 0;
            // Example: BeginTrigger 100, EndTrigger 4100 and 4 triggers per foot give a window of
            // -500 to 1500 ft.
            double minDistance = -500.0;
            double maxDistance = (EndTrigger - BeginTrigger) / TriggersPerFoot + 500.0;
            while (ms.Position < ms.Length)
            {
                try
                {
                    ms.Read(buffer, 0, buffer.Length);
                    switch ((PsmPacketType)buffer[0])
                    {
                        case PsmPacketType.SurfaceTemperature:
                            {
                                PsmSurfaceTemperature psmSurfaceTemperature = new PsmSurfaceTemperature(buffer);
                                if (psmSurfaceTemperature.IsValid && psmSurfaceTemperature.Errors.NoErrors)
                                {
                                    // Only valid, error-free packets take part in this gate.
                                    // Packets with the first trigger are skipped, and the first
                                    // one with a different trigger starts the channel and is
                                    // itself stored.
                                    if (!surfaceStarted)
                                    {
                                        if (!surfaceFirstSeen)
                                        {
                                            surfaceFirstSeen = true;
                                            firstSurfaceTrigger = psmSurfaceTemperature.TriggerSequence;
                                        }
                                        if (psmSurfaceTemperature.TriggerSequence != firstSurfaceTrigger)
                                        {
                                            surfaceStarted = true;
                                        }
                                    }
                                    if (surfaceStarted)
                                    {
                                        // In version 1.0 files a wrap is inferred when the trigger
                                        // falls below 32768 right after exceeding it, for example
                                        // 65000 then 100.
                                        if (psmSurfaceTemperature.TriggerSequence < 32768 && lastSurfaceTrigger > 32768 && temperature.FileVersion.Contains("1.0"))
                                        {
                                            rolloverCount++;
                                        }
                                        // Example: trigger 500, no rollovers, BeginTrigger 100 and
                                        // 4 triggers per foot give 100 ft.
                                        double distance = (psmSurfaceTemperature.TriggerSequence + rolloverCount * 65536 - BeginTrigger) / TriggersPerFoot;
                                        if (distance >= minDistance && distance <= maxDistance)
                                        {
                                            temperature.AddSurfaceTemperature(distance, Temperature.CtoF(psmSurfaceTemperature.SurfaceTemperatureC), Temperature.CtoF(psmSurfaceTemperature.AmbientTemperatureC));
                                        }
                                        // Updated only after the channel starts, so wrap detection
                                        // compares consecutive started surface packets.
                                        lastSurfaceTrigger = psmSurfaceTemperature.TriggerSequence;
                                    }
                                }
                                break;
                            }
                        case PsmPacketType.AmbientTemperature:
                            {
                                PsmAmbientTemperature psmAmbientTemperature = new PsmAmbientTemperature(buffer);
                                // Unlike the surface gate, every ambient packet counts toward
                                // starting, whether or not it is valid.
                                if (!ambientStarted)
                                {
                                    if (!ambientFirstSeen)
                                    {
                                        ambientFirstSeen = true;
                                        firstAmbientTrigger = psmAmbientTemperature.TriggerSequence;
                                    }
                                    if (psmAmbientTemperature.TriggerSequence != firstAmbientTrigger)
                                    {
                                        ambientStarted = true;
                                    }
                                }
                                if (ambientStarted && psmAmbientTemperature.IsValid && psmAmbientTemperature.Errors.NoErrors)
                                {
                                    double distance = (psmAmbientTemperature.TriggerSequence + rolloverCount * 65536 - BeginTrigger) / TriggersPerFoot;
                                    if (distance >= minDistance && distance <= maxDistance)
                                    {
                                        // Temperature and humidity are stored together, at the
                                        // same distance and from the same packet.
                                        temperature.AddAmbientTemperature(distance, Temperature.CtoF(psmAmbientTemperature.AmbientTemperatureAvgC), Temperature.CtoF(psmAmbientTemperature.AmbientTemperature1C), Temperature.CtoF(psmAmbientTemperature.AmbientTemperature2C));
                                        temperature.AddHumidityPercent(distance, psmAmbientTemperature.HumidityAvgPercent, psmAmbientTemperature.Humidity1Percent, psmAmbientTemperature.Humidity2Percent);
                                    }
                                }
                                break;
                            }
                        // Dew packets and any type not listed are read and skipped.
                        case PsmPacketType.Dew:
                            break;
                        case PsmPacketType.Rollover:
                            // For this packet type, each packet counts as one rollover of the
                            // trigger counter and moves both surface and ambient distances ahead
                            // by 65536 triggers.
                            rolloverCount++;
                            break;
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex);
                }
            }
            // Sorting runs once after every packet is added, so packets may arrive in any order.
            temperature.SortAmbientTemperature();
            temperature.SortSurfaceTemperature();
            temperature.SortHumidityPercent();
            return temperature;
        }
    }
}

/*
 * Reads a binary GPS log: a 2-byte length read with BitConverter, a header of that many bytes,
 * then packets that each begin with a type byte. The first Read fills ad.GPS with valid packet-6
 * points and replaces ad.GpsDmiSamples with every DMI-extension packet. Each station is computed
 * from ad.BeginTrigger and ad.FeetPerTrigger. Bytes that match no known type are skipped one at a
 * time. The other two overloads return only the valid packet-6 records from a file or stream.
 */
using FenveDor;
using FileFormatsStorage.ARD.Header;
using Packets.DigitalNetworkModules;
using System;
using System.Collections.Generic;
using System.IO;

namespace FileFormatsStorage.ARD.File
{
    internal class GpsReader
    {
        internal static
        void Read(MemoryStream ms, ref RaltalinData ad, ValueOverrides vo = null)
        {
            #region Deserialize header
            byte[] b0 = new byte[2];
            ms.Read(b0, 0, 2);

            // The prefix gives the header length, so the packet data starts right after these
            // bytes.
            byte[] mh = new byte[BitConverter.ToUInt16(b0, 0)];
            ms.Read(mh, 0, mh.Length);

            GpsHeader gh = GpsHeader.Deserialize(mh);
            #endregion

            // A log holding only a header leaves ad.GPS and ad.GpsDmiSamples unchanged.
            if (ms.Length > ms.Position)
            {
                // Existing GPS points are added to rather than replaced when data is already
                // present.
                if (!ad.GPS.DataPresent)
                {
                    ad.GPS = new GPSPoints(ad.BeginTrigger, ad.EndTrigger);
                }

                // DMI samples from any earlier call are discarded.
                ad.GpsDmiSamples = new List<GpsDmiSample>();

                while (ms.Position < ms.Length)
                {
                    byte sync = (byte)ms.ReadByte();

                    switch (sync)
                    {
                        case ProGpsDmiExt.PacketNumber:
                            {
                                // The packet length counts the type byte already read, so one byte
                                // fewer is read here.
                                byte[] b = new byte[ProGpsDmiExt.Length - 1];
                                ms.Read(b, 0, b.Length);

                                ProGpsDmiExt ext = new ProGpsDmiExt(sync, b);
                                // StationFt is feet from BeginTrigger; trigger 1200 with
                                // BeginTrigger 1000 and 0.25 ft per trigger gives 50 ft.
                                GpsDmiSample sample = new GpsDmiSample()
                                {
                                    OutputSpeedKph = ext.OutputSpeed,
                                    GpsSpeedKph = ext.GpsSpeed,
                                    Obd2SpeedKph = ext.Obd2Speed,
                                    CalibrationScale = ext.CalibrationScale,
                                    GpsQuality = ext.GpsQuality,
                                    MillimetersPerQuadEdge = ext.QuadEdgesMillimeters,
                                    Trigger = ext.Trigger,
                                    StationFt = (ext.Trigger - ad.BeginTrigger) * ad.FeetPerTrigger,
                                    OBD2State = ext.OBD2State
                                };
                                ad.GpsDmiSamples.Add(sample);
                                break;
                            }


                        case GpsPacket6.PacketNumber:
                            {
                                byte[] b = new byte[GpsPacket6.Length - 1];
                                ms.Read(b, 0, b.Length);

                                GpsPacket6 gpsP = new GpsPacket6(sync, b, -1);
                                if (gpsP.IsValid)
                                {
                                    // Packets that fail validation are dropped.
                                    ad.GPS.AddPoint(gpsP.ToGPSPoint(ad.BeginTrigger, ad.FeetPerTrigger));
                                }
                                break;
                            }
                        default:

                            // An unknown byte is printed and the loop moves on by one byte until
                            // it finds a known type.
                            Console.WriteLine((int)sync);
                            break;
                    }
                }
            }
        }

        internal static
        void Read(string path, out GpsPacket6[] p)
        {
            // The stream opened here is disposed once reading completes.
            using (StreamReader sr = new StreamReader(path))
            {
                // Passes the file's underlying stream to the stream overload.
                Read(sr.BaseStream, out p);
            }
        }

        internal static
        void Read(Stream s, out GpsPacket6[] p)
        {
            // This empty array is what callers get if anything below throws.
            p = new GpsPacket6[0]; ;

            try
            {
                #region Deserialize file header
                byte[] b0 = new byte[2];
                s.Read(b0, 0, 2);

                byte[] mh = new byte[BitConverter.ToUInt16(b0, 0)];
                s.Read(mh, 0, mh.Length);

                GpsHeader gh = GpsHeader.Deserialize(mh);
                #endregion

                List<GpsPacket6> plist = new List<GpsPacket6>();
                if (s.Length > s.Position)
                {
                    while (s.Position < s.Length)
                    {
                        byte sync = (byte)s.ReadByte();
                        // Any other byte is skipped one at a time, including bytes of packet types
                        // this overload does not read.
                        if (sync == GpsPacket6.PacketNumber)
                        {
                            #region Packet 6
                            byte[] pa = new byte[GpsPacket6.Length - 1];

                            s.Read(pa, 0, pa.Length);

                            GpsPacket6 gpP = new GpsPacket6(sync, pa, -1);
                            if (gpP.IsValid)
                            {
                                plist.Add(gpP);
                            }
                            #endregion
                        }
                    }
                }

                // Assigned only after the whole stream is read; an exception leaves p empty even
                // if packets were already collected.
                p = plist.ToArray();
            }
            catch (Exception)
            {
            }
        }
    }
}

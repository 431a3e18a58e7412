/*
 * Reads GPS position, course and trigger sequence, and in the extended reader also width and
 * height, from the metadata property items of an image. Both readers walk PropertyItems once and
 * switch on each item's id. The sign flags set by the reference items are applied when the
 * matching coordinate item is reached, so they only take effect if their item comes first.
 * ReadCoordinatesFromFile opens a file, hands it to ReadCoordinatesFromImage and disposes it.
 * ReadExtendedCoordinatesFromImage repeats the same parsing on a path and retries once on failure.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;


namespace FenveDor.Utility
{
    public class ImageTools
    {

        public static GPSPoint ReadCoordinatesFromFile(string path, bool isEnglish, string model)
        {
            // The image is disposed as soon as the read finishes, which releases the file before
            // the GPSPoint is returned.
            using (Image I = Image.FromFile(path))
            {
                return ImageTools.ReadCoordinatesFromImage(I, isEnglish, model);
            }
        }

        public static GPSPoint ReadCoordinatesFromImage(Image Pic, bool isEnglish, string model)
        {
            GPSPoint toReturn = new GPSPoint();

            try
            {
                // Indexing the first item throws when the image has no properties, which sends
                // control to the catch and returns the point with its defaults.
                PropertyItem firstitem = Pic.PropertyItems[0];
                bool north = false;
                bool east = false;

                foreach (PropertyItem propItem in Pic.PropertyItems)
                {

                    switch (propItem.Id)
                    {
                        case 0x0001:
                            // Sets the latitude sign from the first byte; any value other than 'N'
                            // means negative.
                            north = propItem.Value[0] == 'N';
                            break;

                        case 0x0002:
                            // Each component is a 32-bit numerator word followed by a 32-bit
                            // denominator word, so Value needs at least 24 bytes or BitConverter
                            // throws into the catch.
                            UInt32 degreesNume = BitConverter.ToUInt32(propItem.Value, 0);
                            UInt32 degreesDeno = BitConverter.ToUInt32(propItem.Value, 4);
                            UInt32 minuteNume = BitConverter.ToUInt32(propItem.Value, 8);
                            UInt32 minuteDeno = BitConverter.ToUInt32(propItem.Value, 12);
                            UInt32 secondNume = BitConverter.ToUInt32(propItem.Value, 16);
                            UInt32 secondDeno = BitConverter.ToUInt32(propItem.Value, 20);
                            // Degrees times 100, plus minutes, plus seconds over 60: 45/1, 30/1
                            // and 36/1 give 4500 + 30 + 0.6 = 4530.6, negated unless north was set
                            // by an earlier item.
                            toReturn.LatitudeDDM = (north ? 1 : -1) * ((((double)degreesNume / (double)degreesDeno) * 100) + (((double)minuteNume / (double)minuteDeno)) + ((((double)secondNume / (double)secondDeno)) / 60));
                            break;

                        case 0x0003:
                            east = propItem.Value[0] == 'E';
                            break;

                        case 0x0004:
                            UInt32 degreesNume1 = BitConverter.ToUInt32(propItem.Value, 0);
                            UInt32 degreesDeno1 = BitConverter.ToUInt32(propItem.Value, 4);
                            UInt32 minuteNume1 = BitConverter.ToUInt32(propItem.Value, 8);
                            UInt32 minuteDeno1 = BitConverter.ToUInt32(propItem.Value, 12);
                            UInt32 secondNume1 = BitConverter.ToUInt32(propItem.Value, 16);
                            UInt32 secondDeno1 = BitConverter.ToUInt32(propItem.Value, 20);
                            // Same degrees-times-100 layout as latitude, signed by the east flag.
                            toReturn.LongitudeDDM = (east ? 1 : -1) * (((double)degreesNume1 / (double)degreesDeno1) * 100 + ((double)minuteNume1 / (double)minuteDeno1) + (((double)secondNume1 / (double)secondDeno1)) / 60);
                            break;

                        case 0x18:
                            UInt32 n = BitConverter.ToUInt32(propItem.Value, 0);
                            UInt32 d = BitConverter.ToUInt32(propItem.Value, 4);
                            // A single ratio; a zero denominator gives infinity or NaN in double
                            // arithmetic, not an exception.
                            toReturn.CourseOverGroundDegrees = (float)((double)n / d);
                            break;

                        // Image trigger sequence
                        case 0x9276:
                            // Reads eight bytes and keeps only the low 32 bits, because the cast
                            // to uint is unchecked by default.
                            toReturn.TriggerSequence = (uint)BitConverter.ToUInt64(propItem.Value, 0);
                            break;

                        default:
                            break;
                    }

                }
            }
            catch (Exception ex)
            {
                // Any failure is logged, and fields parsed before the failure are kept in the
                // returned point.
                RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(), ex.Source, ex.Message);
            }
            return toReturn;
        }

        public static void ReadExtendedCoordinatesFromImage(string path, out GPSPoint pointCenter, out double widthMeters, out double heightMeters)
        {
            // Outputs get defaults first, so they are defined however the loop ends.
            pointCenter = new GPSPoint();
            widthMeters = 0;
            heightMeters = 0;
            bool hadToTryAgain = false;
            // Runs at most twice: success breaks out, the first exception sets hadToTryAgain and
            // loops again, and the second one gives up.
            while (true)
            {
                try
                {
                    using (Image I = Image.FromFile(path))
                    {
                        PropertyItem firstitem = I.PropertyItems[0];
                        bool north = false;
                        bool east = false;

                        foreach (PropertyItem propItem in I.PropertyItems)
                        {

                            switch (propItem.Id)
                            {
                                case 0x0001:
                                    north = propItem.Value[0] == 'N';
                                    break;

                                case 0x0002:
                                    UInt32 degreesNume = BitConverter.ToUInt32(propItem.Value, 0);
                                    UInt32 degreesDeno = BitConverter.ToUInt32(propItem.Value, 4);
                                    UInt32 minuteNume = BitConverter.ToUInt32(propItem.Value, 8);
                                    UInt32 minuteDeno = BitConverter.ToUInt32(propItem.Value, 12);
                                    UInt32 secondNume = BitConverter.ToUInt32(propItem.Value, 16);
                                    UInt32 secondDeno = BitConverter.ToUInt32(propItem.Value, 20);
                                    pointCenter.LatitudeDDM = (north ? 1 : -1) * ((((double)degreesNume / (double)degreesDeno) * 100) + (((double)minuteNume / (double)minuteDeno)) + ((((double)secondNume / (double)secondDeno)) / 60));
                                    break;

                                case 0x0003:
                                    east = propItem.Value[0] == 'E';
                                    break;

                                case 0x0004:
                                    UInt32 degreesNume1 = BitConverter.ToUInt32(propItem.Value, 0);
                                    UInt32 degreesDeno1 = BitConverter.ToUInt32(propItem.Value, 4);
                                    UInt32 minuteNume1 = BitConverter.ToUInt32(propItem.Value, 8);
                                    UInt32 minuteDeno1 = BitConverter.ToUInt32(propItem.Value, 12);
                                    UInt32 secondNume1 = BitConverter.ToUInt32(propItem.Value, 16);
                                    UInt32 secondDeno1 = BitConverter.ToUInt32(propItem.Value, 20);
                                    pointCenter.LongitudeDDM = (east ? 1 : -1) * (((double)degreesNume1 / (double)degreesDeno1) * 100 + ((double)minuteNume1 / (double)minuteDeno1) + (((double)secondNume1 / (double)secondDeno1)) / 60);
                                    break;

                                case 0x18:
                                    UInt32 n = BitConverter.ToUInt32(propItem.Value, 0);
                                    UInt32 d = BitConverter.ToUInt32(propItem.Value, 4);
                                    pointCenter.CourseOverGroundDegrees = (float)((double)n / d);
                                    break;

                                // Image trigger sequence
                                case 0x9276:
                                    pointCenter.TriggerSequence = (uint)BitConverter.ToUInt64(propItem.Value, 0);
                                    break;

                                case 0x11E:
                                    UInt32 n1 = BitConverter.ToUInt32(propItem.Value, 0);
                                    UInt32 d1 = BitConverter.ToUInt32(propItem.Value, 4);
                                    // Width and height are each a single
                                    // numerator-over-denominator ratio.
                                    widthMeters = (double)n1 / d1;
                                    break;

                                case 0x11F:
                                    UInt32 n2 = BitConverter.ToUInt32(propItem.Value, 0);
                                    UInt32 d2 = BitConverter.ToUInt32(propItem.Value, 4);
                                    heightMeters = (double)n2 / d2;
                                    break;

                                default:
                                    break;
                            }

                        }
                    }
                    break;
                }
                catch (Exception ex)
                {
                    RaltalinProGlobal.Write(new System.Diagnostics.StackTrace(), ex.Source, ex.Message);
                    if (!hadToTryAgain)
                    {
                        hadToTryAgain = true;
                        // The retry reparses from scratch and overwrites any values the failed
                        // pass had set.
                        continue;
                    }
                    break;
                }
            }
        }



    }
}

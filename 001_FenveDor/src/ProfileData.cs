/*
 * Holds survey photos grouped by camera direction, channel samples split into pre-run, run and
 * post-run lists, and station equations that turn distances into station labels. Photos keeps a
 * dictionary from direction label to photo list; Add fills it, Extract writes archive photos into
 * per-direction folders while reporting progress, and the distance lookups search each list on the
 * assumption that it is in ascending distance order. GetClosestImage gathers one match per
 * direction and stitches them side by side through CombineImages. ProfileChannel<T> joins its
 * three lists for Full and Count and cuts or pads the outer lists to a fixed sample count.
 * StationEquation stores an offset in feet plus a reference number, parses and prints the
 * "@dist->ref|units|dir" form, and formats stations through UnitConverter.
 */
using FenveDor.Photo;
using FenveDor.Utility;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using UnitsLib;

namespace FenveDor
{

    /// <summary>
    /// Photo store for one profile; the dictionary key is the camera direction, and each list keeps
    /// the order in which Add was called.
    /// </summary>
    [Serializable]
    public class Photos
    {
        /// <summary>
        /// Dictionary of List of Images identified by the Camera Direction.
        /// </summary>
        public Dictionary<string, List<IPhoto>> Images { get; private set; } = new Dictionary<string, List<IPhoto>>();
        public ImageStation[] Values { get; set; } = new ImageStation[0];
        /// <summary>
        /// Calls Close on every photo in every direction list; OpenAll is the matching call that
        /// reopens them.
        /// </summary>
        public void CloseAll()
        {
            foreach (List<IPhoto> photoList in Images.Values)
            {
                foreach (IPhoto photo in photoList)
                {
                    photo.Close();
                }
            }
        }
        public void OpenAll()
        {
            foreach (List<IPhoto> photoList in Images.Values)
            {
                foreach (IPhoto photo in photoList)
                {
                    photo.Open();
                }
            }
        }
        /// <summary>
        /// Returns true if the profile has any photos associated with it.
        /// </summary>
        public bool HasPhotos { get { return Images.Keys.Count > 0; } }

        /// <summary>
        /// Loads the images from the MFL into the Jpeg file directory
        /// </summary>
        /// <param name="dir"></param>
        public void Extract(string dir, CancellationToken token, IProgress<double> progress)
        {
            // Any exception is caught and handed to RaltalinProGlobal.Write with its source and
            // message, so the caller sees no failure and progress may stop short of 1.0.
            try
            {
                // With no direction keys nothing is created, asked or reported.
                if (HasPhotos)
                {
                    DirectoryInfo di = new DirectoryInfo(dir);
                    if (!di.Exists)
                    {
                        di.Create();
                    }
                    // The question is asked at most once per call; the first answer then applies
                    // to every later direction folder that already exists.
                    DialogResult? deleteAnswer = null;
                    foreach (string direction in Images.Keys)
                    {
                        // Blank direction keys get no subfolder; their photos land directly in
                        // dir, matching the file name built below.
                        if (!string.IsNullOrWhiteSpace(direction))
                        {
                            DirectoryInfo subdi = new DirectoryInfo(string.Format("{0}\\{1}", di.FullName, direction));
                            if (!subdi.Exists)
                            {
                                subdi.Create();
                            }
                            else
                            {
                                if (deleteAnswer == null)
                                {
                                    //Photos already exist. Should these older photos be overwritten?
                                    deleteAnswer = MessageBox.Show("Do you want to delete existing photos before exporting new files?", "Photos Already Exist", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                                }
                                // Yes deletes the folder's *.jpg files, No falls through and keeps
                                // them, and Cancel returns before any photo is written and without
                                // any progress report.
                                switch (deleteAnswer)
                                {
                                    case DialogResult.Yes:
                                        foreach (FileInfo f in subdi.GetFiles("*.jpg"))
                                        {
                                            f.Delete();
                                        }
                                        break;
                                    case DialogResult.Cancel:
                                        return;
                                }
                            }
                        }

                    }
                    // i counts finished direction lists out of ti, and c counts photos done in the
                    // current list out of tc.
                    int i = 0;
                    int ti = Images.Values.Count;
                    double prev_percent_comp = 0;
                    foreach (List<IPhoto> pl in Images.Values)
                    {
                        int c = 0;
                        int tc = pl.Count;
                        foreach (IPhoto photo in pl)
                        {
                            // Photos that are not ArchivePhoto are not written but still count
                            // toward progress.
                            if (photo is ArchivePhoto)
                            {
                                // The path is dir\direction\Name, or dir\Name when the photo's own
                                // CameraDirection is blank; the photo's direction is used here,
                                // not the dictionary key.
                                string fname = string.Format("{0}\\{1}{2}", dir, string.IsNullOrWhiteSpace(photo.CameraDirection) ? "" : string.Format("{0}\\", photo.CameraDirection), (photo as ArchivePhoto).Name);
                                // A failed save ends only the current direction list, skipping
                                // this photo's progress and cancellation check; the outer loop
                                // then moves to the next list.
                                if (!(photo as ArchivePhoto).SaveFile(fname)) break;
                            }
                            c++;
                            // Example: ti=2, second list (i=1), c=5 of tc=10 gives 1/2 + 5/10/2 =
                            // 0.75; rounding to two places means a report is sent only when the
                            // hundredths value changes.
                            double percent_comp = Math.Round((double)i / ti + ((double)c / tc / (ti)),2);
                            if (percent_comp != prev_percent_comp)
                            {
                                progress?.Report(percent_comp);
                                prev_percent_comp = percent_comp;
                            }
                            // Cancellation is checked after each photo, and returning here skips
                            // the final 1.0 report.
                            if (token.IsCancellationRequested) return;
                        }
                        i++;
                    }
                    progress?.Report(1.0);
                }
            }
            catch(Exception e)
            {
                RaltalinProGlobal.Write(e.Source, e.Message);
            }
        }
        /// <summary>
        /// The list for a label is created on first use; duplicate photos are allowed, and the
        /// lookups below rely on callers adding photos in ascending distance order.
        /// </summary>
        public void Add(string Label, IPhoto Photo)
        {
            if (!Images.ContainsKey(Label))
            {
                Images.Add(Label, new List<IPhoto>());
            }
            Images[Label].Add(Photo);
        }
        /// <summary>
        /// Returns the image in the Mfl that is closest to the given distance.
        /// </summary>
        /// <param name="DistanceFromStart"></param>
        /// <param name="image"></param>
        /// <param name="distance"></param>
        /// <returns></returns>
        public bool GetClosestImage(double DistanceFromStart, out Image image, out double distance)
        {
            // retVal turns true if any direction list yields a match; distance is overwritten by
            // each match, so it ends as the last matching list's distance.
            bool retVal = false;
            distance = double.NaN;
            List<Image> TempImages = new List<Image>();
            foreach (List<IPhoto> photoList in Images.Values)
            {
                // Lists with zero or one photo are skipped entirely.
                if (photoList.Count > 1)
                {
                    double d0 = photoList[0].Distance;
                    double d1 = photoList[photoList.Count - 1].Distance;
                    // Targets before the first photo clamp to the first one, and targets past the
                    // last clamp to the last one.
                    if (DistanceFromStart <= photoList[0].Distance)
                    {
                        retVal = true;
                        distance = photoList[0].Distance;
                        TempImages.Add(photoList[0].Image);
                    }
                    else if (DistanceFromStart >= photoList[photoList.Count - 1].Distance)
                    {
                        retVal = true;
                        distance = photoList[photoList.Count - 1].Distance;
                        TempImages.Add(photoList[photoList.Count - 1].Image);
                    }
                    else
                    {
                        // The index is guessed by linear interpolation and then searched in a
                        // window of at most 100 indices. Example: d0=0, d1=1000, 201 photos,
                        // target 500 gives spanFraction 0.5, guessIndex 100 and i from 50 to 149.
                        double tdist = d1 - d0;
                        double spanFraction = (DistanceFromStart - d0) / tdist;
                        int guessIndex = (int)(photoList.Count * spanFraction);
                        // Starting at 1 keeps i - 1 a valid index, and the upper bound is capped
                        // at Count.
                        int s = Math.Max(1, guessIndex - 50);
                        int e = Math.Min(photoList.Count, guessIndex + 50);
                        for (int i = s; i < e; i++)
                        {
                            // Picks the first photo at or just past the target; if the true
                            // position lies outside the window, this list adds nothing.
                            if ((photoList[i - 1].Distance < DistanceFromStart) && (DistanceFromStart <= photoList[i].Distance))
                            {
                                retVal = true;
                                distance = photoList[i].Distance;
                                TempImages.Add(photoList[i].Image);
                                break;
                            }
                        }
                    }
                }
            }

            // With no match CombineImages returns null and distance stays NaN; otherwise the
            // stitched image is tagged with the boxed distance.
            image = CombineImages(TempImages, distance);

            return retVal;
        }

        /// <summary>
        /// Scans from the end for the last photo strictly below the target and returns from the
        /// first direction list that has one, so later lists are not consulted.
        /// </summary>
        public bool GetDistanceLeft(double DistanceFromStart, out double distance)
        {
            foreach (List<IPhoto> photoList in Images.Values)
            {
                for (int i = photoList.Count - 1; i >= 0; i--)
                {
                    if (photoList[i].Distance < DistanceFromStart)
                    {
                        distance = photoList[i].Distance;
                        return true;
                    }
                }
            }
            distance = double.NaN;
            return false;
        }
        /// <summary>
        /// Mirror of GetDistanceLeft: the first photo strictly beyond the target, taken from the
        /// first direction list that has one.
        /// </summary>
        public bool GetDistanceRight(double DistanceFromStart, out double distance)
        {
            foreach (List<IPhoto> photoList in Images.Values)
            {
                for (int i = 0; i < photoList.Count; i++)
                {
                    if (photoList[i].Distance > DistanceFromStart)
                    {
                        distance = photoList[i].Distance;
                        return true;
                    }
                }
            }
            distance = double.NaN;
            return false;
        }
        /// <summary>
        /// Combines a list of images side by side into a single rectangularized Bitmap output
        /// tagged with the given object.
        /// </summary>
        /// <param name="OriginalImages">Input OriginalImages</param>
        /// <returns>Returns a rectangularized Bitmap</returns>
        public static Image CombineImages(List<Image> OriginalImages, object tag)
        {
            // The output width is the sum of the widths and its height is the tallest height; an
            // empty list returns null.
            Image combinedImage = null;
            if (OriginalImages.Count > 0)
            {
                try
                {
                    int totalWidth = 0;
                    int maxHeight = 0;
                    foreach (Image img in OriginalImages)
                    {
                        totalWidth += img.Width;
                        maxHeight = img.Height > maxHeight ? img.Height : maxHeight;
                    }
                    combinedImage = new Bitmap(totalWidth, maxHeight);
                    using (Graphics g = Graphics.FromImage(combinedImage))
                    {
                        // Images are drawn top-aligned from left to right, so shorter images leave
                        // black below them.
                        g.Clear(Color.Black);
                        int offset = 0;
                        foreach (Image img in OriginalImages)
                        {
                            g.DrawImage(img, new Rectangle(offset, 0, img.Width, img.Height));
                            offset += img.Width;
                        }
                    }
                    combinedImage.Tag = tag;
                    return combinedImage;
                }
                catch (Exception ex)
                {
                    // The partly built bitmap is disposed before the exception propagates, so the
                    // caller never receives a half-built image.
                    if (combinedImage != null) combinedImage.Dispose();
                    throw ex;
                }
            }
            return null;
        }
    }
    /// <summary>
    /// Class for storing channel data for the profile
    /// </summary>
    /// Versions: 
    /// 1.0 Initial Save
    /// 2.0 Removed LengthUnits as index 0 of the StationEquation BindingList
    /// 2.2 Removed the JpegLine Save unit
    /// 2.3 Added Post Run list of indices
    /// 2.4 Moved Log Channel from GeometricProperties to Global Properties Channel
    /// 2.5 Added Settings
    /// 3.0 Added JpegLine with new save infrastructure. JpegLines for all odd Jpeg Locations along the survey
    /// 3.1 Folded JpgLines into GeometricGlobalPropeties, similar to Log Channel
    /// 3.2 Discontinued use of JpegLines due to lack of trimming access.  
    /// 3.3 Changes JpegIndices to type STRING to store entire Photo information, not just location and name.
    /// 4.0 Changed all channels to include PreRun, Run, and PostRun lists, consistent with Raltalin Channel data.
    [Serializable]
    public class ProfileChannel<T>
    {

        /// <summary>
        /// Public fields that Clone and Reverse replace with new lists, so references to the old
        /// lists held elsewhere stop tracking the channel.
        /// </summary>
        public List<T> Pre = new List<T>();
        public List<T> Run = new List<T>();
        public List<T> Post = new List<T>();
        /// <summary>
        /// Builds a new array on each get, in the order Pre, Run, Post.
        /// </summary>
        public T[] Full 
        {
            get
            {
                List<T> full = new List<T>();
                full.AddRange(Pre);
                full.AddRange(Run);
                full.AddRange(Post);
                return full.ToArray();
            }
        }
        /// <summary>
        /// Read-only property to return full count
        /// </summary>
        public uint Count
        {
            get
            {
                return (uint)(Pre.Count + Run.Count + Post.Count);
            }
        }
        /// <summary>
        /// The lists are new, but for a reference-type T the elements are the same objects.
        /// </summary>
        public ProfileChannel<T> Clone()
        {
            return new ProfileChannel<T>
            {
                Pre = new List<T>(Pre),
                Run = new List<T>(Run),
                Post = new List<T>(Post),
            };
        }
        public T[] PreTrimmed(bool PadPrePostRun, double PrePostRunFt, double SampleSpacing)
        {
            // m is the number of samples that cover PrePostRunFt, truncated; example: 50 ft at 2
            // ft spacing gives 25.
            int m = (int)(PrePostRunFt/ SampleSpacing);
            T[] trimmed = new T[0];
            // Keeps the last m samples, the ones next to the run; example: with 30 samples and
            // m=25, copying starts at index 5.
            if (Pre.Count > m)
            {
                trimmed = new T[m];
                Pre.CopyTo(Pre.Count - m, trimmed, 0, m);
            }
            else if (PadPrePostRun)
            {
                // Pads to m with Pre right-aligned and the front filled with Pre[0]; example: m=25
                // and 10 samples fills index 15 to 24 from Pre and 0 to 14 with Pre[0].
                if (Pre.Count > 0)
                {
                    trimmed = new T[m];
                    Pre.CopyTo(0, trimmed, m - Pre.Count, Pre.Count);
                    T val = Pre[0];
                    for (int i = m - Pre.Count - 1; i >= 0; i--)
                    {
                        trimmed[i] = val;
                    }
                }
                else
                {
                    // With no pre-run samples, all m slots take Run[0]; with Run also empty, the
                    // result stays empty.
                    if (Run.Count > 0)
                    {
                        trimmed = new T[m];
                        for (int i = 0; i < trimmed.Length; i++)
                        {
                            trimmed[i] = Run[0];
                        }
                    }
                }
            }
            else
            {
                // Without padding the whole list is returned, which here holds at most m samples.
                trimmed = Pre.ToArray();
            }
            return trimmed;
        }
        public T[] PostTrimmed(bool PadPrePostRun, double PrePostRunFt, double SampleSpacing)
        {            
            // Same m as PreTrimmed, but Post keeps its first m samples, the ones next to the run.
            int m = (int)(PrePostRunFt/ SampleSpacing);
            T[] trimmed = new T[0];
            if (Post.Count > m)
            {
                trimmed = new T[m];
                Post.CopyTo(0, trimmed, 0, m);
            }
            else if (PadPrePostRun)
            {
                // Pads to m with Post left-aligned and the tail filled with its last value;
                // example: m=25 and 10 samples fills index 10 to 24 with Post[9].
                if (Post.Count > 0)
                {
                    trimmed = new T[m];
                    Post.CopyTo(0, trimmed, 0, Post.Count);
                    T val = Post[Post.Count - 1];
                    for (int i = Post.Count; i < trimmed.Length; i++)
                    {
                        trimmed[i] = val;
                    }
                }
                else
                {
                    // With no post-run samples, all m slots take the last run sample; with Run
                    // also empty, the result stays empty.
                    if (Run.Count > 0)
                    {
                        T val = Run[Run.Count - 1];
                        trimmed = new T[m];
                        for (int i = 0; i < trimmed.Length; i++)
                        {
                            trimmed[i] = val ;
                        }
                    }
                }
            }
            else
            {
                trimmed = Post.ToArray();
            }
            return trimmed;
        }
        /// <summary>
        /// Reverses the channel end to end: the old Post, reversed, becomes Pre, the old Pre,
        /// reversed, becomes Post, and Run is reversed in place.
        /// </summary>
        internal void Reverse()
        {
            // Pre is copied before being reassigned so its samples are not lost.
            T[] orig = Pre.ToArray();
            Pre = new List<T>(Post.ToArray());
            Post = new List<T>(orig);
            Pre.Reverse();
            Run.Reverse();
            Post.Reverse();
        }
    }
    /// <summary>
    /// Ties a distance from zero in feet to a station reference number, in given units, increasing
    /// in a given direction.
    /// </summary>
    [Serializable]
    public class StationEquation
    {
        /// <summary>
        /// Distance from Zero in Feet
        /// </summary>
        public double DistanceZeroFeet { get; set; }
        /// <summary>
        /// The number of the station at the reference distance.
        /// </summary>
        public double ReferenceNumber { get; set; }
        /// <summary>
        /// The units that the station is given in.  Can be stations, feet, or meters.
        /// </summary>
        public LengthUnits ReferenceUnits { get; set; }
        /// <summary>
        /// The direction that the stations increase relative to the distance from zero.
        /// </summary>
        public CollectionDirection ReferenceDirection { get; set; }
        public StationEquation(double feetFromZero, double reference, LengthUnits unit, CollectionDirection direction)
        {
            DistanceZeroFeet = feetFromZero;
            ReferenceNumber = reference;
            ReferenceUnits = unit;
            ReferenceDirection = direction;
        }
        /// <summary>
        /// Feet map to English, meters to Metric, THOU to MileMarker, and every other unit to plain
        /// Distance.
        /// </summary>
        public StationUnits ReferenceStationUnits
        {
            get
            {
                switch (ReferenceUnits)
                {
                    case LengthUnits.Feet:
                    case LengthUnits.USFeet:
                        return StationUnits.English;
                    case LengthUnits.Meters:
                    case LengthUnits.MetersFraction:
                        return StationUnits.Metric;
                    case LengthUnits.THOU:
                        return StationUnits.MileMarker;
                    default:
                        return StationUnits.Distance;
                }
            }
        }
        /// <summary>
        /// se is always assigned, with defaults in any field that failed to parse.
        /// </summary>
        public static bool TryParse(string eq, out StationEquation se)
        {
            bool OK = true;
            double dz = 0;
            double rn = 0;
            LengthUnits ru = LengthUnits.Feet;
            CollectionDirection rd = CollectionDirection.Positive;
            // Empty pieces are dropped, so "@12.5->1000|Feet|Positive" splits into "12.5" and
            // "1000|Feet|Positive"; any other piece count fails.
            string[] splitter = eq.Split(new string[] { "@", "->" }, StringSplitOptions.RemoveEmptyEntries);
            if (splitter.Length == 2)
            {
                string sz = splitter[0];
                string s2 = splitter[1];
                OK &= double.TryParse(sz, out dz);
                string[] s2splitter = s2.Split('|');
                // If the right side does not split into exactly three parts, the reference fields
                // keep their defaults and OK is not cleared by this step.
                if (s2splitter.Length == 3)
                {
                    OK &= double.TryParse(s2splitter[0], out rn);
                    OK &= Enum.TryParse(s2splitter[1], out ru);
                    OK &= Enum.TryParse(s2splitter[2], out rd);
                }
            }
            else
            {
                OK = false;
            }
            se = new StationEquation(dz, rn, ru, rd);
            return OK;
        }
        public string Equation
        {
            get
            {
                // The distance is written with two decimals and the culture's group separator, in
                // the same form TryParse reads back.
                return string.Format("@{0:N2}->{1}|{2}|{3}", DistanceFromZero(LengthUnits.Feet),ReferenceNumber, ReferenceUnits, ReferenceDirection);
            }
        }
        /// <summary>
        /// Formats the station to its reference (unchanged) units.
        /// </summary>
        /// <returns></returns>
        public string ReferenceString()
        {
            return ReferenceString(ReferenceUnits);
        }
        /// <summary>
        /// Formats the station to its reference (unchanged) station units.
        /// </summary>
        /// <returns></returns>
        public string ReferenceString(LengthUnits OutputUnits, int Decimals = -1)
        {
            StationUnits outputUnits = StationUnits.Distance;
            // Units not listed keep Distance.
            switch (OutputUnits)
            {
                case LengthUnits.Feet:
                case LengthUnits.USFeet:
                    outputUnits = StationUnits.English;
                    break;            
                case LengthUnits.Meters:
                case LengthUnits.MetersFraction:
                    outputUnits = StationUnits.Metric;
                    break;
                case LengthUnits.THOU:
                    outputUnits = StationUnits.MileMarker;
                    break;

            }
            return ReferenceString(outputUnits, Decimals);
        }
        public string ReferenceString(StationUnits OutputUnits, int Decimals = -1)
        {
            string formatted_value = "";
            switch (OutputUnits)
            {
                case StationUnits.English:
                    //default method 00+00:
                    double sr = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.Feet);
                    // Example: 1234 ft gives 12 before the plus and 34 after, so "12+34"; the sign
                    // is placed in front of the absolute parts.
                    formatted_value = string.Format("{2}{0:#00}+{1:00}", Math.Abs((int)sr / 100), Math.Abs(sr % 100), (sr >= 0 ? "" : "-"));
                    break;
                case StationUnits.Metric:
                    // 00+000.0:
                    double si = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.Meters);
                    // The plus sign is a literal in the custom format, so the last three integer
                    // digits follow it; 1234.5 m gives "01+234.5".
                    formatted_value = string.Format("{0:#00+000.0}", si);
                    break;
                case StationUnits.MileMarker:
                    // MileMarker has negative sign attached to number.
                    string fmt2 = Decimals > 0 ? "{0:" + string.Format("N{0}", Decimals) + "}" : "{0:#0.000}";
                    double st = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.THOU);
                    formatted_value = string.Format(fmt2, st);
                    break;
                case StationUnits.Distance:
                    // Normal distance method to one decimal place:
                    formatted_value = string.Format(Decimals > 0 ? "{0:" + string.Format("N{0}", Decimals) + "}" : "{0:#0.0}", ReferenceNumber);
                    break;
            }
            return formatted_value;
        }
        public string ReferenceDirectionString
        {
            get
            {
                return ReferenceDirection.ToString();
            }
        }

        /// <summary>
        /// Read-only property for returning the distance of the equation from zero in feet.  
        /// </summary>
        public double FeetFromZero
        {
            get
            {
                return DistanceZeroFeet;
            }
        }
        /// <summary>
        /// Property returning true if the DistanceFromZero is zero.  I.E. the Station at the origin of the MFL file. 
        /// </summary>
        public bool IsOrigin
        {
            get
            {
                // Truncation toward zero makes any offset between -1 and 1 ft count as the origin;
                // 0.9 ft returns true.
                return ((int)DistanceZeroFeet) == 0;
            }
        }
        /// <summary>
        /// Method for converting the distance from Zero to the specified length units. 
        /// </summary>
        /// <param name="units"></param>
        public double DistanceFromZero(LengthUnits units)
        {
            return UnitConverter.Convert(FeetFromZero, LengthUnits.Feet, units);
        }
        /// <summary>
        /// Method for converting a Distance/Length value to a Station number.  Return type is a String.
        /// </summary>
        /// <param name="DistanceFromBegin"></param>
        /// <param name="DistanceUnits"></param>
        /// <param name="Decimals"></param>
        public string DistanceToStation(double DistanceFromBegin, LengthUnits DistanceUnits, int Decimals = -1)
        {
            // The station style follows the equation's own reference units.
            return DistanceToStation(DistanceFromBegin, DistanceUnits, ReferenceStationUnits, Decimals);
        }
        public string DistanceToStation(double DistanceFromBegin, LengthUnits DistanceUnits, StationUnits OutputUnits, int Decimals = -1)
        {
            double dist_from_zero = DistanceFromZero(DistanceUnits);//Converts the distance of the equation from zero into the DistanceUnits. 
            // The offset from the equation stays in DistanceUnits until each case converts it.
            double distFromRef = DistanceFromBegin - dist_from_zero;//Distance from the equation in the DistanceUnits.


            string fmt_str = "";
            //Should in theory, always return to the ReferenceUnits of the StationEquation.
            switch (OutputUnits)
            {
                case StationUnits.English://00+00

                    double sr = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.Feet);
                    double fd = UnitConverter.Convert(distFromRef, DistanceUnits, LengthUnits.Feet);
                    // The station is the reference plus or minus the offset according to
                    // direction, rounded to whole feet when Decimals is negative. Example:
                    // equation at 100 ft, reference 1000 ft, distance 350 ft gives 1250, or 750
                    // when the direction is not Positive.
                    double sfr = Math.Round(sr + (ReferenceDirection == CollectionDirection.Positive ? fd : -fd), Decimals < 0 ? 0 : Decimals);
                    bool isneg = sfr < 0;
                    double sa = Math.Abs(sfr);
                    // With Decimals not positive, "00.##" drops trailing zeros; 1250 gives "12+50"
                    // and 750 gives "07+50".
                    string tail = string.Format("{0:" + (Decimals > 0 ? "00." + new string('0', Decimals) : "00.##") + "}", sa % 100);
                    fmt_str = string.Format("{2}{0:#00}+{1}", (int)(sa / 100), tail, (isneg ? "-" : ""));
                    break;

                case StationUnits.Metric://00+000.00

                    double sr3 = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.Meters);
                    double fd3 = UnitConverter.Convert(distFromRef, DistanceUnits, LengthUnits.Meters);
                    double station3 = sr3 + (ReferenceDirection == CollectionDirection.Positive ? fd3 : -fd3);
                    // The default rounding is two decimals, but the format shows only one.
                    station3 = Math.Round(station3, Decimals < 0 ? 2 : Decimals);
                    fmt_str = string.Format("{0:#00+000.0}", station3);
                    break;

                case StationUnits.MileMarker:

                    double sr2 = UnitConverter.Convert(ReferenceNumber, ReferenceUnits, LengthUnits.THOU);
                    double fd2 = UnitConverter.Convert(distFromRef, DistanceUnits, LengthUnits.THOU);
                    station3 = sr2 + (ReferenceDirection == CollectionDirection.Positive ? fd2 : -fd2);
                    station3 = Math.Round(station3, Decimals < 0 ? 3 : Decimals);
                    // This path uses the F format, so unlike ReferenceString no group separators
                    // appear.
                    fmt_str = string.Format(Decimals > 0 ? "{0:" + string.Format("F{0}", Decimals) + "}" : "{0:#0.000}",station3);
                    break;

                case StationUnits.Distance:
                    // Only the offset from the equation is printed, in DistanceUnits; the
                    // reference number is not added.
                    fmt_str = string.Format("{0:0.00}", distFromRef);
                    break;
            }

            return fmt_str;
        }

    }
}

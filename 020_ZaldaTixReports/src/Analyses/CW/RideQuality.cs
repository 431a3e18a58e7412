/*
 * Collects one row per profile result, in list order, for the ride quality chart: file name,
 * profile name, mean PSG and ride quality value, with no section. The column titles carry the PSG
 * unit from units.PseudoGradient and the chosen index name with units.RideQualityUnit. The file
 * and profile lookups by key all happen once, in the constructor.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using LORDATIX.Profiles;
using static LORDATIX.Units.UnitConversion;

namespace ZaldaTix.Reports.Analyses.CW
{
    public class RideQuality
    {
        #region Properties (3) 

        public ReadOnlyCollection<RideQualityItem> Items { get; }

        public string PsgTitle { get; } = "";

        public string RideQualityTitle { get; } = "";

        #endregion Properties 

        #region Constructors (1) 

        public RideQuality(
            DataFileCollection files,
            RideQualityIndex rideQualityIndex,
            IReadOnlyList<ProfileResult> profileResults,
            UnitInformation units)
        {
            var items = new List<RideQualityItem>(profileResults.Count);
            // Wrapping before filling works because a ReadOnlyCollection reflects later additions
            // to the list it wraps.
            Items = new ReadOnlyCollection<RideQualityItem>(items);

            foreach (ProfileResult result in profileResults)
            {
                DataFile file = files[result.FileKey];
                LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];

                var item = new RideQualityItem(file.Name, profile.Name.GetValue(), result.PseudoGradient.Mean, result.RideQuality.Value);
                items.Add(item);
            }

            PsgTitle = $@"PSG ({Units[units.PseudoGradient]})";
            RideQualityTitle = $@"{RQIndexType.ToString(rideQualityIndex)} ({Units[units.RideQualityUnit]})";
        }

        #endregion Constructors 
    }

    #region Classes (1)

    /// <summary>
    /// A row holder in which Psg is the mean pseudo-gradient of a whole result, not a single point
    /// value.
    /// </summary>
    public class RideQualityItem
    {
        public string FileTitle { get; }

        public string ProfileTitle { get; }

        public double Psg { get; }

        public double RideQuality { get; }

        public RideQualityItem(string fileTitle, string profileTitle, double psg, double rideQuality)
        {
            FileTitle = fileTitle;
            ProfileTitle = profileTitle;
            Psg = psg;
            RideQuality = rideQuality;
        }
    }

    #endregion Classes 
}

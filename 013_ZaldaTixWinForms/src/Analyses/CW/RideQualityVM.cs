/*
 * Wraps a RideQuality report that is built once, in the constructor, from the data files, the
 * chosen index, the per-profile results and the unit information. It exposes the report with fixed
 * number formats for display. Units is never reassigned after construction, so the report always
 * reflects the units it was created with.
 */
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using System.Collections.Generic;
using LORDATIX.Profiles;
using ZaldaTix.Reports.Analyses.CW;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms.Analyses.CW
{
    /// <summary>
    /// View model for displaying the RQ index.
    /// </summary>
    public class RideQualityVM
    {
        #region Constructors

        public RideQualityVM(DataFileCollection files, RideQualityIndex rideQualityIndex,
            IReadOnlyList<ProfileResult> profileResults, UnitInformation units)
        {
            Files = files;
            RideQualityIndex = rideQualityIndex;
            ProfileResults = profileResults;
            Units = units;

            // Both use the standard .NET numeric format "n2": two decimals with group separators,
            // so 1234.5 shows as 1,234.50 in en-US.
            PsgFormat = "n2";
            RideQualityFormat = "n2";

            LoadResults();
        }

        #endregion Constructors

        #region Properties

        private RideQualityIndex RideQualityIndex { get; }

        private IReadOnlyList<ProfileResult> ProfileResults { get; }

        private UnitInformation Units { get; set; }

        public RideQuality RideQualityResults { get; private set; }

        public string PsgFormat { get; }

        public string RideQualityFormat { get; }

        private DataFileCollection Files { get; }

        #endregion

        private void LoadResults()
        {
            RideQualityResults = new RideQuality(Files, RideQualityIndex, ProfileResults, Units);
        }
    }
}

/*
 * Lists each profile result under a label made of its file name and profile name, and for the
 * selected entry builds a pseudo-gradient table and a profile chart. Each list item carries its
 * result's position in the results list, which the selection setter uses to look the result up
 * again. Refresh swaps in new unit information and rebuilds the selected entry.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Text;
using LORDATIX.Profiles;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using ZaldaTix.Reports.Analyses.CW;
using LORDATIX.UI.Win;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms.Analyses.CW
{
    /// <summary>
    /// The view model for displaying gradient results.
    /// </summary>
    public class GradientsVM
    {
        private ListItem<int> _selectedResult;

        #region Constructors

        public GradientsVM(DataFileCollection files, IReadOnlyList<ProfileResult> results, UnitInformation units)
        {
            Files = files;
            Results = results;
            Units = units;
            ResultLabel = Strings.File;

            ResultsVM = new Collection<ListItem<int>>();
            LoadFiles();
            // FirstOrDefault gives null when there are no results, so nothing is loaded in that
            // case.
            SelectedResult = ResultsVM.FirstOrDefault();
        }

        #endregion Constructors

        #region Properties

        public string ResultLabel { get; }

        public Collection<ListItem<int>> ResultsVM { get; }

        private DataFileCollection Files { get; }

        private IReadOnlyList<ProfileResult> Results { get; }

        private UnitInformation Units { get; set; }

        public ListItem<int> SelectedResult
        {
            get => _selectedResult;
            set
            {
                _selectedResult = value;
                // A null selection clears the table and the chart instead of indexing Results.
                if (value == null)
                {
                    ProfileChartVM = null;
                    PsgResult = null;
                    return;
                }

                LoadResult();
            }
        }

        public Psg PsgResult { get; private set; }

        public ProfileChartVM ProfileChartVM { get; private set; }

        #endregion

        #region Methods

        public void CopyTabularResultsToClipboard(bool includeColumnHeaders)
        {
            StringBuilder sb = new StringBuilder();
            if (includeColumnHeaders)
            {
                // PsgResult is read without a null check, so a result must be selected before
                // copying.
                sb.Append(PsgResult.LocationTitle);
                sb.Append('\t');
                sb.Append(PsgResult.PsgTitle);
                sb.Append(Environment.NewLine);
            }

            foreach (PsgItem item in PsgResult.Items)
            {
                // Each row is tab-separated and formatted with the current culture, so it splits
                // into a location column and a gradient column.
                sb.Append(item.Location.ToString(CultureInfo.CurrentCulture));
                sb.Append('\t');
                sb.Append(item.Psg.ToString(CultureInfo.CurrentCulture));
                sb.Append(Environment.NewLine);
            }

            System.Windows.Forms.Clipboard.SetText(sb.ToString());
        }

        private void LoadFiles()
        {
            ResultsVM.Clear();
            foreach (ProfileResult item in Results)
            {
                DataFile file = Files[item.FileKey];
                // For example, a file named A whose profile is named Left gives the label A_Left.
                string label = file.Name + "_" + file.Profiles[item.ProfileKey].Name.GetValue();
                // The value is the count before adding, so it equals the result's index: the third
                // result gets 2, matching Results[2] in LoadResult.
                ResultsVM.Add(new ListItem<int>(label, ResultsVM.Count));
            }
        }

        private void LoadResult()
        {
            ProfileResult profileResult = Results[SelectedResult.Value];
            DataFile file = Files[profileResult.FileKey];
            PsgResult = new Psg(file, profileResult.PseudoGradient, Units);
            ProfileChartVM = new ProfileChartVM(file, profileResult.ProfileKey, profileResult.SectionKey, Units);
        }

        /// <summary>
        /// Only the selected entry is rebuilt now; other entries pick up the new Units when they
        /// are selected.
        /// </summary>
        internal void Refresh(UnitInformation units)
        {
            Units = units;
            if (SelectedResult != null)
                LoadResult();
        }

        #endregion Methods
    }
}

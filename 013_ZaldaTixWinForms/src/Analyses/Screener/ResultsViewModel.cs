/*
 * Turns a screener analysis model's results into what the results tab shows: a list of files, a
 * flat list of selectable results, a text summary per file, and a chart for the selected result.
 * Refresh rebuilds both lists from the model and then selects again the result that matches the
 * previous selection. Setting SelectedResult calls LoadResult, which clears the chart or builds a
 * new one through CreateChartViewModel. CreateSummary reads the same model results on its own and
 * writes bullet lines for a single file. ResultViewModel is a plain holder of file key, profile
 * key, result id and display name, and summary entries keep an empty profile key.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.Screener;
using ZaldaTix.Reports.Analyses.Screener;
using ZaldaTix.Languages;
using System.Collections.ObjectModel;
using System.Linq;
using LORDATIX.Profiles;
using LORDATIX.UI.Win;

namespace ZaldaTix.WinForms.Analyses.Screener
{
    /// <summary>
    /// A view model for the results tab of profiling screener analysis.
    /// </summary>
    public class ResultsViewModel : ObservableObject
    {
        #region Fields (3)

        /// <summary>
        /// Assigned once from the constructor argument. Every method except CreateSummary
        /// dereferences it with the null-forgiving operator.
        /// </summary>
        private ZaldaTix.Common.Analyses.Screener.Analysis? Model { get; }

        /// <summary>
        /// Supplies file names, profile names and default section keys, looked up by the file keys
        /// stored in the analysis results.
        /// </summary>
        private DataFileCollection Files { get; }

        /// <summary>
        /// Backing field for SelectedResult. It is compared by reference, so an equivalent new
        /// instance still counts as a change.
        /// </summary>
        private ResultViewModel? _selectedResult;

        /// <summary>
        /// Holds the chart for the current selection. It is null when nothing is selected or when a
        /// summary entry is selected.
        /// </summary>
        private DefectChartVM? _chartViewModel = null;

        #endregion Fields

        #region Constructors (1)

        /// <summary>
        /// Create a new instance of the <see cref="ResultsViewModel"/> class.
        /// </summary>
        /// <param name="files">A collection of the data files.</param>
        /// <param name="analysis">An analysis model.</param>
        public ResultsViewModel(DataFileCollection files, ZaldaTix.Common.Analyses.Screener.Analysis analysis)
        {
            // The constructor only stores its dependencies. IsEnabled, FileList and ResultList
            // stay empty until Refresh is called.
            Files = files;
            Model = analysis;

            // Both collections are created once here and later cleared and refilled in place, so
            // anything bound to them keeps the same instances.
            FileList = new Collection<ListItem<string>>();
            ResultList = new Collection<ResultViewModel>();
        }

        #endregion Constructors

        #region Properties (4)

        /// <summary>
        /// Gets or sets a boolean value indicating whether the view model is enabled.
        /// </summary>
        public bool IsEnabled { get; private set; } = false;

        /// <summary>
        /// Gets a collection of files.
        /// </summary>
        public Collection<ListItem<string>> FileList { get; }

        /// <summary>
        /// Gets a collection of the result view models.
        /// </summary>
        public Collection<ResultViewModel> ResultList { get; }

        /// <summary>
        /// Gets or sets the selected result view model.
        /// </summary>
        public ResultViewModel? SelectedResult
        {
            get
            {
                return _selectedResult;
            }
            set
            {
                // Reference comparison: LoadResult runs only when a different object is assigned,
                // which includes the fresh instances that Refresh produces.
                if (_selectedResult != value)
                {
                    _selectedResult = value;
                    LoadResult();
                }
            }
        }

        /// <summary>
        /// Gets the chart view model.
        /// </summary>
        public DefectChartVM? ChartViewModel
        {
            get
            {
                return _chartViewModel;
            }
            private set
            {
                // SetProperty raises a change notification only when the reference actually
                // changes.
                SetProperty(ref _chartViewModel, value);
            }
        }

        #endregion Properties

        #region Methods (8)

        // Public Methods (2) 

        /// <summary>
        /// Refresh the lists.
        /// </summary>
        public void Refresh()
        {
            // Enabled when the model has any result at all. For example, 0 file results and 3
            // profile results gives true.
            IsEnabled = Model!.FileResults.Count > 0 || Model!.ProfileResults.Count > 0;
            
            LoadFileList();

            // The lists must be rebuilt before the reselection below, because the lookup searches
            // the new ResultList and the old item objects have been discarded.
            CreateResultList();

            if (SelectedResult is not null)
            {
                // Matches on all three keys because the rebuilt items are new objects. A summary
                // entry matches on its empty profile key and the Summary id. If nothing matches,
                // the selection becomes null and LoadResult clears the chart.
                SelectedResult = ResultList.SingleOrDefault(item =>
                    item.FileKey == SelectedResult.FileKey &&
                    item.ProfileKey == SelectedResult.ProfileKey &&
                    item.ResultId == SelectedResult.ResultId);
            }
        }

        /// <summary>
        /// Create a summary report for the screener analysis.
        /// </summary>
        /// <returns>A string containing the report summary.</returns>
        public string CreateSummary(string fileKey)
        {
            // If either the file or its single file result is missing, an empty string is
            // returned.
            var file = Files[fileKey];
            var fileResult = Model?.FileResults.SingleOrDefault(item => item.FileKey == fileKey);

            if (file is null || fileResult is null)
                return "";

            var builder = new System.Text.StringBuilder();
            // The header line is the file name. The builder length is recorded after it so that
            // the end of the method can tell whether any issue line was added.
            builder.AppendLine(Files[fileKey].Name);
            var length = builder.Length;

            // This file-level note comes before all profile sections.
            if (fileResult.SampleIntervalResult.IsTooLarge)
            {
                builder.AppendLine("• " + Strings.ScreenerSampleIntervalTooLarge);
            }

            foreach (var profile in file.Profiles)
            {
                // Each profile gets its own builder so that its name header is written only when
                // it has at least one issue line.
                var profileBuilder = new System.Text.StringBuilder();
                // A profile has at most one profile result; a profile without one is skipped.
                var profileResult = Model!.ProfileResults.SingleOrDefault(
                    item => item.FileKey == fileKey && item.ProfileKey == profile.Key);
                if (profileResult is null)
                    continue;

                // Each filter and PSD check adds a line only when its Success flag is set. Failed
                // checks produce no line, unlike the roughness checks below, which report
                // failures.
                if (profileResult.LowPassFilterResult.Success)
                {
                    if (profileResult.LowPassFilterResult.Severity == LowPassFilterSeverity.MildlyFiltered)
                        profileBuilder.AppendLine("• " + Strings.ScreenerLowPassFilteredMild);

                    else if (profileResult.LowPassFilterResult.Severity == LowPassFilterSeverity.SeverelyFiltered)
                        profileBuilder.AppendLine("• " + Strings.ScreenerLowPassFilteredSevere);
                }

                if (profileResult.HighPassFilterResult.Success)
                {
                    if (profileResult.HighPassFilterResult.Severity == HighPassFilterSeverity.Filtered)
                        profileBuilder.AppendLine("• " + Strings.ScreenerHighPassFiltered);
                }

                if (profileResult.SkewedPsdResult.Success)
                {
                    if (profileResult.SkewedPsdResult.Severity == SkewedPsdType.Choppy)
                        profileBuilder.AppendLine("• " + Strings.ScreenerSkewedPsdChoppy);

                    else if (profileResult.SkewedPsdResult.Severity == SkewedPsdType.Wavy)
                        profileBuilder.AppendLine("• " + Strings.ScreenerSkewedPsdWavy);
                }

                // The wording changes with the count: 1 gives "1 spike detected.", 3 gives "3
                // spikes detected.", and 0 adds nothing.
                var count = profileResult.SpikeResult.Spikes.Count;
                if (count == 1)
                    profileBuilder.AppendLine("• 1 spike detected.");

                else if (count > 1)
                    profileBuilder.AppendLine($"• {count} spikes detected.");

                // The same count variable is reused to count low and then high responses in the
                // one Deviations list.
                count = profileResult.StraightedgeResult.Deviations.Count(
                    item => item.ResponseType == StraightedgeResponseType.Low);

                if (count == 1)
                    profileBuilder.AppendLine("• 1 low straightedge response detected.");

                else if (count > 1)
                    profileBuilder.AppendLine($"• {count} low straightedge responses detected.");

                count = profileResult.StraightedgeResult.Deviations.Count(
                    item => item.ResponseType == StraightedgeResponseType.High);

                if (count == 1)
                    profileBuilder.AppendLine("• 1 high straightedge response detected.");

                else if (count > 1)
                    profileBuilder.AppendLine($"• {count} high straightedge responses detected.");

                // The roughness helpers return an empty string when the check succeeded with no
                // locations, and that case is skipped here.
                var message = CreateLowRoughnessMessage(profileResult.LowRoughnessResult);
                if (!string.IsNullOrEmpty(message))
                    profileBuilder.AppendLine(message);

                message = CreateHighRoughnessMessage(profileResult.HighRoughnessResult);
                if (!string.IsNullOrEmpty(message))
                    profileBuilder.AppendLine(message);

                // A profile section is a blank line, then the profile name, then its bullet lines.
                if (profileBuilder.Length > 0)
                {
                    builder.AppendLine();
                    builder.AppendLine(profile.Name.GetValue());
                    builder.Append(profileBuilder.ToString());
                }
            }
            // If the builder still holds only the file name line, no file note and no profile
            // section was added, so the no-issues line is written instead.
            if (length == builder.Length)
            {
                builder.AppendLine(Strings.ScreenerNoIssues);
            }
            return builder.ToString();
        }

        // Private Methods (6) 

        private static string? CreateHighRoughnessMessage(HighRoughnessResult result)
        {
            string message;
            // Each branch assigns a non-null string. A success with zero locations yields an empty
            // string, which callers treat as no message.
            switch (result.ResultCode)
            {
                case HighRoughnessResultCode.Success:
                    var count = result.Locations.Count;

                    if (count == 1)
                        message = "• 1 extreme roughness location detected.";

                    else if (count > 1)
                        message = $"• {count} extreme roughness locations detected.";

                    else
                        message = "";
                    break;

                case HighRoughnessResultCode.ProfileTooShort:
                    message = "• The profile is too short for the high roughness analysis.";
                    break;

                // Any result code other than Success or ProfileTooShort is reported as a failed
                // analysis.
                default:
                    message = "• Extreme roughness analysis failed.";
                    break;
            }
            return message;
        }
        private static string? CreateLowRoughnessMessage(LowRoughnessResult result)
        {
            // Follows the same pattern as CreateHighRoughnessMessage, but for the low roughness
            // result codes and wording.
            string message;

            switch (result.ResultCode)
            {
                case LowRoughnessResultCode.Success:
                    var count = result.Locations.Count;

                    if (count == 1)
                        message = "• 1 low roughness location detected.";

                    else if (count > 1)
                        message = $"• {count} low roughness locations detected.";

                    else
                        message = "";
                    break;

                case LowRoughnessResultCode.ProfileTooShort:
                    message = "• The profile is too short for the low roughness analysis.";
                    break;

                default:
                    message = "• Low roughness analysis failed.";
                    break;
            }
            return message;
        }

        private void CreateChartViewModel()
        {
            if (SelectedResult is null)
            {
                ChartViewModel = null;
                return;
            }

            var fileKey = SelectedResult.FileKey;
            var profileKey = SelectedResult.ProfileKey;

            var file = Files[fileKey];
            // Finds the single profile result for the selected file and profile. ResultList
            // creates entries for a profile only from such results.
            var result = Model!.ProfileResults.SingleOrDefault(
                item => item.FileKey == fileKey && item.ProfileKey == profileKey);

            var builder = new ChartViewModelBuilder();
            // The file's default section key is passed to every DefectChartVM built here. The
            // spike chart path does not use it.
            var sectionKey = file.DefaultSectionKey.GetValue();

            switch (SelectedResult.ResultId)
            {
                // Straightedge deviations are filtered by response type, using the same filter
                // that decided whether this entry was added to ResultList.
                case ResultId.StraightedgeHigh:
                    ChartViewModel = new DefectChartVM(
                        file, profileKey, sectionKey, Model.UnitInfo,
                        result.StraightedgeResult.Deviations.Where(
                            item => item.ResponseType == StraightedgeResponseType.High),
                        Strings.ScreenerAnalysisStraightedgeHigh);
                    break;

                case ResultId.StraightedgeLow:
                    ChartViewModel = new DefectChartVM(
                        file, profileKey, sectionKey, Model.UnitInfo,
                        result.StraightedgeResult.Deviations.Where(
                            item => item.ResponseType == StraightedgeResponseType.Low),
                        Strings.ScreenerAnalysisStraightedgeLow);
                    break;

                case ResultId.Spikes:
                    // Spike charts are built by ChartViewModelBuilder from the whole spike result
                    // instead of by constructing DefectChartVM directly.
                    ChartViewModel = builder.Build(file, profileKey, Model.UnitInfo,
                        result.SpikeResult);
                    break;

                case ResultId.LowRoughness:
                    ChartViewModel = new DefectChartVM(file, profileKey, sectionKey, Model.UnitInfo,
                        result.LowRoughnessResult.Locations,
                        Strings.ScreenerAnalysisLowRoughness);
                    break;

                case ResultId.HighRoughness:
                    ChartViewModel = new DefectChartVM(file, profileKey, sectionKey, Model.UnitInfo,
                        result.HighRoughnessResult.Locations,
                        Strings.ScreenerAnalysisHighRoughness);
                    break;

                // Summary and any other ids have no chart.
                default:
                    ChartViewModel = null;
                    break;
            }
        }

        /// <summary>
        /// For each selected file key with any result, this adds a Summary entry and then one entry
        /// per finding category for each of that file's profile results. The order is high
        /// roughness, low roughness, straightedge high, straightedge low, spikes. For example, a
        /// profile named "Left" with 2 spikes and one low deviation adds "Left - " plus the low
        /// straightedge text, then "Left - " plus the spikes text.
        /// </summary>
        private void CreateResultList()
        {
            ResultViewModel? item;
            var list = ResultList;

            // The list is cleared in place, so the ResultList instance never changes.
            list.Clear();
            foreach (var fileKey in Model!.SelectedProfiles.FileKeys)
            {
                var hasFileResult = Model.FileResults.Any(
                    item => item.FileKey == fileKey);

                var hasProfileResults = Model.ProfileResults.Any(
                    item => item.FileKey == fileKey);

                if (hasFileResult || hasProfileResults)
                {
                    // The two-argument constructor gives this entry ResultId.Summary and an empty
                    // profile key.
                    item = new ResultViewModel(fileKey, "Summary");
                    list.Add(item);

                    // A file key that is not in Files still gets its Summary entry, but no profile
                    // entries.
                    if (Files.TryGetValue(fileKey, out var file))
                    {
                        var results = Model.ProfileResults.Where(
                            item => item.FileKey == fileKey);

                        foreach (var result in results)
                        {
                            // Results whose profile key is not among the file's profiles are
                            // skipped, because the entry name needs the profile's name.
                            if (file.Profiles.Contains(result.ProfileKey))
                            {
                                var profile = file.Profiles[result.ProfileKey];
                                // The profile name prefix groups a profile's entries visually, for
                                // example "Left - " followed by the category text.
                                var prefix = profile.Name.GetValue() + " - ";

                                if (result.HighRoughnessResult.Locations.Count > 0)
                                {
                                    item = new ResultViewModel(fileKey, result.ProfileKey,
                                        ResultId.HighRoughness,
                                        prefix + Strings.ScreenerAnalysisHighRoughness);
                                    list.Add(item);
                                }
                                if (result.LowRoughnessResult.Locations.Count > 0)
                                {
                                    item = new ResultViewModel(fileKey, result.ProfileKey,
                                        ResultId.LowRoughness,
                                        prefix + Strings.ScreenerAnalysisLowRoughness);
                                    list.Add(item);
                                }
                                if (result.StraightedgeResult.Deviations.Any(
                                        dev => dev.ResponseType == StraightedgeResponseType.High))
                                {
                                    item = new ResultViewModel(fileKey, result.ProfileKey,
                                        ResultId.StraightedgeHigh,
                                        prefix + Strings.ScreenerAnalysisStraightedgeHigh);
                                    list.Add(item);
                                }
                                if (result.StraightedgeResult.Deviations.Any(
                                        dev => dev.ResponseType == StraightedgeResponseType.Low))
                                {
                                    item = new ResultViewModel(fileKey, result.ProfileKey,
                                        ResultId.StraightedgeLow,
                                        prefix + Strings.ScreenerAnalysisStraightedgeLow);
                                    list.Add(item);
                                }
                                if (result.SpikeResult.Spikes.Count > 0)
                                {
                                    item = new ResultViewModel(fileKey, result.ProfileKey,
                                        ResultId.Spikes,
                                        prefix + Strings.ScreenerAnalysisSpikes);
                                    list.Add(item);
                                }
                            }
                        }
                    }
                }
            }
        }

        private void LoadFileList()
        {
            FileList.Clear();
            // This loops over selected profiles, not files, so already added file keys are tracked
            // to add each file only once.
            var addedKeys = new System.Collections.Generic.HashSet<string>();
            foreach (var profile in Model!.SelectedProfiles)
            {
                var fileKey = profile.FileKey.GetValue();

                var hasFileResult = Model.FileResults.Any(
                    item => item.FileKey == fileKey);

                var hasProfileResults = Model.ProfileResults.Any(
                    item => item.FileKey == fileKey);

                // The file must have a result before it is listed. Because of short-circuit
                // evaluation, addedKeys.Add runs only for such files and returns false on a
                // repeat. Two selected profiles from the same file therefore add one item.
                if ((hasFileResult || hasProfileResults) && addedKeys.Add(fileKey))
                {
                    // This uses the indexer directly, unlike CreateResultList, which uses
                    // TryGetValue.
                    var file = Files[fileKey];
                    FileList.Add(new ListItem<string>(file.Name, fileKey));
                }
            }
        }

        private void LoadResult()
        {
            // Called from the SelectedResult setter after the field has already been updated.
            if (SelectedResult is null)
            {
                ChartViewModel = null;
                return;
            }
            // Summary entries have no chart. Their content comes from CreateSummary.
            if (SelectedResult.ResultId == ResultId.Summary)
            {
                ChartViewModel = null;
                return;
            }

            CreateChartViewModel();
        }

        #endregion Methods
    }

    /// <summary>
    /// A view model representing a result in the screener analysis.
    /// </summary>
    public class ResultViewModel
    {
        /// <summary>
        /// Create a new instance of the <see cref="ResultViewModel"/> class.
        /// </summary>
        /// <param name="fileKey">The key for the file the result belongs to.</param>
        /// <param name="name">The display name the the result.</param>
        public ResultViewModel(string fileKey, string name)
        {
            FileKey = fileKey;
            // This constructor is used only for summary entries. ProfileKey keeps its empty-string
            // initializer, which the reselection in Refresh relies on when matching.
            ResultId = ResultId.Summary;
            Name = name;
        }

        /// <summary>
        /// Create a new instance of the <see cref="ResultViewModel"/> class.
        /// </summary>
        /// <param name="fileKey">The key for the file the result belongs to.</param>
        /// <param name="profileKey">The key for the profile the result belongs to.</param>
        /// <param name="resultId">The result identifier.</param>
        /// <param name="name">The display name the the result.</param>
        public ResultViewModel(string fileKey, string profileKey, ResultId resultId,
            string name)
        {
            FileKey = fileKey;
            ProfileKey = profileKey;
            ResultId = resultId;
            Name = name;
        }

        /// <summary>
        /// Gets the key for the file the result belongs to.
        /// </summary>
        public string FileKey { get; }

        /// <summary>
        /// Gets the key for the profile the result belongs to.
        /// </summary>
        public string ProfileKey { get; } = "";

        /// <summary>
        /// Gets the result identifier.
        /// </summary>
        public ResultId ResultId { get; }

        /// <summary>
        /// Gets the display name for the result.
        /// </summary>
        public string Name { get; }

        /// <inheritdoc />
        public override string ToString()
        {
            // List controls that display items through ToString show the display name.
            return Name;
        }
    }
}

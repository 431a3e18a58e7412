/*
 * Shared helpers for report output. They build result file paths from the workspace project and a
 * selected profile, choose the chart colour template, place event marker labels on a chart, and
 * turn exceptions into eReportStatus values. All filename overloads funnel into the one taking
 * plain strings. That overload joins the parts, cleans only the file name, and combines it with
 * the folder. VersionText is the only mutable state and keeps the first non-empty value assigned.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;
using C1.Win.C1Chart;
using System.Globalization;
using LORDATIX.Profiles;
using System.Drawing;

using ZaldaTix.Common;

namespace ZaldaTix.Reports
{
    /// <summary>
    /// This class provides some basic utilities for chart and table generation, to simplify
    /// making each implementation consistent and providing access to details like formatting and
    /// filename creation.
    /// </summary>
    /// <remarks>All methods are thread-safe, if you initialize the class before using
    /// it concurrently.</remarks>
    public static class ReportUtils
    {

        #region Event Marker Utilities

        private static string EventMarkerText { get; } = "▼";
        /// <summary>
        /// Cap on the number of labels in the collection passed to ShowEventMarkers. Past it,
        /// markers stop and a notice is shown.
        /// </summary>
        private const int EventLimit = 5000;

        #endregion

        #region Filename utilities

        private static string _versionText = "";

        /// <summary>Gets/sets the current version number</summary>
        public static string VersionText
        {
            get { return _versionText; }
            set
            {
                // Only the first non-empty assignment sticks and later ones are ignored. Setting
                // null or empty leaves it open for the next assignment.
                if (string.IsNullOrEmpty(_versionText))
                {
                    _versionText = value;
                }
            }
        }

        public static string CreateResultFilename(string asFolder, eAnalysisType aiAnalysis, SelectedProfile aoSelection, bool abIncludeSection, string asDetails, string asExtension)
        {
            var fileName = string.Empty;
            var profileName = string.Empty;
            var sectionName = string.Empty;

            if (aoSelection != null)
            {
                // The selection is resolved against the workspace project's files. A null
                // selection leaves file, profile and section empty, so the name holds only
                // project, analysis and details.
                var expanded = aoSelection.Expand(Workspace.Project.Files.AsReadOnlyDictionary());
                fileName = expanded.File.Name;
                if (expanded.Profile != null)
                {
                    profileName = expanded.Profile.Name.GetValue();
                }
                if (abIncludeSection)
                {
                    sectionName = expanded.Section.Name;
                }
            }
            return CreateResultFilename(asFolder, Workspace.Project.Title, AnalysisType.ToShortString(aiAnalysis), fileName, profileName, sectionName, abIncludeSection, asDetails, asExtension);
        }

        /// <summary>
        /// For example, project P, analysis S, file F, profile L, section X with includeSection,
        /// details D and extension xlsx give P - S - F_L_X - D.xlsx inside folderName. Profile and
        /// section parts are added only when a file name is present.
        /// </summary>
        public static string CreateResultFilename(string folderName, string projectName, string analysisName, string fileName, string profileName, string sectionName, bool includeSection, string details, string extension)
        {
            var builder = new System.Text.StringBuilder();
            builder.Append(projectName);
            builder.Append(" - ");
            builder.Append(analysisName);
            if (!string.IsNullOrEmpty(fileName))
            {
                builder.Append(" - ");
                builder.Append(fileName);
                if (!string.IsNullOrEmpty(profileName))
                {
                    builder.Append('_');
                    builder.Append(profileName);
                }
                // The section part is added whenever includeSection is true. An empty section name
                // therefore leaves a trailing underscore.
                if (includeSection)
                {
                    builder.Append('_');
                    builder.Append(sectionName);
                }
            }
            if (!string.IsNullOrEmpty(details))
            {
                builder.Append(" - ");
                builder.Append(details);
            }
            var fileNameCleaned = CleanFilename(builder.ToString(), extension);
            // Only the name is cleaned; folderName goes to Path.Combine unchanged.
            return Path.Combine(folderName, fileNameCleaned);
        }

        public static string CreateResultFilename(string asFolder, eAnalysisType aiAnalysis, SelectedProfile aoSelection, bool abIncludeSection, string asExtension)
        {
            return CreateResultFilename(asFolder, aiAnalysis, aoSelection, abIncludeSection, string.Empty, asExtension);
        }

        public static string CreateResultFilename(string asFolder, eAnalysisType aiAnalysis, string asDetails, string asExtension)
        {
            return CreateResultFilename(asFolder, aiAnalysis, null, false, asDetails, asExtension);
        }

        #region Illegal Filename Characters

        private static readonly char[] InvalidFileNameCharacters = System.IO.Path.GetInvalidFileNameChars();

        /// <summary>
        /// extension is given without a leading dot. Every character from
        /// Path.GetInvalidFileNameChars is dropped and the current UTC tick count is appended. For
        /// example, a project title A/B yields a name starting AB instead of creating a subfolder.
        /// </summary>
        public static string CleanFilename(string fileName, string extension)
        {
            if (fileName.IndexOfAny(InvalidFileNameCharacters) == -1)
            {
                return fileName + "." + extension;
            }
            else
            {
                return $"{string.Concat(fileName.Split(InvalidFileNameCharacters))} - {DateTime.UtcNow.Ticks}.{extension}";
            }
        }
        #endregion Illegal Filename Characters

        #endregion

        #region Chart Utilities
        public static LORDATIX.UI.Win.ChartTemplate GetChartTemplate(bool isPrinting)
        {
            // Template 1 is used only when printing with the alternate-printing option set, so the
            // list must then hold at least two templates. Otherwise template 0 is used.
            if (isPrinting && Workspace.Options.UseAltChartTemplateForPrinting)
            {
                return Workspace.Options.ChartColorTemplates[1];
            }
            return Workspace.Options.ChartColorTemplates[0];
        }

        /// <summary>
        /// Adds one label per event marker whose point index lies from aStartIndex to aStopIndex,
        /// both ends included. Each label is placed at the event's location in milepost or distance
        /// units.
        /// </summary>
        public static void ShowEventMarkers(LabelsCollection aChartLabels, string aXAxisTitle, DataFile aFile, int aStartIndex, int aStopIndex, UnitInformation aUnits)
        {
            foreach (var item in aFile.EventMarkers)
            {
                var index = item.PointIndex.GetValue();
                if (index >= aStartIndex && index <= aStopIndex)
                {
                    double location;
                    if (aUnits.UsingMileposts)
                    {
                        location = aFile.Mileposts.GetValue(index, aUnits.MilepostUnit);
                    }
                    else
                    {
                        location = aFile.Distance.GetValue(index, aUnits.DistanceUnit);
                    }
                    var label = aChartLabels.AddNewLabel();
                    #region Attach Label to the DataPoint
                    label.AttachMethod = AttachMethodEnum.DataCoordinate;
                    label.AttachMethodData.X = location;
                    label.AttachMethodData.Y = 1.0;
                    label.AttachMethodData.GroupIndex = 1;
                    #endregion

                    // The name is the count after adding, so names start at 1 when the collection
                    // starts empty.
                    label.Name = aChartLabels.Count.ToString(CultureInfo.InvariantCulture);
                    label.Visible = true;
                    // to avoid the UI locking up and/or outrage from users for having performance issues
                    // this could also be accomplished if everything was marshaled to the UI thread
                    if (aChartLabels.Count > EventLimit)
                    {
                        #region Show informational label and return
                        label.Compass = LabelCompassEnum.North;
                        label.Text = "Events limit";
                        label.TooltipText = "Check Events in the Editor.";
                        label.Style.Border.BorderStyle = BorderStyleEnum.None;
                        label.Style.BackColor = SystemColors.Info;
                        label.Style.ForeColor = SystemColors.InfoText;
                        return;
                        #endregion
                    }


                    label.Compass = LabelCompassEnum.Center;
                    label.Text = EventMarkerText;

                    // The tooltip joins the file name, event text, axis title and formatted
                    // location.
                    if (aUnits.UsingMileposts)
                    {
                        label.TooltipText = aFile.Name + " - " + item.Text.GetValue() + " - " + aXAxisTitle + ": " + aFile.Mileposts.ToString(index, aUnits.MilepostUnit);
                    }
                    else
                    {
                        label.TooltipText = aFile.Name + " - " + item.Text.GetValue() + " - " + aXAxisTitle + ": " + aFile.Distance.ToString(index, aUnits.DistanceUnit);
                    }
                }
            }
        }

        #endregion

        #region Exception handling

        /// <summary>
        /// Only Failed is logged, and the exception is logged as given, with no unwrapping of an
        /// InvalidOperationException.
        /// </summary>
        public static eReportStatus HandleException(Exception exception)
        {
            var status = CreateReportStatus(exception);
            if (status == eReportStatus.Failed)
            {
                Instrumentation.AddException(exception, typeof(ReportUtils));
            }
            return status;
        }

        /// <summary>
        /// The first match wins. Order: DirectoryNotFoundException, then the HResult codes, then
        /// UnauthorizedAccessException, then an IOException two inner levels down; anything else is
        /// Failed. Because the access check comes after the codes, an exception carrying one of
        /// those codes maps by its code. The locking codes give FileLocked here, and there is no
        /// path-length or row-limit case.
        /// </summary>
        public static eReportStatus CreateReportStatus(Exception exception)
        {
            eReportStatus status;

            if (LORDATIX.ErrorHelpers.ContainsExceptionType(exception, typeof(DirectoryNotFoundException)))
            {
                status = eReportStatus.DirectoryNotFound;
            }
            // see: http://ixtrieve.fh-koeln.de/birds/litie/documents/papers/shared-folders.php
            // this was before I found above code section
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070035L)))
            {
                status = eReportStatus.DirectoryNotFound;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070020L)))
            {
                status = eReportStatus.FileLocked;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070021L)))
            {
                status = eReportStatus.FileLocked;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070057L)))
            {
                status = eReportStatus.UnknownSaveError;
            }
            else if (LORDATIX.ErrorHelpers.ContainsExceptionType(exception, typeof(System.UnauthorizedAccessException)))
            {
                status = eReportStatus.AccessDenied;
            }
            // this might be robust enough -- at the time of development this is all that we needed
            else if (exception.InnerException?.InnerException is IOException)
            {
                status = eReportStatus.FileLocked;
            }
            else
            {
                status = eReportStatus.Failed;
            }

            return status;
        }

        #endregion
    }
}

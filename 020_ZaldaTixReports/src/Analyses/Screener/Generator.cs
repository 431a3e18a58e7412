/*
 * Builds the summary reports for a project's Screener analysis as PDF, Excel workbooks or
 * tab-separated text files. CreateReport takes the Screener analysis from the project and
 * dispatches on the report type; PDF output is left to PdfGenerator. The Excel and text paths walk
 * each profile result and, for each non-empty defect category (spikes, high and low roughness,
 * high and low straightedge), build a DefectTable that turns the category's defects into
 * start/stop locations. A WriteDefects overload then writes a header row of the table's start/stop
 * texts followed by one row per defect. An exception stops the walk and becomes the returned
 * status, but paths of files already written stay listed in the results.
 */
using System;
using System.IO;
using System.Linq;

using OfficeOpenXml;

using LORDATIX.Profiles;

using ZaldaTix.Common;
using ZaldaTix.Common.Analyses;
using ZaldaTix.Common.Analyses.Screener;
using ZaldaTix.Languages;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public class Generator : ReportGenerator
    {
        /// <summary>
        /// Registers the three summary formats that CreateReport has a case for; any other type
        /// falls through the switch and returns null.
        /// </summary>
        public Generator()
        {
            AllowedReports.Add(eReportType.SummaryPDF);
            AllowedReports.Add(eReportType.SummaryXLS);
            AllowedReports.Add(eReportType.SummaryTXT);
        }
        /// <summary>
        /// Creates a report for the selected project information.
        /// </summary>
        /// <param name="aoProject">The project information.</param>
        /// <param name="aiType">The type of report to create.</param>
        /// <param name="asFolder">The folder to put the report in.</param>
        /// <returns>The results of this operation.</returns>
        public override ReportResults CreateReport(Project aoProject, eReportType aiType, string asFolder)
        {
            // Stays null when aiType matches no case below.
            ReportResults results = null;
            // The direct cast throws InvalidCastException if the entry stored under the Screener
            // key is not this Analysis type.
            ZaldaTix.Common.Analyses.Screener.Analysis analysis = (ZaldaTix.Common.Analyses.Screener.Analysis)aoProject.Analyses[eAnalysisType.Screener];

            switch(aiType)
            {
                case eReportType.SummaryPDF:
                    #region PDF Summary Report
                    results = PdfGenerator.ToPDF(aoProject, analysis, asFolder);
                    #endregion
                    break;
                case eReportType.SummaryXLS:
                    #region Excel Summary Report
                    results = ToExcel(aoProject, analysis, asFolder);
                    #endregion
                    break;
                case eReportType.SummaryTXT:
                    #region Text Summary Report
                    results = ToTextFiles(aoProject, analysis, asFolder);
                    #endregion
                    break;
            }

            return results;
        }
        #region Excel
        /// <summary>
        /// Creates an Excel report.
        /// </summary>
        /// <param name="project">The project information.</param>
        /// <param name="analysis">The screener analysis to report on.</param>
        /// <param name="folder">The folder to put the results in.</param>
        /// <returns>The results.</returns>
        private static ReportResults ToExcel(Project project, ZaldaTix.Common.Analyses.Screener.Analysis analysis, string folder)
        {
            // file and defects are reassigned on every category and profile result and carry
            // nothing between iterations.
            string file;
            DefectTable defects;
            string prefix = project.Title;
            ReportResults results = new ReportResults();

            // One try covers every profile result, so a failure on any one ends the whole report,
            // and the later results are never written.
            try
            {
                foreach (ProfileResult result in analysis.ProfileResults)
                {
                    DataFile df = project.Files[result.FileKey];
                    LORDATIX.Profiles.Profile profile = df.Profiles[result.ProfileKey];
                    // Builds one workbook name per profile result with no category suffix, because
                    // each category gets its own worksheet inside that workbook.
                    file = ReportUtils.CreateResultFilename(folder, prefix,
                        AnalysisType.ToShortString(eAnalysisType.Screener), df.Name,
                        profile.Name.GetValue(), "", false, "", "xlsx");

                    // The package lives only in memory until SaveAs and is disposed at the end of
                    // each profile result, whether or not it was saved.
                    using (ExcelPackage package = new ExcelPackage())
                    {
                        #region Spikes
                        // Spikes are placed by the chart builder, so the table takes the chart's
                        // already-located defects rather than mapping segment indices to
                        // locations.
                        if (result.SpikeResult.Spikes.Count > 0)
                        {
                            defects = new DefectTable(analysis.UnitInfo, new ChartViewModelBuilder().Build(df, result.ProfileKey, analysis.UnitInfo, result.SpikeResult));
                            WriteDefects(package.Workbook.Worksheets.Add(Strings.ScreenerAnalysisSpikes).Cells, defects);
                        }
                        #endregion

                        #region HighRoughness
                        // Roughness locations are segments whose start and stop indices are looked
                        // up in the section's milepost or distance array.
                        if (result.HighRoughnessResult.Locations.Count > 0)
                        {
                            defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, result.HighRoughnessResult.Locations);
                            WriteDefects(package.Workbook.Worksheets.Add(Strings.ScreenerAnalysisHighRoughness).Cells, defects);
                        }
                        #endregion

                        #region LowRoughness
                        if (result.LowRoughnessResult.Locations.Count > 0)
                        {
                            defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, result.LowRoughnessResult.Locations);
                            WriteDefects(package.Workbook.Worksheets.Add(Strings.ScreenerAnalysisLowRoughness).Cells, defects);
                        }
                        #endregion

                        #region Straightedge
                        // High Straightedge
                        var items = result.StraightedgeResult.Deviations.Where(item => item.ResponseType == StraightedgeResponseType.High);
                        // Where is lazy: Any enumerates only until the first match, and the
                        // DefectTable constructor filters the deviations again from the start. The
                        // filtered sequence is not a list, so the enumerable constructor is the
                        // one chosen.
                        if (items.Any())
                        {
                            defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, items);
                            WriteDefects(package.Workbook.Worksheets.Add(Strings.ScreenerAnalysisStraightedgeHigh).Cells, defects);
                        }
                        // Low Straightedge
                        items = result.StraightedgeResult.Deviations.Where(item => item.ResponseType == StraightedgeResponseType.Low);
                        // Reuses items for the low-response filter; the high-response sheet has
                        // already been written from the earlier sequence.
                        if (items.Any())
                        {
                            defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, items);
                            WriteDefects(package.Workbook.Worksheets.Add(Strings.ScreenerAnalysisStraightedgeLow).Cells, defects);
                        }
                        #endregion

                        // A profile result with no defects in any category adds no worksheet, so
                        // no workbook is saved and no file is listed for it.
                        if (package.Workbook.Worksheets.Count > 0)
                        {
                            package.SaveAs(new FileInfo(file));
                            // The path is recorded only after SaveAs returns, so a failed save
                            // never lists the file.
                            results.Files.Add(file);
                        }
                    }
                }
                // Reached only if every profile result finished without an exception.
                results.Result = eReportStatus.Success;
            }
            catch (Exception ex)
            {
                // ExcelHelpers turns the exception into the status; results.Files keeps whatever
                // workbooks were saved before the failure.
                results.Result = ExcelHelpers.HandleException(ex);
            }

            return results;
        }
        #endregion
        #region Text
        /// <summary>
        /// Creates a text file report.
        /// </summary>
        /// <param name="project">The project information.</param>
        /// <param name="analysis">The screener analysis to report on.</param>
        /// <param name="folder">The folder to put results in.</param>
        /// <returns>The results.</returns>
        private static ReportResults ToTextFiles(Project project, ZaldaTix.Common.Analyses.Screener.Analysis analysis, string folder)
        {
            string file;
            DefectTable defects;
            string prefix = project.Title;
            ReportResults results = new ReportResults();

            try
            {
                foreach (ProfileResult result in analysis.ProfileResults)
                {
                    DataFile df = project.Files[result.FileKey];
                    LORDATIX.Profiles.Profile profile = df.Profiles[result.ProfileKey];

                    #region Spikes
                    // Text output writes one file per non-empty category, with the category name
                    // passed into the file name so the files for one profile stay distinct.
                    if (result.SpikeResult.Spikes.Count > 0)
                    {
                        file = ReportUtils.CreateResultFilename(folder, prefix, AnalysisType.ToShortString(eAnalysisType.Screener),
                            df.Name, profile.Name.GetValue(), "", false, Strings.ScreenerAnalysisSpikes, "txt");
                        defects = new DefectTable(analysis.UnitInfo, new ChartViewModelBuilder().Build(df, result.ProfileKey, analysis.UnitInfo, result.SpikeResult));
                        // The append flag is false, so an existing file with the same name is
                        // overwritten.
                        using (TextWriter writer = new StreamWriter(file, false))
                        {
                            WriteDefects(writer, defects);
                        }
                        // Added after the using block has disposed the writer, so the listed file
                        // has been flushed and closed.
                        results.Files.Add(file);
                    }
                    #endregion

                    #region LowRoughness
                    // In text output low roughness is handled before high roughness, the reverse
                    // of the Excel sheet order; each goes to its own file, so the order affects
                    // only the order of paths in results.Files.
                    if (result.LowRoughnessResult.Locations.Count > 0)
                    {
                        file = ReportUtils.CreateResultFilename(folder, prefix, AnalysisType.ToShortString(eAnalysisType.Screener),
                            df.Name, profile.Name.GetValue(), "", false, Strings.ScreenerAnalysisLowRoughness, "txt");
                        defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, result.LowRoughnessResult.Locations);
                        using (TextWriter writer = new StreamWriter(file, false))
                        {
                            WriteDefects(writer, defects);
                        }
                        results.Files.Add(file);
                    }
                    #endregion

                    #region HighRoughness
                    if (result.HighRoughnessResult.Locations.Count > 0)
                    {
                        file = ReportUtils.CreateResultFilename(folder, prefix, AnalysisType.ToShortString(eAnalysisType.Screener),
                            df.Name, profile.Name.GetValue(), "", false, Strings.ScreenerAnalysisHighRoughness, "txt");
                        defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, result.HighRoughnessResult.Locations);
                        using (TextWriter writer = new StreamWriter(file, false))
                        {
                            WriteDefects(writer, defects);
                        }
                        results.Files.Add(file);
                    }
                    #endregion

                    #region Straightedge
                    // High Straightedge
                    var items = result.StraightedgeResult.Deviations.Where(item => item.ResponseType == StraightedgeResponseType.High);
                    if (items.Any())
                    {
                        // Here the table is built before the file name; nothing is written until
                        // the writer opens, so this order has no effect on the output.
                        defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, items);
                        file = ReportUtils.CreateResultFilename(folder, prefix, AnalysisType.ToShortString(eAnalysisType.Screener),
                            df.Name, profile.Name.GetValue(), "", false, Strings.ScreenerAnalysisStraightedgeHigh, "txt");
                        using (TextWriter writer = new StreamWriter(file, false))
                        {
                            WriteDefects(writer, defects);
                        }
                        results.Files.Add(file);
                    }
                    // Low Straightedge
                    items = result.StraightedgeResult.Deviations.Where(item => item.ResponseType == StraightedgeResponseType.Low);
                    if (items.Any())
                    {
                        defects = new DefectTable(df, result.SectionKey, analysis.UnitInfo, items);
                        file = ReportUtils.CreateResultFilename(folder, prefix, AnalysisType.ToShortString(eAnalysisType.Screener),
                            df.Name, profile.Name.GetValue(), "", false, Strings.ScreenerAnalysisStraightedgeLow, "txt");
                        using (TextWriter writer = new StreamWriter(file, false))
                        {
                            WriteDefects(writer, defects);
                        }
                        results.Files.Add(file);
                    }
                    #endregion
                }

                results.Result = eReportStatus.Success;
            }
            catch (Exception ex)
            {
                // Any failure is mapped to a status by ReportUtils; text files created before the
                // failure remain on disk and in results.Files.
                results.Result = ReportUtils.HandleException(ex);
            }

            return results;
        }
        /// <summary>
        /// Writes the defects to the specified writer in text format.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="defects">The defects.</param>
        private static void WriteDefects(TextWriter writer, DefectTable defects)
        {
            // The header is the start text, a tab, then the stop text, giving two tab-separated
            // columns that the data rows follow.
            writer.Write(defects.LocationStartText);
            writer.Write('\t');
            writer.Write(defects.LocationStopText);
            writer.WriteLine();
            foreach(DefectItem item in defects.Defects)
            {
                // Each location is written through the TextWriter overload for its type, so the
                // writer's own formatting applies and the table's LocationFormat is not used here.
                writer.Write(item.StartLocation);
                writer.Write('\t');
                writer.Write(item.StopLocation);
                writer.WriteLine();
            }
        }
        #endregion
        #region Excel Support
        /// <summary>
        /// Writes the defects to the specified cells in Excel format.
        /// </summary>
        /// <param name="cells">The cells.</param>
        /// <param name="defects">The defects.</param>
        private static void WriteDefects(ExcelRange cells, DefectTable defects)
        {
            // EPPlus cell indices are 1-based: row 1 holds the two header texts in columns A and
            // B.
            cells[1, 1].Value = defects.LocationStartText;
            cells[1, 2].Value = defects.LocationStopText;
            // row starts at the header row and is incremented before each write, so with three
            // defects the data fills rows 2 to 4; an empty Defects collection leaves only the
            // header.
            int row = 1;
            foreach(DefectItem item in defects.Defects)
            {
                row++;
                cells[row, 1].Value = item.StartLocation;
                cells[row, 2].Value = item.StopLocation;
            }
        }
        #endregion
    }
}

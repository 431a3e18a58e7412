/*
 * Builds the Screener analysis report as one PDF: a heading, a table naming the file of each
 * selected profile, then a section per selection with file warnings and, for each profile result,
 * filter and PSD warnings plus spike, high and low roughness, and high and low straightedge
 * findings. ToPDF drives the run and hands each file to WriteFile, which calls WriteFileResult and
 * WriteProfileResult; the latter builds DefectTable and DefectChartVM objects and passes them to
 * WriteDefectTable and WriteDefectChart. Every writer appends to the shared PdfDocument, so the
 * order of these calls is the order of content in the PDF. Any exception is caught in ToPDF and
 * turned into a status instead of being thrown.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;
using C1.Win.C1FlexGrid;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.Screener;
using static ZaldaTix.Common.Workspace;
using ZaldaTix.Languages;
using LORDATIX.Profiles;
using LORDATIX.Reports.PDF;
using LORDATIX.UI.Win;

namespace ZaldaTix.Reports.Analyses.Screener
{
    internal sealed class PdfGenerator
    {
        #region PdfGenerator

        /// <summary>
        /// Result is Success and Files holds the saved path only when every step through Save
        /// completes; otherwise the status comes from ReportUtils.HandleException and no path is
        /// added.
        /// </summary>
        public static ReportResults ToPDF(ZaldaTix.Common.Project project, ZaldaTix.Common.Analyses.Screener.Analysis analysis, string folder)
        {
            ReportResults ret = new ReportResults();
            try
            {
                using (var doc = new PdfDocument(0.5f))
                {
                    doc.AddPage();
                    doc.Title = Strings.ReportTitle;
                    doc.AddParagraph(Strings.Analysis + ": " + Strings.AnalysisScreener, eStyle.Heading1, true);
                    doc.MoveDown();

                    #region Selections Table

                    doc.AddParagraph(Strings.Selections, eStyle.Heading2, true);

                    var selectionItems = analysis.SelectedProfiles
                        .Select((SelectedProfile selection) => new { Selection = selection, File = project.Files[selection.FileKey.GetValue()] })
                        .Select(item => new
                        {
                            File = item.File.Name
                        });

                    using (var table = new PdfTable())
                    {
                        var grid = table.GridEx;

                        grid.SuspendRedraw();
                        grid.AutoGenerateColumns = true;
                        // ToArray runs the query here, including the project.Files lookup, so any
                        // exception from that lookup is handled by the catch below.
                        grid.DataSource = selectionItems.ToArray();
                        grid.SetWidth(7f);
                        grid.AutoResize = false;
                        // One fixed row serves as the column header; with no fixed columns there
                        // is no row-header column on the left.
                        grid.Rows.Fixed = 1;
                        grid.Cols.Fixed = 0;

                        // Column 0 is the only column, the File property of the projection above.
                        grid.Cols[0].Caption = Strings.File;

                        //Format items.
                        grid.UpdateColumnFormats();

                        grid.AutoSizeCols();
                        grid.AutoSizeHeight();
                        grid.ResumeRedraw();

                        doc.MoveDown();
                        doc.AddTable(grid);
                    }

                    #endregion

                    #region Result Items

                    // Each selection writes the whole section for its file, so selections that
                    // share a file key repeat that section.
                    foreach (SelectedProfile selection in analysis.SelectedProfiles)
                    {
                        var fileKey = selection.FileKey.GetValue();
                        // Only the first file result with a matching key is used.
                        var fileResult = analysis.FileResults
                            .FirstOrDefault((FileResult item) => item.FileKey == fileKey);
                        // Deferred query: it is enumerated once by Any and again by ToList.
                        var profileResults = analysis.ProfileResults
                            .Where((ProfileResult item) => item.FileKey == fileKey);

                        // This allows fileResult to be null when only profile results exist;
                        // WriteFile then writes only the profile results.
                        if (fileResult != null || profileResults.Any())
                        {
                            var file = project.Files[fileKey];

                            // Passes only this file's profile results; WriteFile filters them by
                            // the file result's key again when one exists.
                            WriteFile(doc, file, fileResult, profileResults.ToList(), analysis.UnitInfo);
                        }
                    }
                    #endregion

                    // The header uses the workspace's current project title, not the project
                    // argument passed to this method.
                    doc.AddHeader(ZaldaTix.Common.Workspace.Project.Title, StringAlignment.Far);
                    doc.AddFooter("ZaldaTix " + ReportUtils.VersionText, StringAlignment.Near);
                    // The "f" pattern gives the full date with short time in the current culture.
                    doc.AddFooter(DateTime.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far);
                    doc.AddFooters();

                    // Save comes after the header and footers are set, so they are part of the
                    // written file.
                    string filepath = ReportUtils.CreateResultFilename(folder, eAnalysisType.Screener, Strings.Results, "pdf");
                    doc.Save(filepath);

                    ret.Files.Add(filepath);
                    ret.Result = eReportStatus.Success;
                }
            }
            catch (Exception exception)
            {
                ret.Result = ReportUtils.HandleException(exception);
            }

            return ret;
        }

        /// <summary>
        /// Writes the file name heading and its file-level warning, then a heading and detail block
        /// for each profile result, looking up the profile name in file.Profiles by the result's
        /// ProfileKey.
        /// </summary>
        private static void WriteFile(PdfDocument doc, DataFile file, FileResult fileResult, IReadOnlyList<ProfileResult> profileResults, UnitInformation units)
        {
            doc.MoveDown();
            doc.AddParagraph(file.Name, eStyle.Heading2, true);

            if (fileResult != null)
                WriteFileResult(doc, fileResult);

            // With no file result every passed profile result is written; with one, only those
            // whose FileKey equals its FileKey.
            foreach (var profileResult in profileResults.Where((ProfileResult item) => fileResult == null || item.FileKey == fileResult.FileKey))
            {
                var profile = file.Profiles[profileResult.ProfileKey];

                doc.MoveDown();
                doc.AddParagraph(profile.Name.GetValue(), eStyle.Heading3, true);

                WriteProfileResult(doc, file, profileResult, units);
            }
        }

        private static void WriteFileResult(PdfDocument doc, FileResult fileResult)
        {
            // Only the sample-interval check produces output; a file result whose interval is not
            // too large adds nothing.
            if (fileResult.SampleIntervalResult.IsTooLarge)
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerSampleIntervalTooLarge, eStyle.Warning);
            }
        }

        private static void WriteProfileResult(PdfDocument doc, DataFile file, ProfileResult profileResult, UnitInformation units)
        {
            #region Filter and PSD Results

            string result;

            // Translators return an empty string for severities that have no message, and that
            // empty string is what skips the warning here.
            result = Translators.ToString(profileResult.LowPassFilterResult.Severity);
            if (!string.IsNullOrEmpty(result))
            {
                doc.MoveDown();
                doc.AddParagraph(result, eStyle.Warning);
            }

            result = Translators.ToString(profileResult.HighPassFilterResult.Severity);
            if (!string.IsNullOrEmpty(result))
            {
                doc.MoveDown();
                doc.AddParagraph(result, eStyle.Warning);
            }

            result = Translators.ToString(profileResult.SkewedPsdResult.Severity);
            if (!string.IsNullOrEmpty(result))
            {
                doc.MoveDown();
                doc.AddParagraph(result, eStyle.Warning);
            }

            #endregion

            #region Spike Results

            doc.MoveDown();
            doc.AddParagraph(Strings.ScreenerAnalysisSpikes, eStyle.Heading4);

            // Both variables are reused by the five sections below; each section assigns them
            // before use.
            DefectTable defects;
            DefectChartVM defectChart;

            // Spikes differ from the other sections: the chart model is built first and the table
            // is derived from it, rather than both coming from a location list.
            if (profileResult.SpikeResult.Spikes.Count == 0)
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerNoIssues, eStyle.Heading4);
            }
            else
            {
                defectChart = new ChartViewModelBuilder().Build(file, profileResult.ProfileKey, units, profileResult.SpikeResult);
                defects = new DefectTable(units, defectChart);
                WriteDefectTable(doc, defects);

                WriteDefectChart(doc, defectChart);
            }
            
            #endregion

            #region High Roughness Results

            doc.MoveDown();
            doc.AddParagraph(Strings.ScreenerAnalysisHighRoughness, eStyle.Heading4);

            // An empty location list writes the no-issues line in place of a table and chart.
            if (profileResult.HighRoughnessResult.Locations.Count == 0)
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerNoIssues, eStyle.Heading4);
            }
            else
            {
                defects = new DefectTable(file, profileResult.SectionKey, units, profileResult.HighRoughnessResult.Locations);
                WriteDefectTable(doc, defects);

                defectChart = new DefectChartVM(file, profileResult.ProfileKey, profileResult.SectionKey, units, profileResult.HighRoughnessResult.Locations, Strings.ScreenerAnalysisHighRoughness);
                WriteDefectChart(doc, defectChart);
            }

            #endregion

            #region Low Roughness Results

            doc.MoveDown();
            doc.AddParagraph(Strings.ScreenerAnalysisLowRoughness, eStyle.Heading4);

            if (profileResult.LowRoughnessResult.Locations.Count == 0)
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerNoIssues, eStyle.Heading4);
            }
            else
            {
                defects = new DefectTable(file, profileResult.SectionKey, units, profileResult.LowRoughnessResult.Locations);
                WriteDefectTable(doc, defects);

                defectChart = new DefectChartVM(file, profileResult.ProfileKey, profileResult.SectionKey, units, profileResult.LowRoughnessResult.Locations, Strings.ScreenerAnalysisLowRoughness);
                WriteDefectChart(doc, defectChart);
            }

            #endregion

            #region Straightedge High Results

            doc.MoveDown();
            doc.AddParagraph(Strings.ScreenerAnalysisStraightedgeHigh, eStyle.Heading4);

            // Straightedge deviations are split by ResponseType into the high and low sections;
            // items is a deferred query, enumerated by Any and again by each consumer.
            var items = profileResult.StraightedgeResult.Deviations
                .Where((StraightedgeDeviation item) => item.ResponseType == StraightedgeResponseType.High);

            if (items.Any())
            {
                defects = new DefectTable(file, profileResult.SectionKey, units, items);
                WriteDefectTable(doc, defects);

                defectChart = new DefectChartVM(file, profileResult.ProfileKey, profileResult.SectionKey, units, items, Strings.ScreenerAnalysisStraightedgeHigh);
                WriteDefectChart(doc, defectChart);
            }
            else
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerNoIssues, eStyle.Heading4);
            }

            #endregion

            #region Straightedge Low Results

            doc.MoveDown();
            doc.AddParagraph(Strings.ScreenerAnalysisStraightedgeLow, eStyle.Heading4);

            // The same variable now holds the low deviations.
            items = profileResult.StraightedgeResult.Deviations
                .Where((StraightedgeDeviation item) => item.ResponseType == StraightedgeResponseType.Low);

            if (items.Any())
            {
                defects = new DefectTable(file, profileResult.SectionKey, units, items);
                WriteDefectTable(doc, defects);

                defectChart = new DefectChartVM(file, profileResult.ProfileKey, profileResult.SectionKey, units, items, Strings.ScreenerAnalysisStraightedgeLow);
                WriteDefectChart(doc, defectChart);
            }
            else
            {
                doc.MoveDown();
                doc.AddParagraph(Strings.ScreenerNoIssues, eStyle.Heading4);
            }

            #endregion
        }

        private static void WriteDefectTable(PdfDocument doc, DefectTable defects)
        {
            // Builds a numeric format from the decimal digit count, e.g. 2 gives "n2", so a
            // location of 1234.5 shows as 1,234.50 in a culture that groups with commas.
            string locationFormat = string.Format("n{0}", defects.LocationFormat.NumberDecimalDigits);

            using (var table = new PdfTable())
            {
                var grid = table.GridEx;

                grid.SuspendRedraw();
                grid.AutoGenerateColumns = true;
                // Columns are generated from the defect rows' properties; the code below treats
                // the first two as the start and stop locations.
                grid.DataSource = defects.Defects;
                grid.SetWidth(7f);
                grid.AutoResize = false;
                grid.Rows.Fixed = 1;
                grid.Cols.Fixed = 0;

                grid.Cols[0].Caption = defects.LocationStartText;
                grid.Cols[0].Format = locationFormat;
                // Right alignment lines up the location digits in both columns.
                grid.Cols[0].TextAlign = TextAlignEnum.RightCenter;

                grid.Cols[1].Caption = defects.LocationStopText;
                grid.Cols[1].Format = locationFormat;
                grid.Cols[1].TextAlign = TextAlignEnum.RightCenter;

                //Format items.
                grid.UpdateColumnFormats();

                // Column widths and row heights are fitted before redraw resumes and the grid is
                // handed to the document.
                grid.AutoSizeCols();
                grid.AutoSizeHeight();
                grid.ResumeRedraw();

                doc.MoveDown();
                doc.AddTable(grid);
            }
        }

        /// <summary>
        /// Renders a defect chart off-screen with the report chart template and places it in the
        /// document as a PNG image.
        /// </summary>
        private static void WriteDefectChart(PdfDocument doc, DefectChartVM defects)
        {
            var template = ReportUtils.GetChartTemplate(true);

            using (var chartImage = new ChartEx())
            {
                chartImage.Reset();
                chartImage.SetSize(7.25f, 4.25f);
                DefectChart.DrawChart(chartImage, defects, template);

                doc.MoveDown();
                // Adds a further vertical offset of 12 beyond MoveDown before the image.
                doc.Move(0, 12);
                // The image is taken before the chart is disposed at the end of the using block.
                doc.AddImage(chartImage.GetImage(ImageFormat.Png), true);
            }
        }

        #endregion
    }
}

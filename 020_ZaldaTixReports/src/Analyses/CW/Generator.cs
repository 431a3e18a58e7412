/*
 * Writes Curl and Warp analysis results to disk as a PDF report, as Excel workbooks or as
 * tab-separated text files. CreateReport takes the analysis from the project and dispatches on the
 * requested type to one of three builders. Each builder looks up every profile result's data file,
 * profile and section by key, then passes them to the WritePsg and WriteRideQuality overloads for
 * its output medium. Excel and text output produce one PSG file per profile result plus one ride
 * quality file, while the PDF gathers everything into one document. Each builder catches
 * exceptions, turns them into a report status and returns the file names recorded before the
 * failure.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using C1.Win.C1Chart;
using OfficeOpenXml;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using ZaldaTix.Languages;
using LORDATIX.Profiles;
using LORDATIX.Reports.PDF;
using LORDATIX.UI.Win;
using LORDATIX.Units;

namespace ZaldaTix.Reports.Analyses.CW
{
    public class Generator : ReportGenerator
    {
        #region Constructors (1) 

        /// <summary>
        /// Declares the three summary formats this generator handles, which are exactly the three
        /// cases in CreateReport's switch.
        /// </summary>
        public Generator()
        {
            AllowedReports.Add(eReportType.SummaryPDF);
            AllowedReports.Add(eReportType.SummaryXLS);
            AllowedReports.Add(eReportType.SummaryTXT);
        }
        #endregion Constructors 

        #region Methods (11) 

        #region Public Methods (1) 

        public override ReportResults CreateReport(Project aoProject, eReportType aiType, string asFolder)
        {
            // Stays null for any type the switch does not handle, such as DetailedXLS, so such a
            // request returns null rather than a failed status.
            ReportResults results = null;
            // The cast runs outside any try block, so an analysis stored under CurlAndWarp that
            // has another type throws InvalidCastException straight to the caller.
            ZaldaTix.Common.Analyses.CW.Analysis analysis =
                (ZaldaTix.Common.Analyses.CW.Analysis)aoProject.Analyses[eAnalysisType.CurlAndWarp];
            switch (aiType)
            {
                case eReportType.SummaryPDF:
                    results = ToPDF(aoProject, analysis, asFolder);
                    break;
                case eReportType.SummaryXLS:
                    results = ToExcel(aoProject, analysis, asFolder);
                    break;
                case eReportType.SummaryTXT:
                    results = ToTextFiles(aoProject, analysis, asFolder);
                    break;
            }

            return results;
        }
        #endregion Public Methods 

        #region Private Methods (10) 

        /// <summary>
        /// Writes one workbook per profile result, each with a single PSG sheet, then one ride
        /// quality workbook covering all results; three results give four files. An exception stops
        /// the loop, the names already saved stay in the result, and the status comes from
        /// ExcelHelpers.HandleException.
        /// </summary>
        private static ReportResults ToExcel(
            Project project,
            ZaldaTix.Common.Analyses.CW.Analysis analysis,
            string folder)
        {
            string title = project.Title;
            var retVal = new ReportResults();
            try
            {
                foreach (ProfileResult result in analysis.ProfileResults)
                {
                    DataFile file = project.Files[result.FileKey];
                    LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];
                    // The section is needed here only to build the file name.
                    Section section = file.Sections[result.SectionKey];

                    // PSG {File} {Prefix} {FTF-CM1-U-01}.xlsx

                    string filename = ReportUtils.CreateResultFilename(folder, title, AnalysisType.ToShortString(eAnalysisType.CurlAndWarp), file.Name, profile.Name.GetValue(), section.Name, true, "PSG", "xlsx");
                    // A new package per result keeps each PSG series in its own file.
                    using (var pck = new ExcelPackage())
                    {
                        WritePsg(pck.Workbook.Worksheets.Add("PSG").Cells, file, result.PseudoGradient, analysis.UnitInfo);
                        pck.SaveAs(new FileInfo(filename));
                    }

                    // The name is recorded only after SaveAs returns, so a save that throws is not
                    // listed.
                    retVal.Files.Add(filename);
                }


                // Ride Quality

                // Ride Quality.xlsx
                string rideQualityFilename = ReportUtils.CreateResultFilename(folder, title, AnalysisType.ToShortString(eAnalysisType.CurlAndWarp), "", "", "", false, "Ride Quality", "xlsx");
                // This workbook is written even when there are no profile results, and then it
                // holds only the header row.
                using (var pck = new ExcelPackage())
                {
                    // Ride quality is always reported as IRI here; the analysis does not choose
                    // the index. The summary sheet is also named "PSG", even though it holds
                    // ride-quality rows.
                    WriteRideQuality(pck.Workbook.Worksheets.Add("PSG").Cells, project.Files, RideQualityIndex.IRI, analysis.ProfileResults, analysis.UnitInfo);
                    pck.SaveAs(new FileInfo(rideQualityFilename));
                }

                retVal.Files.Add(rideQualityFilename);

                retVal.Result = eReportStatus.Success;
            }
            catch (Exception ex)
            {
                retVal.Result = ExcelHelpers.HandleException(ex);
            }

            return retVal;
        }

        /// <summary>
        /// Builds a single PDF with three parts: the analysis inputs, a table of the selected files
        /// and sections, and one PSG chart per result followed by one ride quality chart. With no
        /// profile results, the document still holds the inputs and selections but no charts. The
        /// chart template is fetched once and shared by every chart.
        /// </summary>
        public static ReportResults ToPDF(Project project, ZaldaTix.Common.Analyses.CW.Analysis analysis, string folder)
        {
            // Create the report itself.
            var retVal = new ReportResults();

            ChartTemplate template = ReportUtils.GetChartTemplate(true);

            try
            {
                using (var doc = new PdfDocument(0.5f))
                {
                    doc.AddPage();
                    doc.Title = Strings.ReportTitle;

                    doc.AddParagraph(Strings.Analysis + ": " + Strings.AnalysisCW, eStyle.Heading1, true);
                    doc.MoveDown();

                    doc.AddParagraph(Strings.Inputs, eStyle.Heading2, true);
                    doc.MoveDown();

                    // Each quantity shows its unit in brackets, followed by the value as formatted
                    // by its own ToString.
                    doc.AddParagraph(Strings.JointWindow + $@" ({analysis.JointWindow.Unit}): {analysis.JointWindow.ToString()}", eStyle.Normal); doc.MoveDown();
                    // Poisson's ratio and the joint flag below have no unit, so they are written
                    // without brackets.
                    doc.AddParagraph(Strings.PccPoissonsRatio + @": " + analysis.PccPoissonsRatio.ToString(), eStyle.Normal); doc.MoveDown();
                    doc.AddParagraph(Strings.PccModulus + $@" ({analysis.PccModulus.Unit}): {analysis.PccModulus.ToString()}", eStyle.Normal); doc.MoveDown();
                    doc.AddParagraph(Strings.PccThickness + $@" ({analysis.PccThickness.Unit}): {analysis.PccThickness.ToString()}", eStyle.Normal); doc.MoveDown();
                    doc.AddParagraph(Strings.KValue + $@" ({analysis.KValue.Unit}): {analysis.KValue.ToString()}", eStyle.Normal); doc.MoveDown();
                    doc.AddParagraph(Strings.IncludeJointsInLeaveOuts + @": " + analysis.IncludeJointsInLeaveOuts.ToString(), eStyle.Normal);
                    doc.MoveDown();


                    doc.AddParagraph(Strings.Selections, eStyle.Heading2, true);

                    // Maps each selected profile to its file and section names through the keys'
                    // GetValue. The anonymous type's property order, File then Section, sets the
                    // column order the grid generates, and the captions below depend on that
                    // order.
                    var selections = analysis.SelectedProfiles
                        .Select(selection => new { selection, file = project.Files[selection.FileKey.GetValue()] })
                        .Select(p => new { p, section = p.file.Sections[p.selection.SectionKey.GetValue()] })
                        .Select(p => new { File = p.p.file.Name, Section = p.section.Name });

                    using (var table = new PdfTable())
                    {
                        GridEx grid = table.GridEx;
                        // Redraw is suspended while columns and sizes are configured, and resumed
                        // before the grid is placed in the document.
                        grid.SuspendRedraw();
                        grid.AutoGenerateColumns = true;
                        grid.DataSource = selections.ToArray();
                        grid.SetWidth(7f);

                        grid.AutoResize = false;
                        // One fixed row serves as the header and there is no fixed column, so
                        // Cols[0] and Cols[1] are the File and Section data columns.
                        grid.Rows.Fixed = 1;
                        grid.Cols.Fixed = 0;
                        grid.Cols[0].Caption = Strings.File;
                        grid.Cols[1].Caption = Strings.Section;
                        grid.UpdateColumnFormats();
                        grid.AutoSizeCols();
                        grid.AutoSizeHeight();
                        grid.ResumeRedraw();

                        doc.MoveDown();
                        doc.AddTable(grid);
                    }

                    // The PSG and ride quality sections appear only when results exist; with none,
                    // the document ends after the selections table.
                    if (analysis.ProfileResults.Count > 0)
                    {
                        doc.MoveDown();
                        doc.AddParagraph("PSG", eStyle.Heading2, true);

                        foreach (ProfileResult result in analysis.ProfileResults)
                        {
                            DataFile file = project.Files[result.FileKey];
                            LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];

                            doc.MoveDown();
                            doc.AddParagraph($@"{file.Name} - {profile.Name.GetValue()}", eStyle.Heading3, true);

                            // Each result gets a heading with its file and profile names and its
                            // own chart, in the order of ProfileResults.
                            WritePsg(doc, file, result.PseudoGradient, analysis.UnitInfo, template);
                        }

                        doc.MoveDown();
                        doc.AddParagraph("Ride Quality", eStyle.Heading2, true);

                        WriteRideQuality(doc, project.Files, RideQualityIndex.IRI, analysis.ProfileResults, analysis.UnitInfo, template);
                    }

                    // The header and footers are set after all content has been added. The footer
                    // holds the version at the near edge and the current local time at the far
                    // edge, in the culture's full date and short time pattern.
                    doc.AddHeader(ZaldaTix.Common.Workspace.Project.Title, StringAlignment.Far);
                    doc.AddFooter($@"ZaldaTix {ReportUtils.VersionText}", StringAlignment.Near);
                    doc.AddFooter(DateTime.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far);
                    doc.AddFooters();

                    // Unlike the per-result Excel and text names, this overload gives one file
                    // name for the whole analysis.
                    string filename = ReportUtils.CreateResultFilename(folder, eAnalysisType.CurlAndWarp, Strings.Results, "pdf");
                    doc.Save(filename);
                    retVal.Files.Add(filename);
                    retVal.Result = eReportStatus.Success;
                }
            }
            catch (Exception ex)
            {
                // If anything inside throws, the document is disposed before this handler runs and
                // no file name is recorded.
                retVal.Result = ReportUtils.HandleException(ex);
            }
            return retVal;
        }

        /// <summary>
        /// Same structure as ToExcel, but with tab-separated text: one PSG file per result and one
        /// ride quality file. The ride quality file is written even for an empty result list, with
        /// only its header line. Errors go through ReportUtils.HandleException.
        /// </summary>
        private static ReportResults ToTextFiles(
            Project project,
            ZaldaTix.Common.Analyses.CW.Analysis analysis,
            string folder)
        {
            string title = project.Title;
            var retVal = new ReportResults();
            try
            {
                foreach (ProfileResult result in analysis.ProfileResults)
                {
                    DataFile file = project.Files[result.FileKey];
                    LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];
                    Section section = file.Sections[result.SectionKey];

                    // PSG {File} {Prefix} {FTF-CM1-U-01}.txt
                    string filename = ReportUtils.CreateResultFilename(folder, title, AnalysisType.ToShortString(eAnalysisType.CurlAndWarp), file.Name, profile.Name.GetValue(), section.Name, true, "PSG", "txt");
                    // Passing false to StreamWriter overwrites any existing file instead of
                    // appending to it.
                    using (TextWriter writer = new StreamWriter(filename, false))
                    {
                        WritePsg(writer, file, result.PseudoGradient, analysis.UnitInfo);
                    }

                    retVal.Files.Add(filename);
                }

                // Ride Quality.txt
                string rideQualityFilename = ReportUtils.CreateResultFilename(folder, title, AnalysisType.ToShortString(eAnalysisType.CurlAndWarp), "", "", "", false, "Ride Quality", "txt");
                using (TextWriter writer = new StreamWriter(rideQualityFilename, false))
                {

                    WriteRideQuality(writer, project.Files, RideQualityIndex.IRI, analysis.ProfileResults, analysis.UnitInfo);
                }

                retVal.Files.Add(rideQualityFilename);

                retVal.Result = eReportStatus.Success;
            }
            catch (Exception ex)
            {
                retVal.Result = ReportUtils.HandleException(ex);
            }

            return retVal;
        }

        /// <summary>
        /// Row 1 holds the location and PSG headers, and point i goes to row i + 2; a result with
        /// three points fills rows 2 to 4. The loop runs over the PSG array, so locationIndex must
        /// have at least as many entries. The data file converts each location index into a
        /// distance in the chosen distance unit.
        /// </summary>
        private static void WritePsg(ExcelRange cells, DataFile file, ZaldaTix.Common.Analyses.CW.PseudoGradientResult result, UnitInformation units)
        {
            float[] psg = result.PseudoGradient;
            double[] locationIndex = result.LocationIndex;

            cells[1, 1].Value = units.LocationText;
            // The PSG unit comes from the result itself, while the ride quality headers take
            // theirs from units.PseudoGradient.
            cells[1, 2].Value = $@"PSG ({UnitConversion.Units[result.Unit]})";

            int row = 1;
            for (int i = 0; i < psg.Length; i++)
            {
                row++;
                cells[row, 1].Value = file.GetDistance(locationIndex[i], units.DistanceUnit);
                cells[row, 2].Value = psg[i];
            }

            // Columns are fitted once, after all rows are filled.
            cells.AutoFitColumns();
        }

        /// <summary>
        /// Same content as the Excel overload, written as tab-separated lines: a header line, then
        /// one distance and PSG value per line.
        /// </summary>
        private static void WritePsg(TextWriter writer, DataFile file, ZaldaTix.Common.Analyses.CW.PseudoGradientResult result, UnitInformation units)
        {
            float[] psg = result.PseudoGradient;
            double[] locationIndex = result.LocationIndex;

            writer.Write(units.LocationText);
            writer.Write('\t');
            writer.Write($@"PSG ({UnitConversion.Units[result.Unit]})");
            writer.WriteLine();

            for (int i = 0; i < psg.Length; i++)
            {
                // Numbers go through TextWriter.Write, so their text follows the writer's format
                // provider.
                writer.Write(file.GetDistance(locationIndex[i], units.DistanceUnit));
                writer.Write('\t');
                writer.Write(psg[i]);
                writer.WriteLine();
            }
        }

        /// <summary>
        /// Wraps the result in a Psg view model, which converts location indexes to distances.
        /// Chart.DrawPseudoGradient then draws it on a 7.25 by 4.25 chart, and the chart is
        /// embedded as a PNG image.
        /// </summary>
        private static void WritePsg(PdfDocument doc, DataFile file, ZaldaTix.Common.Analyses.CW.PseudoGradientResult result, UnitInformation units, ChartTemplate template)
        {
            var psg = new Psg(file, result, units);
            using (var chart = new ChartEx())
            {
                chart.Reset();

                chart.SetSize(7.25f, 4.25f);

                Chart.DrawPseudoGradient(chart, template, psg);

                doc.MoveDown();
                // After MoveDown, Move(0, 12) shifts the insertion point further before the image
                // is placed.
                doc.Move(0, 12);
                doc.AddImage(chart.GetImage(ImageFormat.Png), true);
            }
        }

        /// <summary>
        /// Row 1 holds five headers, then one row per profile result in list order: file, profile
        /// and section names, mean PSG and ride quality value. The last header names the given
        /// index, for example IRI, followed by units.RideQualityUnit in brackets.
        /// </summary>
        private static void WriteRideQuality(ExcelRange cells, DataFileCollection files, RideQualityIndex rideQualityIndex, IReadOnlyList<ProfileResult> results, UnitInformation units)
        {
            cells[1, 1].Value = Strings.File;
            cells[1, 2].Value = Strings.Profile;
            cells[1, 3].Value = Strings.Section;
            cells[1, 4].Value = $@"PSG ({UnitConversion.Units[units.PseudoGradient]})";
            cells[1, 5].Value = $@"{RQIndexType.ToString(rideQualityIndex)} ({UnitConversion.Units[units.RideQualityUnit]})";

            int row = 1;
            foreach (ProfileResult result in results)
            {
                row++;

                DataFile file = files[result.FileKey];
                LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];
                Section section = file.Sections[result.SectionKey];

                cells[row, 1].Value = file.Name;
                cells[row, 2].Value = profile.Name.GetValue();
                cells[row, 3].Value = section.Name;
                cells[row, 4].Value = result.PseudoGradient.Mean;
                cells[row, 5].Value = result.RideQuality.Value;
            }

            cells.AutoFitColumns();
        }

        /// <summary>
        /// Tab-separated counterpart of the Excel overload, with the same five columns and the same
        /// row order.
        /// </summary>
        private static void WriteRideQuality(TextWriter writer, DataFileCollection files, RideQualityIndex rideQualityIndex, Collection<ProfileResult> results, UnitInformation units)
        {
            writer.Write(Strings.File);
            writer.Write('\t');
            writer.Write(Strings.Profile);
            writer.Write('\t');
            writer.Write(Strings.Section);
            writer.Write('\t');
            writer.Write($@"PSG ({UnitConversion.Units[units.PseudoGradient]})");
            writer.Write('\t');
            writer.Write($@"{RQIndexType.ToString(rideQualityIndex)} ({UnitConversion.Units[units.RideQualityUnit]})");
            writer.WriteLine();

            for (int i = 0; i < results.Count; i++)
            {
                ProfileResult result = results[i];

                DataFile file = files[result.FileKey];
                LORDATIX.Profiles.Profile profile = file.Profiles[result.ProfileKey];
                Section section = file.Sections[result.SectionKey];
                writer.Write(file.Name);
                writer.Write('\t');
                writer.Write(profile.Name.GetValue());
                writer.Write('\t');
                writer.Write(section.Name);
                writer.Write('\t');
                writer.Write(result.PseudoGradient.Mean);
                writer.Write('\t');
                writer.Write(result.RideQuality.Value);
                writer.WriteLine();
            }
        }

        /// <summary>
        /// Builds a RideQuality view model, which leaves out the section, and draws all results as
        /// one chart image. The chart size and spacing match those of the PSG charts.
        /// </summary>
        private static void WriteRideQuality(PdfDocument doc, DataFileCollection files, RideQualityIndex rideQualityIndex, IReadOnlyList<ProfileResult> results, UnitInformation units, ChartTemplate template)
        {
            var rideQuality = new RideQuality(files, rideQualityIndex, results, units);

            using (var chart = new ChartEx())
            {
                chart.Reset();

                chart.SetSize(7.25f, 4.25f);

                Chart.DrawRideQuality(chart, template, rideQuality);

                doc.MoveDown();
                doc.Move(0, 12);
                doc.AddImage(chart.GetImage(ImageFormat.Png), true);
            }
        }

        #endregion Private Methods 

        #endregion Methods 
    }
}

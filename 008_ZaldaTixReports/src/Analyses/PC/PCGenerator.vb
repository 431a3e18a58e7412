' Builds the profiler certification report for a project in one of three forms: an xlsx workbook,
' a set of text files, or a PDF document. CreateReport takes the analysis out of the project and
' hands it to the writer for the requested format. Each writer builds its tables through the
' shared Tables helpers and includes a left or right repeatability or accuracy section only when
' that side's results were analyzed. Each writer returns a ReportResults holding the written file
' paths and a status, and turns exceptions into that status instead of letting them escape. The
' shared WriteDetailedHeaders, WriteDetailedResults and WriteDetailedResult methods stream one
' delimited header line, then one line per comparison, to any TextWriter, and must be called
' header first so the columns line up.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Drawing
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PC
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports System.Data

Namespace Analyses.PC
    ''' <summary>
    ''' Report generator for the profiler certification analysis; it declares no instance fields,
    ''' and all of the output work happens in shared methods that receive the analysis and the
    ''' target folder.
    ''' </summary>
    Public NotInheritable Class PCGenerator
        Inherits ReportGenerator

        ''' <summary>
        ''' Registers the three summary formats in the inherited AllowedReports list; CreateReport
        ''' handles exactly these three and returns Nothing for any other report type.
        ''' </summary>
        Public Sub New()
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Looks up the profiler certification analysis in the project and passes it, with the
        ''' output folder, to the writer for the requested format. DirectCast throws
        ''' InvalidCastException if the entry under that key is not this analysis type. A report
        ''' type other than the three registered in the constructor yields Nothing rather than an
        ''' empty ReportResults, so callers must check for Nothing before reading Files or Result.
        ''' </summary>
        Public Overrides Function CreateReport(ByVal aoProject As Common.Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
            Dim loAnalysis As ZaldaTix.Common.Analyses.PC.Analysis = DirectCast(aoProject.Analyses(eAnalysisType.ProfilerCertification), ZaldaTix.Common.Analyses.PC.Analysis)
            Select Case aiType
                Case eReportType.SummaryXLS
                    Return ToExcel(loAnalysis, asFolder)
                Case eReportType.SummaryTXT
                    Return ToTextFiles(loAnalysis, asFolder)
                Case eReportType.SummaryPDF
                    Return ToPDF(loAnalysis, asFolder)
                Case Else
                    Return Nothing
            End Select
        End Function


        ''' <summary>
        ''' Writes one xlsx workbook with one worksheet per table, in a fixed order. Statistics come
        ''' first, then correlations, offsets and detailed results for the left repeatability side,
        ''' and the same three for the right side. Next comes an accuracy summary when either
        ''' accuracy side was analyzed, then the detailed accuracy results for each analyzed side.
        ''' Sheet names come from localized strings, so no two added sheets may resolve to the same
        ''' text. Only the saved workbook's path goes into the results.
        ''' </summary>
        Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PC.Analysis, ByVal asFolder As String) As ReportResults

            Dim lsFilename As String
            Dim loFileInfo As FileInfo
            Dim loWorksheet As OfficeOpenXml.ExcelWorksheet
            ' Declared outside the Try so the Finally block can dispose whichever table was
            ' created last, even if a later step throws.
            Dim loDataTable As DataTable = Nothing
            Dim loReportResult As ReportResults
            ' Also declared outside the Try so that the package is disposed in Finally when
            ' building or saving fails partway.
            Dim loPkg As OfficeOpenXml.ExcelPackage = Nothing

            loReportResult = New ReportResults()

            Try
                'Initialize the Excel package with a worksheet object 
                loPkg = New OfficeOpenXml.ExcelPackage()

                'Add the stats
                loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.Statistics)
                ' The statistics sheet is written whatever sides were analyzed, so the saved
                ' workbook always holds at least this sheet.
                loDataTable = Tables.CreateStatsTable(aoAnalysis)
                ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)

                'Add the repeatability left results to the worksheet
                If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() = True Then
                    'Add the correlations - left
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.CCLeftCorrelations)
                    ' Each repeatability side contributes three sheets built from that side's
                    ' result object; the same Tables helpers serve left and right, and only the
                    ' result passed in changes.
                    loDataTable = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    ' Each table is disposed as soon as it has been copied into its worksheet,
                    ' before loDataTable is pointed at the next one.
                    loDataTable.Dispose()

                    'Add the offsets - left
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.CCLeftOffsets)
                    loDataTable = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()

                    'Add the detailed results - left
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.RepeatabilityLeft)
                    ' The workbook and text outputs pass True as the second argument of
                    ' CreateDetailedResults, while the PDF passes False. The third argument
                    ' forwards the analysis's interval adjustment setting.
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()
                End If

                'Add the repeatability right results to the worksheet
                If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() = True Then
                    'Add the correlations - right
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.CCRightCorrelations)
                    loDataTable = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()

                    'Add the offsets - right
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.CCRightOffsets)
                    loDataTable = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()

                    'Add the detailed results - right
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.RepeatabilityRight)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()
                End If

                'Add the accuracy table
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then
                    ' The accuracy summary holds both sides in one table, so it is added once when
                    ' either side was analyzed rather than once per side.
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.Accuracy)
                    loDataTable = Tables.CreateAccuracyTable(aoAnalysis)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()
                End If

                'Add the accuracy left results
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Then
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.AccuracyLeft)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    ' The accuracy detail sheets drop the first column of the detailed table,
                    ' which the repeatability detail sheets keep; the PDF hides that same column
                    ' instead of removing it.
                    loDataTable.Columns.RemoveAt(0)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()
                End If

                'Add the accuracy right results
                If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then
                    loWorksheet = loPkg.Workbook.Worksheets.Add(Languages.Strings.AccuracyRight)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    loDataTable.Columns.RemoveAt(0)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                    loDataTable.Dispose()
                End If

                'Save the PC report
                lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.Results, "xlsx")
                loFileInfo = New FileInfo(lsFilename)
                loPkg.SaveAs(loFileInfo)
                ' The path is recorded only after SaveAs returns, so on any failure Files stays
                ' empty and Result carries the error status.
                loReportResult.Files.Add(lsFilename)
                loReportResult.Result = eReportStatus.Success
            Catch ex As Exception
                ' Any exception, whether from table building or from saving, is mapped to a report
                ' status by ExcelHelpers.HandleException; the text and PDF writers use
                ' ReportUtils.HandleException instead.
                loReportResult.Result = ExcelHelpers.HandleException(ex)
            Finally
                'Clean up
                loDataTable?.Dispose()
                ' The package is disposed whether or not the workbook was saved, releasing what it
                ' holds for the in-memory workbook.
                loPkg?.Dispose()
            End Try

            Return loReportResult
        End Function


        ''' <summary>
        ''' Writes each table to its own text file. The order is statistics, then the accuracy
        ''' summary and per-side accuracy details, then correlations, offsets and detailed results
        ''' for each analyzed repeatability side, which differs from the workbook's sheet order.
        ''' File names join the localized summary or details caption to the table name with a
        ''' hyphen. Each file is opened, written and closed before the next one begins, and its path
        ''' is added only after it closes. A failure therefore leaves Files listing just the files
        ''' completed before it.
        ''' </summary>
        Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PC.Analysis, ByVal asFolder As String) As ReportResults
            Dim lsFilename As String
            Dim loDataTable As DataTable = Nothing
            ' One writer variable is reused for every file, so only the most recently opened
            ' writer can still be open when an exception occurs; the Finally block closes that
            ' one.
            Dim loStream As StreamWriter = Nothing
            Dim loReportResult As ReportResults

            loReportResult = New ReportResults()

            Try
                'Save the stats to a file
                lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.Statistics, "txt")
                ' Passing False for append truncates any existing file with the same name instead
                ' of adding to it.
                loStream = New StreamWriter(lsFilename, False)
                ' SaveDataTableToStream writes the whole table into the open writer, which is
                ' closed right away so the file is complete before its path is recorded.
                Utils.SaveDataTableToStream(Tables.CreateStatsTable(aoAnalysis), loStream)
                loStream.Close()
                loReportResult.Files.Add(lsFilename)

                ' Accuracy files are written only when at least one side was analyzed; the side
                ' checks inside then decide which detail files follow the shared summary file.
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then
                    'Save the accuracy to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.Accuracy, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateAccuracyTable(aoAnalysis), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)

                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Then
                    'Save the accuracy left to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsDetails & " - " & Languages.Strings.AccuracyLeft, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    ' As in the workbook, the first column of the accuracy detail table is removed
                    ' before writing; the repeatability detail files below keep every column.
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToStream(loDataTable, loStream)
                    loStream.Close()
                    loDataTable.Dispose()
                    loReportResult.Files.Add(lsFilename)
                    End If

                    If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then
                    'Save the accuracy right to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsDetails & " - " & Languages.Strings.AccuracyRight, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, True, aoAnalysis.UseIntervalAdjustment.GetValue())
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToStream(loDataTable, loStream)
                    loStream.Close()
                    loDataTable.Dispose()
                    loReportResult.Files.Add(lsFilename)
                    End If
                End If

                ' Each analyzed repeatability side yields three files: a correlations summary, an
                ' offsets summary and a detailed results file. The right side repeats the same
                ' steps with ResultsRepeatRight.
                If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                    'Repeatability Left
                    'Save the correlations to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.RepeatabilityLeftCorrelations, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)

                    'Save the offsets to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.RepeatabilityLeftOffsets, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)

                    'Save the detailed results left to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsDetails & " - " & Languages.Strings.RepeatabilityLeft, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    ' The detailed table is created inline and handed straight to the writer, so
                    ' these repeatability detail files keep all columns of CreateDetailedResults.
                    Utils.SaveDataTableToStream(Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, True, aoAnalysis.UseIntervalAdjustment.GetValue()), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)
                End If

                If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
                    'Repeatability Right
                    'Save the correlations to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.RepeatabilityRightCorrelations, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)

                    'Save the offsets to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsSummary & " - " & Languages.Strings.RepeatabilityRightOffsets, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)

                    'Save the detailed results right to a file
                    lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.PCResultsDetails & " - " & Languages.Strings.RepeatabilityRight, "txt")
                    loStream = New StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, True, aoAnalysis.UseIntervalAdjustment.GetValue()), loStream)
                    loStream.Close()
                    loReportResult.Files.Add(lsFilename)
                End If

                ' Success is set only after every conditional file has been written; with no side
                ' analyzed the call still succeeds, and Files lists just the statistics file.
                loReportResult.Result = eReportStatus.Success
            Catch ex As Exception
                ' Errors become a status through ReportUtils.HandleException; any paths already in
                ' Files point to files that were fully written and closed before the failure.
                loReportResult.Result = ReportUtils.HandleException(ex)
            Finally
                'Clean up
                loDataTable?.Dispose()
                ' After StreamWriter.Close, BaseStream returns Nothing, so this test is true only
                ' for a writer left open by an exception, and a writer already closed in the
                ' normal flow is not closed a second time.
                If (loStream IsNot Nothing) AndAlso (loStream.BaseStream IsNot Nothing) Then
                    loStream.Close()
                End If
            End Try

            Return loReportResult
        End Function


        ''' <summary>
        ''' Lays out the PDF: a title, the analysis inputs and the selections table. When the
        ''' analysis has been run it adds an accuracy table, the statistics table, correlation and
        ''' offset tables for each repeatability side, and the detailed results, then header,
        ''' footers and saving. One PdfTable and its grid are reused for every table: each section
        ''' calls Reset, reconfigures columns, binds a new DataSource and adds the grid to the
        ''' document before the next section changes it. Score cells in the accuracy, correlation
        ''' and detailed tables that fall below the configured minimum get the bold Failed style.
        ''' </summary>
        Private Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PC.Analysis, ByVal asFolder As String) As ReportResults
            Dim loReportResult As ReportResults
            Dim loPdfDocument As PdfDocument = Nothing
            Dim loTable As PdfTable = Nothing
            ' Created once, before any Reset, and reused by every section that marks failing
            ' cells.
            Dim loFailed As C1.Win.C1FlexGrid.CellStyle
            Dim lsFilename As String

            'Create the report and table
            loReportResult = New ReportResults()

            Try
                ' The grid is configured before the document exists; the left-top alignment given
                ' here to fixed cells applies to the selections table, and the detailed section
                ' sets it again after a Reset.
                loTable = New PdfTable()
                With loTable.GridEx
                    'Set styles
                    loTable.GridEx.Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    'Add the failed style 
                    loFailed = loTable.GridEx.Styles.Add("Failed")
                    ' The Failed style copies the style's current font and only adds bold, so
                    ' failing cells differ from the others by weight alone.
                    loFailed.Font = New Drawing.Font(loFailed.Font, FontStyle.Bold)
                End With

                'Create the PDF document
                loPdfDocument = New PdfDocument(0.5F)
                ' A first page is added before the title or any paragraph is placed.
                loPdfDocument.AddPage()

                'Add the title
                loPdfDocument.Title = Languages.Strings.ReportTitle

                'Add the input parameters
                loPdfDocument.AddParagraph(Languages.Strings.Analysis & ": " & Languages.Strings.AnalysisCertification, eStyle.Heading1, True)
                loPdfDocument.MoveDown()
                loPdfDocument.AddParagraph(Languages.Strings.Inputs, eStyle.Heading2, True)
                loPdfDocument.MoveDown()
                ' Each input paragraph joins the localized label, the value's unit as a short name
                ' in parentheses, a colon and the value's own ToString text; MoveDown after each
                ' one starts the next line below it.
                loPdfDocument.AddParagraph(Languages.Strings.MaximumOffset & aoAnalysis.MaximumOffset.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MaximumOffset.ToString(), eStyle.Normal)
                loPdfDocument.MoveDown()
                loPdfDocument.AddParagraph(Languages.Strings.MinRepeatScore & aoAnalysis.MinRepeatability.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MinRepeatability.ToString(), eStyle.Normal)
                loPdfDocument.MoveDown()
                loPdfDocument.AddParagraph(Languages.Strings.MinAccuracyScore & aoAnalysis.MinAccuracy.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MinAccuracy.ToString(), eStyle.Normal)
                loPdfDocument.MoveDown()
                ' The two filter settings are written without a unit part; only their ToString
                ' text follows the label and colon.
                loPdfDocument.AddParagraph(Languages.Strings.BasisFilter & ": " & aoAnalysis.BasisFilter.ToString(), eStyle.Normal)
                loPdfDocument.MoveDown()
                loPdfDocument.AddParagraph(Languages.Strings.ComparisonFilter & ": " & aoAnalysis.CompFilter.ToString(), eStyle.Normal)
                loPdfDocument.MoveDown()

                'Add the selections
                loPdfDocument.AddParagraph(Languages.Strings.Selections, eStyle.Heading2, True)

                'Add the selected profiles and grades and profile comparisons to the report results
                With loTable.GridEx
                    ' Redraw is suspended while columns are configured and data is bound, then
                    ' resumed before the grid goes to AddTable; every later section uses the same
                    ' bracket.
                    .SuspendRedraw()

                    'Setup the table grid
                    .AutoGenerateColumns = True
                    ' The selections table is laid out at width 7.5; the detailed results section
                    ' calls SetWidth(10) before its tables.
                    .SetWidth(7.5F)
                    .AutoResize = False
                    ' One fixed header row at index 0 and no fixed columns, so column 0 holds data
                    ' and takes the explicit alignments that follow.
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    'Add the selections table to the grid
                    .DataSource = Tables.CreateSelectionTable(aoAnalysis)
                    ' LastCol is read after binding, so it refers to the last column the
                    ' selections table produced.
                    .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                    'Size the table to the width of the cell
                    .AutoSizeCols()
                    ' Column widths are fitted first and row heights afterwards, so wrapped rows
                    ' grow to fit the final column widths.
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With

                'Add the table - width depending on the row heights
                loPdfDocument.MoveDown()
                ' AddTable takes the grid in its current state; later sections change the same
                ' grid only after this call.
                loPdfDocument.AddTable(loTable.GridEx)

                'Add the reports
                If aoAnalysis.Analyzed = True Then
                    ' Everything from here to the end of this block appears only when the analysis
                    ' has been run; otherwise the PDF holds just the inputs and the selections
                    ' table.
                    loPdfDocument.MoveDown()
                    loPdfDocument.AddParagraph(Languages.Strings.PCResultsSummary, eStyle.Heading2, True)

                    'Add accuracy
                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then

                        ' Accuracy summary: both sides share one table, added when either side was
                        ' analyzed.
                        With loTable.GridEx
                            Dim loValue As Object
                            Dim lsMin As Single
                            Dim row As Integer

                            .SuspendRedraw()
                            ' Reset comes before each new table is configured, and the settings
                            ' each table needs are applied again below rather than carried over
                            ' from the selections table.
                            loTable.Reset()

                            'Define the table grid style - reformat
                            .AutoGenerateColumns = True

                            ' Fill in grid with data
                            .DataSource = Tables.CreateAccuracyTable(aoAnalysis)

                            'Set the values to failed style
                            lsMin = aoAnalysis.MinAccuracy.GetValue()

                            ' Rows 1 to LastRow are tested, skipping the header row at index 0.
                            ' Column 1 is always checked, and column 2 only when the table has
                            ' three columns, a label column plus two result columns. DBNull cells
                            ' are skipped. For example, with a minimum accuracy of 90, a cell
                            ' holding 87.5 gets the bold Failed style and one holding 92 stays
                            ' normal.
                            For row = 1 To .LastRow

                                'Check the left column
                                loValue = .GetData(row, 1)
                                If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then .SetCellStyle(row, 1, loFailed)

                                'Check the right column if there are two columns
                                If .Cols.Count = 3 Then
                                    loValue = .GetData(row, 2)
                                    If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then .SetCellStyle(row, 2, loFailed)
                                End If
                            Next

                            ' Format
                            .Cols.Fixed = 0
                            ' All accuracy columns, including column 0, are right aligned, unlike
                            ' the correlation tables, where only column 0 is.
                            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            If .Cols.Count = 3 Then
                                .Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            End If

                            ' Size the table to the width of the cells
                            .UpdateColumnFormats()
                            ' Formats are updated before the columns are sized, the same order
                            ' used by every later table that calls both.
                            .AutoSizeCols()

                            .ResumeRedraw()

                            loPdfDocument.MoveDown()
                            ' The percent sign in the heading marks the accuracy values as
                            ' percentages, as the correlation headings do.
                            loPdfDocument.AddParagraph(Languages.Strings.Accuracy & " (%)", eStyle.Heading3, True)
                            loPdfDocument.MoveDown()
                            loPdfDocument.AddTable(loTable.GridEx)
                        End With
                    End If

                    'Add the stats results table for the report
                    loPdfDocument.MoveDown()
                    ' The statistics table is added whenever the analysis has been run, whether or
                    ' not any individual side was analyzed.
                    loPdfDocument.AddParagraph(Languages.Strings.Statistics, eStyle.Heading3, True)
                    With loTable.GridEx
                        Dim liCol As Integer

                        .SuspendRedraw()
                        ' After Reset, the fixed-row and fixed-column settings are applied again
                        ' before binding, as they were for the selections table.
                        loTable.Reset()

                        'Define the table grid style - reformat
                        .AutoGenerateColumns = True
                        .AutoResize = False
                        .Rows.Fixed = 1
                        .Cols.Fixed = 0
                        .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                        ' Fill in grid with data
                        .DataSource = Tables.CreateStatsTable(aoAnalysis)
                        ' After binding, every statistics column from 0 to LastCol is right
                        ' aligned, which overrides the left alignment just given to column 0.
                        For liCol = 0 To .LastCol
                            .Cols(liCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        Next

                        ' Size the table to the width of the cells
                        .AutoSizeCols()
                        .AutoSizeHeight()

                        .ResumeRedraw()
                        loPdfDocument.MoveDown()
                        loPdfDocument.AddTable(loTable.GridEx)
                    End With

                    'Check the profile comparison table for Repeatability Left
                    If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() = True Then
                        ' The left repeatability tables always start a new page; the right side
                        ' follows on the same page when the left was shown, and starts its own
                        ' page otherwise.
                        loPdfDocument.AddPage()
                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityLeftCorrelations & " (%)", eStyle.Heading3, True)

                        'Add the profile comparison table for Repeatability Left
                        With loTable.GridEx
                            Dim liCol As Integer
                            Dim lsMin As Single
                            Dim loValue As Object
                            Dim row As Integer

                            .SuspendRedraw()
                            loTable.Reset()

                            ' Define the table grid style - reformat
                            .AutoGenerateColumns = True

                            ' Fill in grid with data
                            .DataSource = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                            ' Column 0 holds the row labels and is right aligned; every score
                            ' column from 1 to LastCol is centred in both the header and the body.
                            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            For liCol = 1 To .LastCol
                                .Cols(liCol).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                                .Cols(liCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                            Next

                            'Set the values to failed style
                            lsMin = aoAnalysis.MinRepeatability.GetValue()

                            ' Every score cell is compared with the minimum repeatability, across
                            ' rows 1 to LastRow and columns 1 to LastCol. With a minimum of 80, a
                            ' correlation of 76 is shown bold while 80 itself is not, because the
                            ' test is strictly less than.
                            For row = 1 To .LastRow
                                For liCol = 1 To .LastCol
                                    loValue = .GetData(row, liCol)
                                    If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then .SetCellStyle(row, liCol, loFailed)
                                Next
                            Next

                            ' Size the table to the width of the cells
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                            loPdfDocument.MoveDown()
                            loPdfDocument.AddTable(loTable.GridEx)
                        End With

                        ' Offsets Left
                        loPdfDocument.MoveDown()
                        ' The offsets heading ends with the length unit picked by UsingMetric,
                        ' millimetres when it is true and inches otherwise, formatted as a short
                        ' name in parentheses.
                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityLeftOffsets & LORDATIX.Units.UnitConversion.Units(If(aoAnalysis.UsingMetric, LORDATIX.Units.eUnit.Millimeters, LORDATIX.Units.eUnit.Inches)).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses), eStyle.Heading3, True)

                        'Add the profile comparison table for Offsets Left
                        With loTable.GridEx
                            Dim liCol As Integer
                            .SuspendRedraw()
                            loTable.Reset()

                            ' Define the table grid style - reformat
                            .AutoGenerateColumns = True

                            ' Fill in grid with data
                            .DataSource = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                            ' Offsets get the same alignment as the correlations but no failure
                            ' styling; they are not compared with any minimum.
                            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            For liCol = 1 To .LastCol
                                .Cols(liCol).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                                .Cols(liCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                            Next

                            ' Size the table to the width of the cells
                            .UpdateColumnFormats()
                            .AutoSizeCols()

                            .ResumeRedraw()
                            loPdfDocument.MoveDown()
                            loPdfDocument.AddTable(loTable.GridEx)
                        End With
                    End If

                    'Add the profile comparison table for Repeatability Right
                    If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() = True Then
                        ' If the left tables were just added, the right tables continue on the
                        ' same page after a gap; otherwise this is the first repeatability table
                        ' and gets a fresh page, as the left block does.
                        If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() = True Then
                            loPdfDocument.MoveDown()
                        Else
                            loPdfDocument.AddPage()
                        End If
                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityRightCorrelations & " (%)", eStyle.Heading3, True)
                        With loTable.GridEx
                            Dim liCol As Integer
                            Dim lsMin As Single
                            Dim loValue As Object
                            Dim row As Integer

                            .SuspendRedraw()
                            loTable.Reset()

                            ' Define the table grid style - reformat
                            .AutoGenerateColumns = True

                            ' Fill in grid with data
                            .DataSource = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            For liCol = 1 To .LastCol
                                .Cols(liCol).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                                .Cols(liCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                            Next

                            'Set the values to failed style
                            lsMin = aoAnalysis.MinRepeatability.GetValue()
                            For row = 1 To .LastRow
                                For liCol = 1 To .LastCol
                                    loValue = .GetData(row, liCol)
                                    ' Same strict less-than test against MinRepeatability as the
                                    ' left correlations, over every score cell of the right side's
                                    ' table.
                                    If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then .SetCellStyle(row, liCol, loFailed)
                                Next
                            Next

                            ' Size the table to the width of the cells
                            .UpdateColumnFormats()
                            .AutoSizeCols()

                            .ResumeRedraw()
                            loPdfDocument.MoveDown()
                            loPdfDocument.AddTable(loTable.GridEx)
                        End With

                        ' Offsets Right
                        loPdfDocument.MoveDown()
                        ' The unit suffix is chosen exactly as for the left offsets heading.
                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityRightOffsets & LORDATIX.Units.UnitConversion.Units(If(aoAnalysis.UsingMetric, LORDATIX.Units.eUnit.Millimeters, LORDATIX.Units.eUnit.Inches)).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses), eStyle.Heading3, True)

                        'Add the profile comparison table for Offsets Right
                        With loTable.GridEx
                            Dim liCol As Integer
                            .SuspendRedraw()
                            loTable.Reset()

                            ' Define the table grid style - reformat
                            .AutoGenerateColumns = True

                            ' Fill in grid with data
                            .DataSource = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            For liCol = 1 To .LastCol
                                .Cols(liCol).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                                .Cols(liCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                            Next

                            ' Size the table to the width of the cells
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()

                            loPdfDocument.MoveDown()
                            loPdfDocument.AddTable(loTable.GridEx)
                        End With
                    End If

                    'Set table to wider column width for detailed results
                    loTable.GridEx.SetWidth(10)

                    'Add the detailed results
                    loPdfDocument.AddPage(True)
                    ' The detailed section always starts on a new page, added with AddPage(True)
                    ' after the grid width has been raised to 10 for the wider detail tables.
                    loPdfDocument.AddParagraph(Languages.Strings.PCResultsDetails, eStyle.Heading2, True)
                    loPdfDocument.Move(0, 12)

                    'Add the detailed results for repeatability left
                    If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() = True Then
                        Dim lsMin As Single = aoAnalysis.MinRepeatability.GetValue()

                        loTable.GridEx.SuspendRedraw()
                        loTable.Reset()

                        ' Define the table grid style - reformat
                        loTable.GridEx.AutoGenerateColumns = True
                        ' The header row alignment is set to left top here after Reset; the later
                        ' detailed tables do not set it again.
                        loTable.GridEx.Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                        ' Check for values less than the min
                        loTable.GridEx.DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, False, aoAnalysis.UseIntervalAdjustment.GetValue())
                        ' Only column 2 of a detailed table is tested against the minimum, so no
                        ' other column is ever styled as failed. With a minimum of 80, a row whose
                        ' column 2 reads 79.9 is shown bold.
                        For row As Integer = 1 To loTable.GridEx.LastRow
                            Dim loValue As Object = loTable.GridEx.GetData(row, 2)
                            ' Change the style for correlations less than the minimum
                            If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then
                                loTable.GridEx.SetCellStyle(row, 2, loFailed)
                            End If
                        Next

                        loTable.GridEx.UpdateColumnFormats()
                        loTable.GridEx.AutoSizeCols()
                        loTable.GridEx.AutoSizeRow(0) 'Fixes a problem with row heights not always increasing with cell size in the pdf
                        loTable.GridEx.ResumeRedraw()

                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityLeft, eStyle.Heading3, True)
                        loPdfDocument.MoveDown()
                        ' The heading goes in before MoveDown and the table after it, so each
                        ' side's table sits just below its own heading.
                        loPdfDocument.AddTable(loTable.GridEx)
                    End If

                    'Add the detailed results for repeatability right
                    If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() = True Then
                        ' The page rule here is the reverse of the summary tables: when the left
                        ' details were shown, the right details start a new page; otherwise they
                        ' follow on the current page.
                        If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() = True Then
                            loPdfDocument.AddPage()
                        Else
                            loPdfDocument.MoveDown()
                        End If
                        loPdfDocument.AddParagraph(Languages.Strings.RepeatabilityRight, eStyle.Heading3, True)

                        loTable.GridEx.SuspendRedraw()
                        loTable.Reset()

                        ' Define the table grid style - reformat
                        loTable.GridEx.AutoGenerateColumns = True

                        ' Check for values less than the min
                        loTable.GridEx.DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, False, aoAnalysis.UseIntervalAdjustment.GetValue())

                        Dim lsMin As Single = aoAnalysis.MinRepeatability.GetValue()
                        For row As Integer = 1 To loTable.GridEx.LastRow
                            Dim loValue As Object = loTable.GridEx.GetData(row, 2)
                            ' Change the style for correlations less than the minimum
                            If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then
                                loTable.GridEx.SetCellStyle(row, 2, loFailed)
                            End If
                        Next

                        loTable.GridEx.UpdateColumnFormats()
                        loTable.GridEx.AutoSizeCols()
                        loTable.GridEx.AutoSizeRow(0) 'Fixes a problem with row heights not always increasing with cell size in the pdf
                        loTable.GridEx.ResumeRedraw()

                        loPdfDocument.MoveDown()
                        loPdfDocument.AddTable(loTable.GridEx)
                    End If

                    'Add the detailed results for accuracy left
                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() = True Then
                        loTable.GridEx.SuspendRedraw()
                        loTable.Reset()

                        ' Define the table grid style - reformat
                        loTable.GridEx.AutoGenerateColumns = True

                        ' Check for values less than the min
                        loTable.GridEx.DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, False, aoAnalysis.UseIntervalAdjustment.GetValue())
                        ' The accuracy detail tables compare column 2 with MinAccuracy rather than
                        ' MinRepeatability.
                        Dim lsMin As Single = aoAnalysis.MinAccuracy.GetValue
                        For row As Integer = 1 To loTable.GridEx.LastRow
                            Dim loValue As Object = loTable.GridEx.GetData(row, 2)
                            ' Change the style for values less than the minimum
                            If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then
                                loTable.GridEx.SetCellStyle(row, 2, loFailed)
                            End If
                        Next
                        ' Column 0 is hidden here, where the workbook and text files remove it.
                        ' The failure check above therefore still indexes column 2 of the full
                        ' table.
                        loTable.GridEx.Cols(0).Visible = False
                        loTable.GridEx.Cols.Fixed = 0

                        loTable.GridEx.UpdateColumnFormats()
                        loTable.GridEx.AutoSizeCols()
                        loTable.GridEx.AutoSizeRow(0) 'Fixes a problem with row heights not always increasing with cell size in the pdf
                        loTable.GridEx.ResumeRedraw()

                        ' Accuracy details follow the repeatability details on the current page,
                        ' each preceded by a gap, its heading and another gap.
                        loPdfDocument.MoveDown()
                        loPdfDocument.AddParagraph(Languages.Strings.AccuracyLeft, eStyle.Heading3, True)
                        loPdfDocument.MoveDown()
                        loPdfDocument.AddTable(loTable.GridEx)
                    End If

                    'Add the detailed results for accuracy right
                    If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() = True Then
                        loTable.GridEx.SuspendRedraw()
                        loTable.Reset()

                        ' Define the table grid style - reformat
                        loTable.GridEx.AutoGenerateColumns = True

                        ' Check for values less than the min
                        loTable.GridEx.DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, False, aoAnalysis.UseIntervalAdjustment.GetValue())
                        Dim lsMin As Single = aoAnalysis.MinAccuracy.GetValue
                        For row As Integer = 1 To loTable.GridEx.LastRow
                            Dim loValue As Object = loTable.GridEx.GetData(row, 2)
                            ' Change the style for values less than the minimum
                            If Not Convert.IsDBNull(loValue) AndAlso CType(loValue, Single) < lsMin Then
                                loTable.GridEx.SetCellStyle(row, 2, loFailed)
                            End If
                        Next
                        loTable.GridEx.Cols(0).Visible = False
                        loTable.GridEx.Cols.Fixed = 0

                        loTable.GridEx.UpdateColumnFormats()
                        loTable.GridEx.AutoSizeCols()
                        loTable.GridEx.AutoSizeRow(0) 'Fixes a problem with row heights not always increasing with cell size in the pdf
                        loTable.GridEx.ResumeRedraw()

                        loPdfDocument.MoveDown()
                        loPdfDocument.AddParagraph(Languages.Strings.AccuracyRight, eStyle.Heading3, True)
                        loPdfDocument.MoveDown()
                        loPdfDocument.AddTable(loTable.GridEx)
                    End If
                End If

                'Add the header and footers to the pdf
                loPdfDocument.AddHeader(Workspace.Project.Title, StringAlignment.Far)
                ' The header shows the title of the project held by Workspace, not a value read
                ' from aoProject. The footers pair a version line at the near edge with the
                ' generation time at the far edge.
                loPdfDocument.AddFooter("ZaldaTix " & ReportUtils.VersionText, StringAlignment.Near)
                ' Format "f" gives the long date with a short time, in the current culture.
                loPdfDocument.AddFooter(DateTime.Now.ToString("f", Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)
                ' AddFooters runs after all pages have been added and after both footers have been
                ' registered.
                loPdfDocument.AddFooters()

                'Save the pdf to a file
                lsFilename = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.ProfilerCertification, Languages.Strings.Results, "pdf")
                ' Save writes the finished document to the built path; only after it returns is
                ' the path recorded and Success set.
                loPdfDocument.Save(lsFilename)

                'Set the report results
                loReportResult.Files.Add(lsFilename)
                loReportResult.Result = eReportStatus.Success
            Catch ex As Exception
                ' As in the other writers, an exception becomes a status, and Files stays empty
                ' because the path is added only after Save.
                loReportResult.Result = ReportUtils.HandleException(ex)
            Finally
                'Clean up
                loTable?.Dispose()
                ' The table and document are disposed whether or not the PDF was saved.
                loPdfDocument?.Dispose()
            End Try

            Return loReportResult
        End Function


#End Region

#Region "Class Methods"

        ''' <summary>
        ''' Writes the header line for one result's detailed results to any TextWriter, ending each
        ''' column with asDelimiter. Within a column, a caption and its unit are joined by a space
        ''' when abUseSingleLineCaptions is set and by a line break otherwise. The correlation
        ''' column, for example, reads as caption, space and unit on one line, or as the caption
        ''' with the unit below it. No line ending follows the last column, because
        ''' WriteDetailedResults starts each data row with WriteLine.
        ''' </summary>
        Public Shared Sub WriteDetailedHeaders(ByVal aoStream As TextWriter, ByVal abUseSingleLineCaptions As Boolean, ByVal asDelimiter As Char,
                                               ByVal aoResult As Result, ByVal abUseAdjustedInterval As Boolean, ByVal abHasBasis As Boolean)
            ' Null arguments are rejected before anything is written, so the stream is left
            ' untouched on that failure.
            If (aoStream Is Nothing) Then
                Throw New ArgumentNullException(NameOf(aoStream))
            ElseIf (aoResult Is Nothing) Then
                Throw New ArgumentNullException(NameOf(aoResult))
            End If

            ' When the result was not analyzed, nothing at all is written, not even the basis and
            ' comparison captions, matching WriteDetailedResults.
            If aoResult.Analyzed.GetValue() Then
                ' Look up the the first comparison stats as they all have the same header names.
                Dim loComparisonStats As ComparisonStats = aoResult.ComparisonStats.First.Value

                ' lsDelimiter joins a caption to its unit inside one column and is separate from
                ' asDelimiter, which ends each column.
                Dim lsDelimiter As String
                If abUseSingleLineCaptions Then
                    lsDelimiter = " "
                Else
                    lsDelimiter = vbCrLf
                End If

                ' abHasBasis adds a leading basis column. It must agree with the result keys,
                ' because WriteDetailedResult writes that column only for keys with a non-empty
                ' first part.
                If abHasBasis Then
                    aoStream.Write(Languages.Strings.Basis)
                    aoStream.Write(asDelimiter)
                End If
                aoStream.Write(Languages.Strings.Comparison)
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.Correlation)
                aoStream.Write(lsDelimiter)
                ' Units come from the first comparison's stats, and First throws on an empty
                ' collection, so an analyzed result must hold at least one comparison.
                aoStream.Write(loComparisonStats.Correlation.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                aoStream.Write(asDelimiter)
                ' The shape and roughness coefficient columns carry no unit part, unlike
                ' correlation, offset and the IRI columns.
                aoStream.Write(Languages.Strings.ShapeCoefficient)
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.RoughnessCoefficient)
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.Offset)
                aoStream.Write(lsDelimiter)
                aoStream.Write(loComparisonStats.OptimalDistanceOffset.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.BasisIRI)
                aoStream.Write(lsDelimiter)
                aoStream.Write(loComparisonStats.BasisIRI.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.ComparisonIRI)
                aoStream.Write(lsDelimiter)
                aoStream.Write(loComparisonStats.CandidateIRI.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                aoStream.Write(asDelimiter)
                aoStream.Write(Languages.Strings.IRIPercentDifference)
                aoStream.Write(lsDelimiter)
                aoStream.Write(loComparisonStats.IRIPercentDifference.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                ' The adjusted interval column is appended last and only on request; the same flag
                ' must go to WriteDetailedResult so the header and the rows have the same column
                ' count.
                If abUseAdjustedInterval Then
                    aoStream.Write(asDelimiter)
                    aoStream.Write(Languages.Strings.AdjustedInterval)
                    aoStream.Write(lsDelimiter)
                    aoStream.Write(loComparisonStats.AdjustedInterval.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameNone))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Writes one line per comparison in the result, in the enumeration order of
        ''' ComparisonStats. Each row is started with WriteLine, which closes the header line
        ''' written by WriteDetailedHeaders before the first row; the last row is left without a
        ''' line ending. Nothing is written for a result that was not analyzed.
        ''' </summary>
        Public Shared Sub WriteDetailedResults(ByVal aoStream As TextWriter, ByVal asDelimiter As Char, ByVal aoResult As Result,
                                               ByVal abUseAdjustedInterval As Boolean, ByVal abUseFormattedValue As Boolean)
            If (aoStream Is Nothing) Then
                Throw New ArgumentNullException(NameOf(aoStream))
            ElseIf (aoResult Is Nothing) Then
                Throw New ArgumentNullException(NameOf(aoResult))
            End If

            If aoResult.Analyzed.GetValue() Then
                For Each loResult As KeyValuePair(Of String, ComparisonStats) In aoResult.ComparisonStats
                    aoStream.WriteLine()
                    WriteDetailedResult(aoStream, asDelimiter, loResult, abUseAdjustedInterval, abUseFormattedValue)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes one row for a single comparison: the basis file name when the key has one, the
        ''' comparison file name, then the seven statistics and, optionally, the adjusted interval.
        ''' The columns come in the same order as the header columns. File names are looked up in
        ''' Workspace.Project.Files by the two key parts.
        ''' </summary>
        Public Shared Sub WriteDetailedResult(ByVal aoStream As TextWriter, ByVal asDelimiter As Char, ByVal aoResult As KeyValuePair(Of String, ComparisonStats),
                                              ByVal abUseAdjustedInterval As Boolean, ByVal abUseFormattedValue As Boolean)
            ' Only the stream is checked; the KeyValuePair argument is a structure and cannot
            ' itself be Nothing.
            If (aoStream Is Nothing) Then
                Throw New ArgumentNullException(NameOf(aoStream))
            End If

            'Add the file descriptions
            Dim lasDescriptions As String() = aoResult.Key.Split("|"c)

            ' The key is split on the pipe character into a basis part and a comparison part. A
            ' key such as "A|B" writes the names of files A and B. "|B" splits into an empty first
            ' part, so only B's name is written and the basis column is left out. The key must
            ' contain a pipe, since the second part is always read.
            If lasDescriptions(0).Length > 0 Then
                aoStream.Write(Workspace.Project.Files(lasDescriptions(0)).Name)
                aoStream.Write(asDelimiter)
            End If
            aoStream.Write(Workspace.Project.Files(lasDescriptions(1)).Name)

            ' The formatted branch writes each statistic through its own ToString, while the raw
            ' branch writes the bare GetValue numbers; both write the columns in the same order.
            If abUseFormattedValue Then
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.Correlation.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.ShapeCoefficient.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.RoughnessCoefficient.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.OptimalDistanceOffset.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.BasisIRI.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.CandidateIRI.ToString)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.IRIPercentDifference.ToString)
                If abUseAdjustedInterval Then
                    aoStream.Write(asDelimiter)
                    ' The adjusted interval is written with two decimals in the current culture,
                    ' so 3.14159 becomes 3.14, or 3,14 where the decimal separator is a comma,
                    ' instead of going through its own ToString like the other formatted columns.
                    aoStream.Write(aoResult.Value.AdjustedInterval.GetValue().ToString("f2", Globalization.CultureInfo.CurrentCulture))
                End If
            Else
                aoStream.Write(asDelimiter)
                ' The raw branch writes each number through the matching TextWriter.Write overload
                ' with no explicit format, so the number of decimals is not fixed here.
                aoStream.Write(aoResult.Value.Correlation.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.ShapeCoefficient.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.RoughnessCoefficient.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.OptimalDistanceOffset.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.BasisIRI.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.CandidateIRI.GetValue)
                aoStream.Write(asDelimiter)
                aoStream.Write(aoResult.Value.IRIPercentDifference.GetValue)
                If abUseAdjustedInterval Then
                    aoStream.Write(asDelimiter)
                    aoStream.Write(aoResult.Value.AdjustedInterval.GetValue)
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace

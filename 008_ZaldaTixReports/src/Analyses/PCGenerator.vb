' Builds the plane-checking analysis reports as a PDF document, an Excel workbook or a set of CSV
' files written into a caller-supplied folder. CreateReport takes the PlaneChecking analysis from
' the project and hands it to one of three shared writers. Each writer asks the Tables helpers for
' DataTables and emits only the sections whose result set (repeatability left/right, accuracy
' left/right) reports Analyzed. Each writer catches its own exceptions, logs them to the
' application event log and reports the outcome through the returned ReportResults, which lists
' every file path written plus a status.
Imports System.Globalization
Imports C1.Win.C1FlexGrid
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PC
Imports ZaldaTix.Reports.My.Resources
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win

Namespace Analyses

    ''' <summary>
    ''' Report generator for the plane-checking analysis; all output work is done by shared
    ''' functions that take the analysis and target folder, so the instance holds no per-report
    ''' state.
    ''' </summary>
    Public NotInheritable Class PCGenerator : Inherits ReportGenerator
        ''' <summary>
        ''' Registers the three summary formats in the base class's AllowedReports list; the
        ''' DetailedXLS and DetailedTXT types are not added here.
        ''' </summary>
        Public Sub New()
            MyBase.New
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
        End Sub

#Region " Reporting "
        ''' <summary>
        ''' Dispatches on the requested report type to the matching writer and passes on its
        ''' ReportResults unchanged.
        ''' </summary>
        Public Overrides Function CreateReport(aoProject As Common.Project, aiType As eReportType, asFolder As String) As ReportResults
            ' The analysis is looked up once by its type key; the writers read every input,
            ' threshold and result set from this object alone.
            Dim loAnalysis As Analysis = aoProject.Analyses(Common.AnalysisType.eAnalysisType.PlaneChecking)
            Select Case aiType
                Case eReportType.SummaryPDF : Return ToPDF(loAnalysis, asFolder)
                Case eReportType.SummaryTXT : Return ToTextFiles(loAnalysis, asFolder)
                Case eReportType.SummaryXLS : Return ToExcel(loAnalysis, asFolder)
                Case eReportType.DetailedXLS
                Case eReportType.DetailedTXT
            End Select
        End Function

        ''' <summary>
        ''' Writes one .xlsx workbook with one worksheet per table, in a fixed order: Statistics,
        ''' then correlations, offsets and detailed sheets for each analysed repeatability side,
        ''' then the combined Accuracy sheet, then a detailed sheet per analysed accuracy side. For
        ''' example, with only left repeatability and right accuracy analysed the workbook gets six
        ''' sheets: Statistics, left correlations, left offsets, RepeatabilityLeft, Accuracy,
        ''' AccuracyRight.
        ''' </summary>
        Private Shared Function ToExcel(ByVal aoAnalysis As Analysis, ByVal asFolder As String) As ReportResults
            Dim loReturn As New ReportResults
            Dim loExcelPackage As ExcelPackage = Nothing
            Dim loExcelWorksheet As ExcelWorksheet
            Dim loDataTable As DataTable = Nothing
            Dim lsFilename As String
            Dim loExcelFile As IO.FileInfo

            Try
                ' Create the ExcelPackage containing our resulting workbook
                loExcelPackage = New ExcelPackage

                'Summary Results Statistics
                loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.Statistics)
                ' The statistics sheet is written whatever the Analyzed flags say, so even an
                ' unanalysed run yields a one-sheet workbook.
                loDataTable = Tables.CreateStatsTable(aoAnalysis)
                Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)

                'Summary Results Correlation & Offsets for Repeatability Left
                If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                    'Correlations
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.CCLeftCorrelations)
                    ' Correlation and offsets tables take the whole analysis as well as one side's
                    ' result set, so the left and right sheets come from the same helpers.
                    loDataTable = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    ' loDataTable is reused for every sheet, so each table is disposed as soon as
                    ' it is written; the Finally block only reaches the one held last.
                    loDataTable.Dispose()

                    'Offsets
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.CCLeftOffsets)
                    loDataTable = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()

                    'Detailed Results for Repeatability Left
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.RepeatabilityLeft)
                    ' The Boolean passed to CreateDetailedResults is True in the Excel and CSV
                    ' writers and False in ToPDF.
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, True)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()
                End If

                'Summary Results Correlation & Offsets for Repeatability Right
                If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
                    'Correlations Right
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.CCRightCorrelations)
                    loDataTable = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()

                    'Offsets Right
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.CCRightOffsets)
                    loDataTable = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()

                    'Detailed Results for Repeatability Right
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.RepeatabilityRight)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, True)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()
                End If

                'Summary Results Accuracy
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                    ' A single accuracy summary covers both sides, written once when either side
                    ' was analysed; Or evaluates both Analyzed flags.
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.Accuracy)
                    loDataTable = Tables.CreateAccuracyTable(aoAnalysis)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()
                End If

                'Detailed Results for Accuracy
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Then
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.AccuracyLeft)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, True)
                    ' The first column of the accuracy detail table is dropped before saving, as
                    ' in the CSV writer; the repeatability detail tables keep theirs, and ToPDF
                    ' hides this column instead of removing it.
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()
                End If

                'Detailed result for Accuracy Right
                If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                    loExcelWorksheet = loExcelPackage.Workbook.Worksheets.Add(Strings.AccuracyRight)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, True)
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToExcel(loDataTable, loExcelWorksheet)
                    loDataTable.Dispose()
                End If

                'Save the results
                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.Results, ".xlsx")
                loExcelFile = New IO.FileInfo(lsFilename)
                loExcelPackage.SaveAs(loExcelFile)
                ' The path is recorded only once SaveAs has returned.
                loReturn.Files.Add(lsFilename)

                'Set the results for the PCG report
                loReturn.Result = eReportStatus.Success
            Catch ex As Exception
                ' The row-limit case is recognised by exact message text alone; any other message,
                ' even for a similar problem, maps to Failed.
                If ex.Message = "Worksheet row out of range!" Then
                    loReturn.Result = eReportStatus.ExcelRowLimitExceeded
                Else
                    loReturn.Result = eReportStatus.Failed
                End If
                ' Both failure statuses are logged with the full exception.
                Common.Application.EventLog.AddError(ex)
            Finally
                ' Runs on success and failure alike, releasing the last table still referenced and
                ' the package.
                If loDataTable IsNot Nothing Then loDataTable.Dispose()
                If loExcelPackage IsNot Nothing Then loExcelPackage.Dispose()
            End Try
            Return loReturn
        End Function

        ''' <summary>
        ''' Writes each table to its own CSV file, in a different order from the workbook:
        ''' statistics, accuracy summary and details, then the three repeatability files for the
        ''' left side and then the right. Each path is added only after its writer is closed, so a
        ''' failure part-way returns Failed together with the files already completed.
        ''' </summary>
        Private Shared Function ToTextFiles(ByVal aoAnalysis As Analysis, ByVal asFolder As String) As ReportResults
            Dim loReturn As New ReportResults
            Dim loSw As IO.StreamWriter = Nothing
            Dim loDataTable As DataTable = Nothing
            Dim lsFileName As String
            Try
                'Summary Results Statistics
                lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.Statistics, ".csv")
                ' The second argument False makes each StreamWriter overwrite an existing file of
                ' the same name instead of appending.
                loSw = New IO.StreamWriter(lsFileName, False)
                ' The statistics table is passed straight to the writer and is never assigned to
                ' loDataTable.
                Utils.SaveDataTableToStream(Tables.CreateStatsTable(aoAnalysis), loSw)
                ' Closing before the path is recorded flushes the file to disk first.
                loSw.Close()
                loReturn.Files.Add(lsFileName)

                ' This block is entered when either accuracy side was analysed, and it then writes
                ' the detail file of each side that was analysed.
                If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                    'Summary Results for Accuracy
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.Accuracy, ".csv")
                    ' The combined accuracy summary file shares the Summary label prefix; every
                    ' file name is built as the Summary or Details label, an underscore and the
                    ' section label.
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateAccuracyTable(aoAnalysis), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)

                    'Detailed Results for Accuracy
                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Then
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsDetails & "_" & Strings.AccuracyLeft, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, True)
                    ' Same column removal as the Excel accuracy sheets, so both outputs show
                    ' identical accuracy detail columns.
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToStream(loDataTable, loSw)
                    loSw.Close()
                    ' Disposed here because loDataTable is reassigned for the right side just
                    ' below.
                    loDataTable.Dispose()
                    loReturn.Files.Add(lsFileName)
                    End If

                    'Detailed results for Accuracy Right
                    If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsDetails & "_" & Strings.AccuracyRight, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    loDataTable = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, True)
                    loDataTable.Columns.RemoveAt(0)
                    Utils.SaveDataTableToStream(loDataTable, loSw)
                    loSw.Close()
                    loDataTable.Dispose()
                    loReturn.Files.Add(lsFileName)
                    End If
                End If

                ' Left repeatability produces three files: correlations and offsets under the
                ' Summary label, then the detailed results under the Details label.
                If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                    'Summary Results Repeatability Correlations for Left Side
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.RepeatabilityLeftCorrelations, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)

                    'Summary Results Repeatability Offsets for Left Side
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.RepeatabilityLeftOffsets, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)

                    'Detailed Results for Repeatability Left
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsDetails & "_" & Strings.RepeatabilityLeft, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    ' The detailed repeatability table keeps its first column, unlike the accuracy
                    ' detail files above.
                    Utils.SaveDataTableToStream(Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, True), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)
                End If

                ' Mirrors the left-side block with the right result set; each side is gated
                ' independently, so either, both or neither may appear.
                If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
                    'Summary Results Repeatability Correlations for Right Side
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.RepeatabilityRightCorrelations, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)

                    'Summary Results Repeatability Offsets for Right Side
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsSummary & "_" & Strings.RepeatabilityRightOffsets, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)

                    'Detailed Results for Repeatability right
                    lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.PCResultsDetails & "_" & Strings.RepeatabilityRight, ".csv")
                    loSw = New IO.StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, True), loSw)
                    loSw.Close()
                    loReturn.Files.Add(lsFileName)
                End If

                'Set the cert results
                loReturn.Result = eReportStatus.Success
            Catch ex As Exception
                ' CSV output has no row limit, so every exception maps to Failed here.
                loReturn.Result = eReportStatus.Failed
                Common.Application.EventLog.AddError(ex)
            Finally
                If loDataTable IsNot Nothing Then loDataTable.Dispose()
                ' After Close, StreamWriter.BaseStream returns Nothing, so this skips writers
                ' already closed and only closes one left open when an exception struck between
                ' opening and closing.
                If loSw IsNot Nothing AndAlso loSw.BaseStream IsNot Nothing Then loSw.Close()
            End Try
            Return loReturn
        End Function

        ''' <summary>
        ''' Produces a single PDF from one reusable PDFTable grid: for every table the grid is
        ''' Reset, given a new DataSource, styled and sized, then added to the document before the
        ''' next Reset, so that order must be kept. The document holds a title, the input thresholds
        ''' and filters, and the selection table; when the analysis is analysed it continues with
        ''' summary tables and, from a new page, the detailed results. Cells whose value falls below
        ''' the relevant minimum are given the bold NoncompliantCells style.
        ''' </summary>
        Private Shared Function ToPDF(ByVal aoAnalysis As Analysis, ByVal asFolder As String) As ReportResults
            Dim loReturn As New ReportResults
            Dim loPDFDoc As PDFDocument = Nothing
            Dim loPDFTable As PDFTable = Nothing
            Dim lsFileName As String
            Dim loStatsCellStyle As CellStyle
            Try
                loPDFTable = New PDFTable
                ' Header (fixed) cells of the grid are aligned to the top left.
                loPDFTable.GridEx.Styles.Fixed.TextAlign = TextAlignEnum.LeftTop
                ' The bold style is created once on the grid and applied by every threshold check
                ' below.
                loStatsCellStyle = loPDFTable.GridEx.Styles.Add("NoncompliantCells")
                ' Builds a bold variant of the style's current font for highlighting.
                loStatsCellStyle.Font = New Drawing.Font(loStatsCellStyle.Font, Drawing.FontStyle.Bold)

                loPDFDoc = New PDFDocument(0.5)
                loPDFDoc.AddPage()
                loPDFDoc.Title = Strings.ReportTitle

                loPDFDoc.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisCertification, eStyle.Title1, True)
                loPDFDoc.MoveDown()

                'Inputs
                loPDFDoc.AddParagraph(Strings.Inputs, eStyle.TitleDesc, True)
                loPDFDoc.MoveDown()
                ' Each input line is its label, the value's unit text, a colon and the value, for
                ' example the maximum offset label, then its unit, then the number.
                loPDFDoc.AddParagraph(Strings.MaximumOffset & (aoAnalysis.MaximumOffset).Unit.ToString(LORDATIX.eUnitFormat.units) & ": " & aoAnalysis.MaximumOffset.ToString, eStyle.Normal)
                loPDFDoc.MoveDown()
                loPDFDoc.AddParagraph(Strings.MinRepeatScore & (aoAnalysis.MinRepeatability).Unit.ToString(LORDATIX.eUnitFormat.units) & ": " & aoAnalysis.MinRepeatability.ToString, eStyle.Normal)
                loPDFDoc.MoveDown()
                loPDFDoc.AddParagraph(Strings.MinAccuracyScore & (aoAnalysis.MinAccuracy).Unit.ToString(LORDATIX.eUnitFormat.units) & ": " & aoAnalysis.MinAccuracy.ToString, eStyle.Normal)
                loPDFDoc.MoveDown()
                loPDFDoc.AddParagraph(Strings.BasisFilter & ": " & aoAnalysis.BasisFilter.ToString, eStyle.Normal)
                loPDFDoc.MoveDown()
                loPDFDoc.AddParagraph(Strings.ComparisonFilter & ": " & aoAnalysis.CompFilter.ToString, eStyle.Normal)
                loPDFDoc.MoveDown()

                'Selections
                loPDFDoc.AddParagraph(Strings.Selections, eStyle.TitleDesc, True)
                ' The grid width is 7.5 for the selection and summary tables and is raised to 10
                ' before the detailed pages.
                With loPDFTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(7.5)
                    .AutoResize = False
                    ' One fixed header row and no fixed columns, so column 0 holds ordinary data.
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = TextAlignEnum.LeftTop
                    .DataSource = Tables.CreateSelectionTable(aoAnalysis)
                    ' LastCol is only known once the table is bound, so the last column is
                    ' right-aligned after setting DataSource.
                    .Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loPDFDoc.MoveDown()
                loPDFDoc.AddTable(loPDFTable.GridEx)

                ' When the analysis is not analysed the PDF stops after the selections and only
                ' gains the header and footers.
                If aoAnalysis.Analyzed Then
                    ' Summary Results
                    loPDFDoc.MoveDown()
                    loPDFDoc.AddParagraph(Strings.PCResultsSummary, eStyle.TitleDesc, True)

                    ' Accuracy
                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Or aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                        ' The accuracy summary appears once when either accuracy side was
                        ' analysed, ahead of the statistics.
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddParagraph(Strings.Accuracy & ":", eStyle.TitleGrid, True)
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateAccuracyTable(aoAnalysis)
                            ' Row 0 is the header, so values start at row 1; column 1 is always
                            ' checked against MinAccuracy, column 2 only when the table has three
                            ' columns. With a minimum of 90, a row holding 95 and 85 gets only its
                            ' column-2 cell set bold.
                            For liRow As Integer = 1 To .LastRow
                                If CSng(.GetData(liRow, 1)) < aoAnalysis.MinAccuracy.GetValue() Then
                                    .SetCellStyle(liRow, 1, loStatsCellStyle)
                                End If

                                If .Cols.Count = 3 Then
                                    If CSng(.GetData(liRow, 2)) < aoAnalysis.MinAccuracy.GetValue() Then
                                        .SetCellStyle(liRow, 2, loStatsCellStyle)
                                    End If
                                End If
                            Next

                            ' After binding, every data column of the accuracy table is
                            ' right-aligned.
                            .Cols.Fixed = 0
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            .Cols(1).TextAlign = TextAlignEnum.RightTop
                            If .Cols.Count = 3 Then .Cols(2).TextAlign = TextAlignEnum.RightTop
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    ' Statistics
                    loPDFDoc.MoveDown()
                    ' The statistics table is always part of the summary when the analysis is
                    ' analysed.
                    loPDFDoc.AddParagraph(Strings.Statistics, eStyle.TitleGrid, True)
                    With loPDFTable.GridEx
                        .SuspendRedraw()
                        loPDFTable.Reset()
                        .AutoGenerateColumns = True
                        .AutoResize = False
                        .Rows.Fixed = 1
                        .Cols.Fixed = 0
                        .Cols(0).TextAlign = TextAlignEnum.LeftTop
                        .DataSource = Tables.CreateStatsTable(aoAnalysis)
                        ' The loop starts at column 0, so every column, including the first, ends
                        ' up right-aligned despite the left alignment set before binding.
                        For X As Integer = 0 To .LastCol
                            .Cols(X).TextAlign = TextAlignEnum.RightTop
                        Next X
                        .AutoSizeCols()
                        .AutoSizeHeight()
                        .ResumeRedraw()
                    End With
                    loPDFDoc.MoveDown()
                    loPDFDoc.AddTable(loPDFTable.GridEx)

                    ' Correlation Left
                    If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                        ' The left repeatability summary always begins on a new page.
                        loPDFDoc.AddPage()
                        loPDFDoc.AddParagraph(Strings.RepeatabilityLeftCorrelations & ":", eStyle.TitleGrid, True)
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            For X As Integer = 1 To .LastCol
                                .Cols(X).TextAlignFixed = TextAlignEnum.CenterTop
                                .Cols(X).TextAlign = TextAlignEnum.CenterTop
                            Next
                            ' Every data cell of the correlation matrix is checked; AndAlso stops
                            ' CSng from ever seeing a DBNull cell, so empty cells are skipped.
                            ' With MinRepeatability 0.8, a cell of 0.75 turns bold and 0.85 stays
                            ' normal.
                            For row As Integer = 1 To .LastRow
                                For col As Integer = 1 To .LastCol
                                    If Not Convert.IsDBNull(.GetData(row, col)) AndAlso (CSng(.GetData(row, col)) < aoAnalysis.MinRepeatability.GetValue()) Then
                                        .SetCellStyle(row, col, loStatsCellStyle)
                                    End If
                                Next
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)

                        ' Offsets left
                        loPDFDoc.MoveDown()
                        ' The offsets heading carries the unit of MaximumOffset; offset cells are
                        ' centred but never highlighted.
                        loPDFDoc.AddParagraph(Strings.RepeatabilityLeftOffsets & aoAnalysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.units), eStyle.TitleGrid, True)
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatLeft)
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            For liCol As Integer = 1 To .LastCol
                                .Cols(liCol).TextAlignFixed = TextAlignEnum.CenterTop
                                .Cols(liCol).TextAlign = TextAlignEnum.CenterTop
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    ' Correlation Right
                    If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
                        ' The right side continues on the page the left side used; when the left
                        ' side was skipped it opens the new page itself, so the repeatability
                        ' summary always starts on a fresh page.
                        If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                            loPDFDoc.MoveDown()
                        Else
                            loPDFDoc.AddPage()
                        End If
                        loPDFDoc.AddParagraph(Strings.RepeatabilityRightCorrelations & ":", eStyle.TitleGrid, True)
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateCorrelationTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            For X As Integer = 1 To .LastCol
                                .Cols(X).TextAlignFixed = TextAlignEnum.CenterTop
                                .Cols(X).TextAlign = TextAlignEnum.CenterTop
                            Next
                            For r As Integer = 1 To .LastRow
                                For c As Integer = 1 To .LastCol
                                    ' Same DBNull-guarded threshold check as the left matrix,
                                    ' against MinRepeatability.
                                    If Not Convert.IsDBNull(.GetData(r, c)) AndAlso (CSng(.GetData(r, c)) < aoAnalysis.MinRepeatability.GetValue()) Then
                                        .SetCellStyle(r, c, loStatsCellStyle)
                                    End If
                                Next
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)

                        ' Offsets right
                        loPDFDoc.MoveDown()
                        ' The right offsets table is laid out like the left one, with no threshold
                        ' highlighting.
                        loPDFDoc.AddParagraph(Strings.RepeatabilityRightOffsets & aoAnalysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.units), eStyle.TitleGrid, True)
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateOffsetsTable(aoAnalysis, aoAnalysis.ResultsRepeatRight)
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            For X As Integer = 1 To .LastCol
                                .Cols(X).TextAlignFixed = TextAlignEnum.CenterTop
                                .Cols(X).TextAlign = TextAlignEnum.CenterTop
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    ' The wider setting applies to all detailed tables that follow.
                    loPDFTable.GridEx.SetWidth(10)

                    ' Detailed Results
                    loPDFDoc.AddPage(True)
                    ' The detailed section opens with AddPage(True), so it never shares a page
                    ' with the summary.
                    loPDFDoc.AddParagraph(Strings.PCResultsDetails, eStyle.TitleDesc, True)
                    loPDFDoc.Move(0, 12) ' move down one line

                    If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                        loPDFDoc.AddParagraph(Strings.RepeatabilityLeft, eStyle.TitleGrid, True)

                        ' Repeatability left
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .Styles.Fixed.TextAlign = TextAlignEnum.LeftTop
                            ' Detail tables are built with False here; column 2 is the value
                            ' compared against MinRepeatability for each row.
                            .DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatLeft, False)
                            For row As Integer = 1 To .LastRow
                                If CSng(.GetData(row, 2)) < aoAnalysis.MinRepeatability.GetValue() Then .SetCellStyle(row, 2, loStatsCellStyle)
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            ' AutoSizeRow(0) sizes the header row to its text after the columns
                            ' have been sized.
                            .AutoSizeRow(0)
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
                        ' Pagination is the reverse of the summary: right repeatability details
                        ' start a new page only when left details were written, otherwise they
                        ' continue on the detailed section's first page.
                        If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
                            loPDFDoc.AddPage()
                        Else
                            loPDFDoc.MoveDown()
                        End If
                        loPDFDoc.AddParagraph(Strings.RepeatabilityRight, eStyle.TitleGrid, True)

                        ' Repeatability Right
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsRepeatRight, False)
                            For row As Integer = 1 To .LastRow
                                If CSng(.GetData(row, 2)) < aoAnalysis.MinRepeatability.GetValue() Then .SetCellStyle(row, 2, loStatsCellStyle)
                            Next
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .AutoSizeRow(0)
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    ' Accuracy details follow on the current page after a MoveDown rather than on
                    ' a new page.
                    If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Then
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddParagraph(Strings.AccuracyLeft, eStyle.TitleGrid, True)

                        ' Accuracy Left
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyLeft, False)
                            For liRow As Integer = 1 To .LastRow
                                ' Rows whose column-2 value is below MinAccuracy are set bold.
                                If CSng(.GetData(liRow, 2)) < aoAnalysis.MinAccuracy.GetValue() Then .SetCellStyle(liRow, 2, loStatsCellStyle)
                            Next
                            ' Column 0 is hidden rather than removed, so the grid keeps its
                            ' indexes and the column-2 check above refers to the same column as in
                            ' the repeatability tables.
                            .Cols(0).Visible = False
                            .Cols.Fixed = 0
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .AutoSizeRow(0)
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If

                    If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddParagraph(Strings.AccuracyRight, eStyle.TitleGrid, True)

                        ' Accuracy right
                        With loPDFTable.GridEx
                            .SuspendRedraw()
                            loPDFTable.Reset()
                            .AutoGenerateColumns = True
                            .DataSource = Tables.CreateDetailedResults(aoAnalysis.ResultsAccuracyRight, False)
                            For row As Integer = 1 To .LastRow
                                If CSng(.GetData(row, 2)) < aoAnalysis.MinAccuracy.GetValue() Then .SetCellStyle(row, 2, loStatsCellStyle)
                            Next
                            ' Same hidden first column and column-2 threshold check as the left
                            ' accuracy table.
                            .Cols(0).Visible = False
                            .Cols.Fixed = 0
                            .UpdateColumnFormats()
                            .AutoSizeCols()
                            .AutoSizeRow(0)
                            .ResumeRedraw()
                        End With
                        loPDFDoc.MoveDown()
                        loPDFDoc.AddTable(loPDFTable.GridEx)
                    End If
                End If

                ' Header and footers are added after all pages exist; the header text comes from
                ' the application's current project, not from the analysis argument.
                loPDFDoc.AddHeader(Common.Application.Project.Title, Drawing.StringAlignment.Far)
                loPDFDoc.AddFooter(Strings.ZaldatixVersion & Common.Application.ProductVersion(False), Drawing.StringAlignment.Near)
                ' The date uses the current culture's short date pattern ("d"); AddFooters is
                ' called only after both footer texts are registered.
                loPDFDoc.AddFooter(Date.Now.ToString("d", CultureInfo.CurrentCulture), Drawing.StringAlignment.Far)
                loPDFDoc.AddFooters()

                ' Uses the same base name as the workbook, differing only by the .pdf extension.
                lsFileName = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PlaneChecking, Strings.Results, ".pdf")
                loPDFDoc.Save(lsFileName)
                loReturn.Files.Add(lsFileName)

                'Set the cert results
                loReturn.Result = eReportStatus.Success
            Catch Exp As Exception
                ' Any failure, including one while saving, is logged and reported as Failed; the
                ' file path is only recorded after Save returns.
                Common.Application.EventLog.AddError(Exp)
                loReturn.Result = eReportStatus.Failed
            Finally
                ' Both disposable objects are released whether or not the report succeeded.
                If loPDFTable IsNot Nothing Then loPDFTable.Dispose()
                If loPDFDoc IsNot Nothing Then loPDFDoc.Dispose()
            End Try
            Return loReturn
        End Function
#End Region
    End Class

End Namespace

' Produces Precision/Bias summary reports as PDF, Excel or plain text. CreateReport looks up the
' project's Precision/Bias analysis and passes it to one writer per format. Each writer builds
' DataTables through CreateSelectionTable and CreateSummaryTable, saves a file under a name from
' CreateResultFilename, and returns a ReportResults that holds the status and the files written.
' Any exception is turned into a status by the handler and is not rethrown, and the resources
' created are disposed in Finally blocks.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PB
Imports LORDATIX.UI.Win
Imports OfficeOpenXml
Imports System.IO
Imports LORDATIX.Reports.PDF
Imports ZaldaTix.Languages
Imports LORDATIX.Units
Imports System.Drawing

Namespace Analyses.PB

    Public NotInheritable Class PBGenerator
        Inherits ReportGenerator

        ''' <summary>
        ''' Registers the three summary formats this generator supports in the base class's
        ''' AllowedReports list.
        ''' </summary>
        Public Sub New()
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
        End Sub

        ''' <summary>
        ''' Report types other than the three summary types return Nothing, not a ReportResults, so
        ''' callers must check for Nothing.
        ''' </summary>
        Public Overrides Function CreateReport(ByVal aoProject As Common.Project, ByVal aiType As Reports.eReportType, ByVal asFolder As String) As ReportResults

            Dim loAnalysis As ZaldaTix.Common.Analyses.PB.Analysis
            loAnalysis = aoProject.Analyses(eAnalysisType.PrecisionBias)

            Select Case aiType
                Case eReportType.SummaryPDF
                    Return (ToPDF(loAnalysis, asFolder))
                Case eReportType.SummaryTXT
                    Return (ToTextFiles(loAnalysis, asFolder))
                Case eReportType.SummaryXLS
                    Return (ToExcel(loAnalysis, asFolder))
                Case Else
                    Return (Nothing)
            End Select

        End Function

        ''' <summary>
        ''' Used only in the PDF report. Every column holds strings, and the Basis column shows each
        ''' profile's IsReference Boolean as text.
        ''' </summary>
        Private Shared Function CreateSelectionTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PB.Analysis) As Data.DataTable

            Dim loSelectionTable As New Data.DataTable
            loSelectionTable.Locale = Globalization.CultureInfo.CurrentCulture
            loSelectionTable.Columns.Add(Strings.File, GetType(String))
            loSelectionTable.Columns.Add(Strings.Basis, GetType(String))
            ' The unit in the header is picked by the same UsingMetric test that formats each
            ' row's sample interval, so the header unit and the cell values stay in agreement.
            If Workspace.Project.UsingMetric.GetValue = True Then
                loSelectionTable.Columns.Add(Strings.SampleInterval & UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(String))
            Else
                loSelectionTable.Columns.Add(Strings.SampleInterval & UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(String))
            End If

            Dim loSelection As ExpandedSelection

            Dim llRow As Data.DataRow
            For Each loProfile In aoAnalysis.SelectedProfiles
                loSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
                llRow = loSelectionTable.Rows.Add()
                llRow.Item(0) = loSelection.File.Name
                llRow.Item(1) = loProfile.IsReference.ToString()
                If Workspace.Project.UsingMetric.GetValue = True Then
                    llRow.Item(2) = loSelection.File.SampleInterval.ToString(eUnit.Meters)
                Else
                    llRow.Item(2) = loSelection.File.SampleInterval.ToString(eUnit.Feet)
                End If
            Next

            Return loSelectionTable

        End Function

        ''' <summary>
        ''' The four label rows are always present. Value cells are filled only once the analysis
        ''' has run, so an unanalyzed report lists the labels with blank values.
        ''' </summary>
        Public Shared Function CreateSummaryTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PB.Analysis) As Data.DataTable
            Dim loResultTable As New Data.DataTable
            loResultTable.Locale = Globalization.CultureInfo.CurrentCulture
            loResultTable.Columns.Add(Strings.Result, GetType(String))
            loResultTable.Columns.Add(Strings.Value, GetType(String))

            Dim llRow As Data.DataRow
            llRow = loResultTable.Rows.Add()
            llRow.Item(0) = Strings.Bias
            llRow = loResultTable.Rows.Add()
            llRow.Item(0) = Strings.Precision
            llRow = loResultTable.Rows.Add()
            llRow.Item(0) = Strings.BiasClassification
            llRow = loResultTable.Rows.Add()
            llRow.Item(0) = Strings.PrecisionClassification
            If aoAnalysis.Analyzed Then
                ' Rows are addressed by position, so this order must match the order in which the
                ' labels were added. Numbers use three decimals in the current culture, so a bias
                ' of 0.12345 shows as 0.123 in a culture with a dot separator.
                loResultTable.Rows(0).Item(1) = aoAnalysis.Results.Bias.GetValue.ToString("0.000", Globalization.CultureInfo.CurrentCulture)
                loResultTable.Rows(1).Item(1) = aoAnalysis.Results.Precision.GetValue.ToString("0.000", Globalization.CultureInfo.CurrentCulture)
                loResultTable.Rows(2).Item(1) = aoAnalysis.Results.BiasClassification.ToString
                loResultTable.Rows(3).Item(1) = aoAnalysis.Results.PrecisionClassification.ToString
            End If


            Return loResultTable

        End Function

        ''' <summary>
        ''' Writes a workbook with a Results sheet holding the summary table. The Finally block
        ''' disposes the table and the package on both success and failure.
        ''' </summary>
        Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PB.Analysis, ByVal asFolder As String) As ReportResults

            Dim lsFilename As String
            Dim loFileInfo As IO.FileInfo
            Dim loWorksheet As ExcelWorksheet

            Dim loPackage As New ExcelPackage
            Dim loDataTable As Data.DataTable = Nothing

            Dim loResults As New ReportResults

            Try
                ' The Results sheet and its data are added only when the analysis has run.
                If aoAnalysis.Analyzed Then
                    loWorksheet = loPackage.Workbook.Worksheets.Add(Strings.Results)
                    loDataTable = CreateSummaryTable(aoAnalysis)
                    ExcelHelpers.SaveDataTableToExcel(loDataTable, loWorksheet)
                End If

                lsFilename = CreateResultFilename(asFolder, eAnalysisType.PrecisionBias, Strings.Results, "xlsx")
                loFileInfo = New IO.FileInfo(lsFilename)
                loPackage.SaveAs(loFileInfo)

                loResults.Files.Add(lsFilename)

                loResults.Result = eReportStatus.Success

            Catch ex As Exception
                ' Excel failures go through ExcelHelpers.HandleException, while the text and PDF
                ' writers use the base HandleException.
                loResults.Result = ExcelHelpers.HandleException(ex)
            Finally
                loDataTable?.Dispose()
                loPackage?.Dispose()
            End Try

            Return loResults

        End Function

        ''' <summary>
        ''' Writes the summary table to a txt file even when the analysis has not run, in which case
        ''' only the labels appear. The file is added to the results only after the write succeeds.
        ''' </summary>
        Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PB.Analysis, ByVal asFolder As String) As ReportResults

            Dim lsFilename As String
            Dim loSW As IO.StreamWriter = Nothing
            Dim loResults As New ReportResults

            Try
                lsFilename = CreateResultFilename(asFolder, eAnalysisType.PrecisionBias, Strings.Results, "txt")
                ' Passing False overwrites any existing file of the same name instead of appending
                ' to it.
                loSW = New StreamWriter(lsFilename, False)
                Utils.SaveDataTableToStream(CreateSummaryTable(aoAnalysis), loSW)
                loResults.Files.Add(lsFilename)
                loResults.Result = eReportStatus.Success
            Catch ex As Exception
                loResults.Result = HandleException(ex)
            Finally
                ' Close is skipped when the writer was never created or its stream is already
                ' gone, as happens after a StreamWriter has been closed.
                If loSW IsNot Nothing AndAlso loSW.BaseStream IsNot Nothing Then
                    loSW.Close()
                End If
            End Try
            Return loResults
        End Function

        ''' <summary>
        ''' Lays out the page in order: a title heading, the selection table, the summary table when
        ''' analyzed, then the header and footers, and finally saves. The grid wrapper is reused for
        ''' both tables and disposed with the document in Finally.
        ''' </summary>
        Private Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PB.Analysis, ByVal asFolder As String) As ReportResults

            Dim lsFilename As String
            Dim loPDF As PdfDocument = Nothing
            Dim loPdfTable As PdfTable = Nothing
            Dim loResults As New ReportResults

            Try
                loPdfTable = New PdfTable

                loPDF = New PdfDocument(0.5)
                loPDF.AddPage()

                loPDF.Title = Strings.ReportTitle

                loPDF.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisPB, eStyle.Heading1, True)
                loPDF.MoveDown()

                loPDF.AddParagraph(Strings.Selections, eStyle.Heading2, True)
                ' Changes are made between SuspendRedraw and ResumeRedraw. Rows.Fixed = 1 turns
                ' the first row into the column header, and Cols.Fixed = 0 leaves no header
                ' column.
                With loPdfTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .DataSource = CreateSelectionTable(aoAnalysis)
                    ' The last column, the sample interval, is right-aligned and the others stay
                    ' left-aligned.
                    .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loPDF.MoveDown()
                loPDF.AddTable(loPdfTable.GridEx)

                ' The summary table is added only after analysis has run. Reset clears the grid
                ' only after the selection grid has already been passed to AddTable, so the same
                ' grid can then be reused.
                If aoAnalysis.Analyzed Then
                    loPDF.MoveDown()
                    loPdfTable.Reset()
                    With loPdfTable.GridEx
                        .SuspendRedraw()
                        .AutoGenerateColumns = True
                        .SetWidth(3)
                        .AutoResize = False
                        .Rows.Fixed = 1
                        .Cols.Fixed = 0
                        .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                        .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                        .DataSource = CreateSummaryTable(aoAnalysis)
                        .AutoSizeCols()
                        .AutoSizeHeight()
                        .ResumeRedraw()
                    End With
                    loPDF.Move(0, 12)
                    loPDF.AddTable(loPdfTable.GridEx)
                End If
                ' The project title goes in the header, aligned Far. The two footers are the
                ' product name and version aligned Near and the current time aligned Far, and
                ' AddFooters is called once all content and footers are in place.
                loPDF.AddHeader(Workspace.Project.Title, StringAlignment.Far)
                loPDF.AddFooter("ZaldaTix " & VersionText, StringAlignment.Near)
                ' The "f" pattern gives the full date with the short time in the current culture.
                loPDF.AddFooter(Date.Now.ToString("f", Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)
                loPDF.AddFooters()

                ' The file name is built the same way as the Excel and text outputs, with only the
                ' extension different.
                lsFilename = CreateResultFilename(asFolder, eAnalysisType.PrecisionBias, Strings.Results, "pdf")
                loPDF.Save(lsFilename)

                loResults.Files.Add(lsFilename)
                loResults.Result = eReportStatus.Success

            Catch ex As Exception
                loResults.Result = HandleException(ex)
            Finally
                loPdfTable?.Dispose()
                loPDF?.Dispose()
            End Try

            Return loResults

        End Function

    End Class

End Namespace

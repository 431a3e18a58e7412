' Produces the APS analysis report files for a project. CreateReport takes the APS analysis out of
' the project and hands the requested report type to the Excel, text or PDF writer. Each writer
' builds its tables through Tables and writes its files into the given folder under names from
' ReportUtils.CreateResultFilename. Every path written is recorded in a ReportResults, and
' detailed output adds files for each non-reference selected profile. Exceptions are caught inside
' each writer and turned into the result status, and Finally blocks release whatever table,
' package, stream or document is still held.
Imports System
Imports System.Data
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.APS
Imports ZaldaTix.Languages
Imports C1.Win.C1FlexGrid
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win

Namespace Analyses.APS
  ''' <summary>
  ''' Supplies the APS reports through the inherited ReportGenerator contract, with the supported
  ''' formats listed in the inherited AllowedReports collection.
  ''' </summary>
  Public NotInheritable Class APSGenerator
    Inherits ReportGenerator

    Public Sub New()
      ' Registers exactly the five types CreateReport handles; there is no detailed PDF, which is
      ' why the PDF writer takes no detail flag.
      Me.AllowedReports.Add(eReportType.SummaryPDF)
      Me.AllowedReports.Add(eReportType.SummaryXLS)
      Me.AllowedReports.Add(eReportType.SummaryTXT)
      Me.AllowedReports.Add(eReportType.DetailedXLS)
      Me.AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
      ' The cast sits outside any Try, so an APS entry of another type throws InvalidCastException
      ' to the caller instead of becoming a report status.
      Dim loAnalysis As ZaldaTix.Common.Analyses.APS.Analysis = DirectCast(aoProject.Analyses(eAnalysisType.APS), ZaldaTix.Common.Analyses.APS.Analysis)
      Select Case aiType
        ' Detailed and summary variants of one format share a writer and differ only in the detail
        ' flag.
        Case eReportType.DetailedTXT : Return APSGenerator.ToTextFiles(loAnalysis, asFolder, True)
        Case eReportType.SummaryTXT : Return APSGenerator.ToTextFiles(loAnalysis, asFolder, False)
        Case eReportType.DetailedXLS : Return APSGenerator.ToExcel(loAnalysis, asFolder, True)
        Case eReportType.SummaryXLS : Return APSGenerator.ToExcel(loAnalysis, asFolder, False)
        Case eReportType.SummaryPDF : Return APSGenerator.ToPDF(loAnalysis, asFolder)
        ' Any other type returns Nothing rather than a ReportResults with a failure status, so
        ' callers must test for Nothing.
        Case Else : Return Nothing
      End Select
    End Function

    ' Makes an analysis report in MS excel format.
    <SuppressMessage("Microsoft.Naming", "CA1726"), _
     SuppressMessage("Microsoft.Performance", "CA1800"), _
     SuppressMessage("Microsoft.Performance", "CA1811")> _
    Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis, _
                                    ByVal asFolder As String, _
                                    ByVal abDetailed As Boolean) _
                                    As ReportResults
      Dim loData As DataTable = Nothing
      Dim loPackage As ExcelPackage = Nothing
      Dim loResults As New ReportResults
      Try
        ' When the analysis is not analyzed, no workbook is written and the result is still
        ' Success with an empty file list.
        If aoAnalysis.Analyzed Then
          ' the summary table is a user facing name, so pass along the
          ' text to use instead of the centerline profile symbol.
          loData = Tables.CreateSummaryTable(aoAnalysis, " ")
          ' Dropping the first column keeps it out of the workbook entirely, whereas the PDF keeps
          ' that column and hides it.
          loData.Columns.RemoveAt(0)
          Dim lsFile As String

          loPackage = New ExcelPackage
          Dim loSummarySheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(Strings.Summary)
          ExcelHelpers.SaveDataTableToExcel(loData, loSummarySheet)

          lsFile = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.APS, Strings.Summary, "xlsx")
          Dim loFile As New System.IO.FileInfo(lsFile)
          ' The summary workbook has a single sheet and is saved before any detailed workbook is
          ' built.
          loPackage.SaveAs(loFile)
          ' Disposing right after the save lets loPackage hold the next workbook; the Finally
          ' block covers a package left open when a later step throws.
          loPackage.Dispose()
          loData.Dispose()
          loResults.Files.Add(lsFile)

          If abDetailed Then

            ' Writes one workbook per non-reference selection, each with correlation, shifted and
            ' filtered sheets. For example, with profiles A (reference), B and C, two workbooks
            ' are added after the summary, three files in all.
            For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
              If Not loSelection.IsReference.GetValue Then

                loPackage = New ExcelPackage
                Dim loCorrSheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.Correlation))
                ExcelHelpers.ChartTableToExcel(Tables.CreateCorrelationTable(aoAnalysis), loCorrSheet)
                Dim loElevSheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.Shifted))
                ExcelHelpers.ChartTableToExcel(Tables.CreateElevationTable(aoAnalysis), loElevSheet)
                Dim loSlopeSheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.Filtered))
                ExcelHelpers.ChartTableToExcel(Tables.CreateSlopeTable(aoAnalysis), loSlopeSheet)

                ' The selection is part of the file name, which keeps each profile's workbook
                ' separate.
                lsFile = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.APS, loSelection, True, "xlsx")
                loFile = New System.IO.FileInfo(lsFile)
                loPackage.SaveAs(loFile)
                loPackage.Dispose()
                loResults.Files.Add(lsFile)
              End If
            Next

          End If
        End If
        ' Success is set only after every file is written. Files saved before an exception stay
        ' listed in Files.
        loResults.Result = eReportStatus.Success

      Catch loEx As Exception
        ' Excel failures are mapped by ExcelHelpers.HandleException, while the text and PDF
        ' writers use ReportUtils.HandleException.
        loResults.Result = ExcelHelpers.HandleException(loEx)
      Finally
        If Not loData Is Nothing Then
          loData.Dispose()
        End If
        If Not loPackage Is Nothing Then
          loPackage.Dispose()
        End If
      End Try
      Return loResults
    End Function

    ' Save the APS report information to text files
    Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis, _
                                        ByVal asFolder As String, _
                                        ByVal abDetailed As Boolean) _
                                        As ReportResults
      Dim loData As DataTable = Nothing
      Dim loStream As StreamWriter = Nothing
      Dim loResults As New ReportResults
      Dim lsFileName As String
      Try
        ' As in the Excel writer, an unanalyzed analysis writes no files but still ends with
        ' Success.
        If aoAnalysis.Analyzed Then
        ' Summary table
        ' the summary table is a user facing name, so pass along the
        ' text to use instead of the centerline profile symbol.
        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.APS, Strings.Summary, "txt")
        ' The False argument overwrites an existing file of the same name instead of appending to
        ' it.
        loStream = New StreamWriter(lsFileName, False)
        loData = Tables.CreateSummaryTable(aoAnalysis, " ")
        ' Dropping the same column as the Excel writer keeps the text and workbook summaries
        ' aligned.
        loData.Columns.RemoveAt(0)
        Utils.SaveDataTableToStream(loData, loStream)
        loStream.Close()
        loData.Dispose()
        loResults.Files.Add(lsFileName)

        ' Other tables
        If abDetailed Then
          ' Correlation tables
          For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
            If Not loSelection.IsReference.GetValue Then
              lsFileName = ReportUtils.CreateResultFilename(asFolder, _
                                                            eAnalysisType.APS, _
                                                            loSelection, _
                                                            True, _
                                                            Strings.Correlation, _
                                                            "txt")
              ' Each writer is closed before the next is opened, so at most one file is open at a
              ' time.
              loStream = New StreamWriter(lsFileName, False)
              Tables.CreateCorrelationTable(aoAnalysis).ToTextWriter(loStream)
              loStream.Close()
              loResults.Files.Add(lsFileName)
            End If
          Next

          For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
            If Not loSelection.IsReference.GetValue Then
              lsFileName = ReportUtils.CreateResultFilename(asFolder, _
                                                            eAnalysisType.APS, _
                                                            loSelection, _
                                                            True, _
                                                            Strings.Elevation, _
                                                            "txt")
              loStream = New StreamWriter(lsFileName, False)
              Tables.CreateElevationTable(aoAnalysis).ToTextWriter(loStream)
              loStream.Close()
              loResults.Files.Add(lsFileName)
            End If
          Next

          For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
            If Not loSelection.IsReference.GetValue Then
              lsFileName = ReportUtils.CreateResultFilename(asFolder, _
                                                            eAnalysisType.APS, _
                                                            loSelection, _
                                                            True, _
                                                            Strings.Slope, _
                                                            "txt")
              loStream = New StreamWriter(lsFileName, False)
              Tables.CreateSlopeTable(aoAnalysis).ToTextWriter(loStream)
              loStream.Close()
              loResults.Files.Add(lsFileName)
            End If
          Next
        End If 'abDetailed
        End If ' Analyzed
        loResults.Result = eReportStatus.Success

      Catch loEx As Exception
        loResults.Result = ReportUtils.HandleException(loEx)
      Finally
        If Not loData Is Nothing Then
          loData.Dispose()
        End If
        ' A writer already closed on the normal path no longer has a BaseStream, so only a writer
        ' left open by an exception is closed here.
        If loStream IsNot Nothing AndAlso loStream.BaseStream IsNot Nothing Then
          loStream.Close()
        End If
      End Try
      Return loResults
    End Function

    ' Makes an analysis report in PDF format.
    Public Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis, _
                                 ByVal asFolder As String) _
                                 As ReportResults
      Dim loData As PdfTable = Nothing
      Dim loTable As DataTable = Nothing
      Dim loDoc As PdfDocument = Nothing
      Dim loResults As New ReportResults()
      Try
        ' Table
        loData = New PdfTable()

        ' Document
        loDoc = New PdfDocument(0.5F)
        loDoc.AddPage()

        ' Title
        loDoc.Title = Strings.ReportTitle

        ' Information
        loDoc.AddParagraph(Strings.Analysis + ": " + Strings.AnalysisAPS, _
                           eStyle.Heading1, _
                           True)
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.Inputs, eStyle.Heading2, True)
        loDoc.MoveDown()
        ' The label carries the unit in parentheses before the colon, followed by the offset
        ' value.
        loDoc.AddParagraph(Strings.MaximumOffset & aoAnalysis.MaximumOffset.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MaximumOffset.ToString(), eStyle.Normal)
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.ProfileLocation & ": " & aoAnalysis.ProfileLocation.ToString(), eStyle.Normal)
        ' When decimation is on its factor is printed; when it is off, the flag itself is printed
        ' instead, so exactly one decimation line appears. Interval adjustment below follows the
        ' same pattern.
        If aoAnalysis.UseDecimation.GetValue Then
          loDoc.MoveDown()
          loDoc.AddParagraph(Strings.DecimationFactor & ": " & aoAnalysis.DecimationFactor.ToString(), eStyle.Normal)
        Else
          loDoc.MoveDown()
          loDoc.AddParagraph(Strings.UseDecimation & ": " & aoAnalysis.UseDecimation.ToString(), eStyle.Normal)
        End If
        If aoAnalysis.UseIntervalAdjustment.GetValue Then
          loDoc.MoveDown()
          loDoc.AddParagraph(Strings.IntervalAdjustment & ": " & aoAnalysis.IntervalAdjustment.ToString(), eStyle.Normal)
        Else
          loDoc.MoveDown()
          loDoc.AddParagraph(Strings.UseIntervalAdjustment & ": " & aoAnalysis.UseIntervalAdjustment.ToString(), eStyle.Normal)
        End If
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.UsePadding & ": " & aoAnalysis.UsePadding.ToString(), eStyle.Normal)
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.UseUpsampling & ": " & aoAnalysis.UseUpsampling.ToString(), eStyle.Normal)
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.BasisFilter & ": " & aoAnalysis.BasisFilter.ToString(), eStyle.Normal)
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.ComparisonFilter & ": " & aoAnalysis.CompFilter.ToString(), eStyle.Normal)

        ' Selections
        loDoc.MoveDown()
        loDoc.AddParagraph(Strings.Selections, eStyle.Heading2, True)
        ' The selection table is laid out on the PdfTable's grid with redraw suspended, then the
        ' finished grid is handed to AddTable.
        With loData.GridEx
          .SuspendRedraw()
          ' set up auto column creation
          .AutoGenerateColumns = True
          .SetWidth(7)
          .AutoResize = False
          ' number of rows for column headers
          .Rows.Fixed = 1
          ' With no fixed columns, column 0 is a data column, so both its header and body text are
          ' left-aligned.
          .Cols.Fixed = 0
          ' Left align fixed cells
          .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
          .Cols(0).TextAlign = TextAlignEnum.LeftTop
          .DataSource = Tables.CreateSelectionTable(aoAnalysis)
          ' Right align the last column of data for alignment.
          .Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
          .AutoSizeCols()
          .AutoSizeHeight()
          .ResumeRedraw()
        End With

        loDoc.MoveDown()
        ' The table is added before the grid is reset and rebound, because the same grid is reused
        ' for the summary table.
        loDoc.AddTable(loData.GridEx)

        ' Summary
        If aoAnalysis.Analyzed Then
          loDoc.MoveDown()
          loDoc.AddParagraph(Strings.Results, eStyle.Heading2, True)
          loTable = Tables.CreateSummaryTable(aoAnalysis, " ")
          With loData.GridEx
            .SuspendRedraw()
            ' Reset clears the selection layout, which is why every grid setting is applied again
            ' below before binding the summary.
            loData.Reset()

            .AutoGenerateColumns = True
            .SetWidth(7)
            .AutoResize = False
            .Rows.Fixed = 1
            .Cols.Fixed = 0
            .DataSource = loTable
            ' Column formats are updated after binding so they apply to the summary's generated
            ' columns.
            .UpdateColumnFormats()

            ' We can hide the first column in the summary table
            ' because we display the APS values in separate sub-reports
            .Cols(0).Visible = False

            .AutoSizeCols()
            .AutoSizeHeight()
            .ResumeRedraw()
          End With

          loDoc.MoveDown()
          loDoc.AddTable(loData.GridEx)

        End If ' Analyzed

        ' Footer information.
        loDoc.AddHeader(Workspace.Project.Title, StringAlignment.Far)
        loDoc.AddFooter("ZaldaTix " & ReportUtils.VersionText, StringAlignment.Near)
        ' The "f" format gives the full date with short time in the current culture.
        loDoc.AddFooter(DateTime.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
        ' The footers are applied only after both have been registered.
        loDoc.AddFooters()

        ' Save the report
        Dim lsFile As String
        lsFile = ReportUtils.CreateResultFilename(asFolder, _
                                                  eAnalysisType.APS, _
                                                  Strings.Results, _
                                                  "pdf")
        ' Unlike the Excel and text summaries, the PDF file name uses the Results string rather
        ' than Summary.
        loDoc.Save(lsFile)
        loResults.Files.Add(lsFile)
        loResults.Result = eReportStatus.Success
      Catch loEx As Exception
        loResults.Result = ReportUtils.HandleException(loEx)
      Finally
        ' The summary table was bound as the grid's data source and is released here with the
        ' other objects.
        If Not loTable Is Nothing Then
          loTable.Dispose()
        End If
        If Not loData Is Nothing Then
          loData.Dispose()
        End If
        If Not loDoc Is Nothing Then
          loDoc.Dispose()
        End If
      End Try
      Return loResults
    End Function

  End Class
End Namespace

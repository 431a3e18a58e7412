' Writes the results of an RSE analysis as text files, an Excel workbook or a PDF report.
' CreateReport picks a writer by report type, and each writer returns a ReportResults holding the
' files it wrote and a status. The writers build their content per selected profile from two
' sources: CreateResultsTable, which gives one row per deviation segment, and, for detailed
' output, CollectDeviationResults, which gives location and deviation series. Every writer catches
' any exception, logs it to the application event log and reports a failure status instead of
' rethrowing.
Imports System.Drawing
Imports System.IO
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Reports.My.Resources
Imports ZaldaTix.Win.Analyses
Imports LORDATIX.Reports
Imports LORDATIX.UI.Win
Namespace Analyses

	Public NotInheritable Class RSEGenerator
		Inherits ReportGenerator


		''' <summary>
		''' Registers the five report types this generator accepts; PDF is offered only as a
		''' summary, so there is no detailed PDF path.
		''' </summary>
		Public Sub New()
			AllowedReports.Add(eReportType.SummaryPDF)
			AllowedReports.Add(eReportType.SummaryXLS)
			AllowedReports.Add(eReportType.SummaryTXT)
			AllowedReports.Add(eReportType.DetailedXLS)
			AllowedReports.Add(eReportType.DetailedTXT)
		End Sub


		''' <summary>
		''' Detailed types pass True so that the writer also emits the full deviation series, while
		''' summary types write only the defective-segment tables; the PDF writer has no such
		''' switch.
		''' </summary>
		Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
			Dim loResults As ReportResults
			' The analysis is looked up on the project by its RSE type key, and every writer below
			' reads its selections and results from that instance.
			Dim loAnalysis As RSE.Analysis = aoProject.Analyses.Item(AnalysisType.eAnalysisType.RSE)
			Select Case aiType
				Case eReportType.DetailedTXT
					loResults = ToTextFiles(loAnalysis, asFolder, True)
				Case eReportType.DetailedXLS
					loResults = ToExcel(loAnalysis, asFolder, True)
				Case eReportType.SummaryPDF
					loResults = ToPDF(loAnalysis, asFolder)
				Case eReportType.SummaryTXT
					loResults = ToTextFiles(loAnalysis, asFolder, False)
				Case eReportType.SummaryXLS
					loResults = ToExcel(loAnalysis, asFolder, False)
			End Select
			Return loResults
		End Function


		''' <summary>
		''' Builds one row per deviation segment of the selection named by asKey. Segment indices
		''' are relative to the section, so the section's StartIndex is added before reading the
		''' file's location arrays. For example, if the section starts at sample 1000 and a segment
		''' starts at index 25, the start location is read from sample 1025.
		''' </summary>
		Public Shared Function CreateResultsTable(ByVal aoAnalysis As RSE.Analysis, ByVal asKey As String, ByVal asHeaderSeparator As String) As DataTable
			Dim loTable As DataTable = New DataTable
			Dim loSelected As ExpandedSelection
			loTable.Locale = Globalization.CultureInfo.CurrentCulture
			loTable.Columns.Add(cx.ccAbsStart, GetType(Single))
			loTable.Columns.Add(cx.ccAbsStop, GetType(Single))
			loTable.Columns.Add(cx.ccDeviationTitle, GetType(Single))
			' Each caption joins a label, the caller's separator and a unit, so every writer can
			' choose how the header text is split.
			loTable.Columns.Item(0).Caption = Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText
			loTable.Columns.Item(1).Caption = Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText
			loTable.Columns.Item(2).Caption = Strings.Deviation & asHeaderSeparator & aoAnalysis.DeviationThreshold.Unit.ToString(LORDATIX.eUnitFormat.Units)
			Dim loFormat As Globalization.NumberFormatInfo
			' Milepost locations get a format built from the fixed argument 4, while distances get
			' one built from the project's distance unit; the chosen format is attached to both
			' location columns under key 0.
			If Application.Project.UsingMileposts.GetValue Then
				loFormat = Utils.CreateNumberFormatInfo(4)
			Else
				loFormat = Utils.CreateNumberFormatInfo(Application.Project.DistanceUnit)
			End If
			loTable.Columns.Item(0).ExtendedProperties.Add(0, loFormat)
			loTable.Columns.Item(1).ExtendedProperties.Add(0, loFormat)
			loTable.Columns.Item(2).ExtendedProperties.Add(0, aoAnalysis.DeviationThreshold.DisplayFormat)
			' When the analysis has not been run, the table still has its three columns and
			' captions but no rows.
			If aoAnalysis.Analyzed Then
				loSelected = aoAnalysis.SelectedProfiles.Item(asKey).Expand(aoAnalysis.FilesReadOnly)
				Dim liStartIndex As Integer = loSelected.Section.StartIndex
				Dim loStats As SegmentStats
				For Each loStats In aoAnalysis.Results.Item(asKey).DeviationSegments
					Dim loRow As DataRow = loTable.Rows.Add
					If Application.Project.UsingMileposts.GetValue Then
						loRow.Item(0) = loSelected.File.Mileposts.GetValue(liStartIndex + loStats.StartIndex.GetValue)
						loRow.Item(1) = loSelected.File.Mileposts.GetValue(liStartIndex + loStats.StopIndex.GetValue)
					Else
						loRow.Item(0) = loSelected.File.Distance.GetValue(liStartIndex + loStats.StartIndex.GetValue)
						loRow.Item(1) = loSelected.File.Distance.GetValue(liStartIndex + loStats.StopIndex.GetValue)
					End If
					loRow.Item(2) = loStats.Value.GetValue
				Next
			End If
			Return loTable
		End Function


		''' <summary>
		''' Produces one string row per selected profile (file, profile, section and wavelength
		''' filter) for the inputs section of the PDF.
		''' </summary>
		Private Shared Function CreateSelectionTable(ByVal aoAnalysis As RSE.Analysis) As DataTable
			Dim loTable As DataTable = New DataTable
			loTable.Locale = Globalization.CultureInfo.CurrentCulture
			loTable.Columns.Add(Strings.File, GetType(String))
			loTable.Columns.Add(Strings.Profile, GetType(String))
			loTable.Columns.Add(Strings.Section, GetType(String))
			loTable.Columns.Add(Strings.Filter, GetType(String))
			Dim loSelection As SelectedProfile
			For Each loSelection In aoAnalysis.SelectedProfiles
				Dim loSelected As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
				Dim loRow As DataRow = loTable.Rows.Add
				loRow.Item(0) = loSelected.File.Name
				loRow.Item(1) = loSelected.Profile.Name.ToString
				loRow.Item(2) = loSelected.Section.Name
				loRow.Item(3) = loSelection.WavelengthFilterInputs.ToString
			Next
			Return loTable
		End Function


		''' <summary>
		''' Appends two columns per selection in a fixed order, first the locations over the
		''' uncropped start/stop range and then the cropped deviation values. Titles and Values are
		''' added in pairs so that entry i of each describes the same column; with two selections,
		''' for example, the table gets four columns.
		''' </summary>
		Private Shared Sub CollectDeviationResults(ByVal aoAnalysis As RSE.Analysis, ByVal aoTable As ChartTable)
			For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
				Dim loSelected As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
				Dim loResults As RSE.Result = aoAnalysis.Results.Item(loSelection.Key)
				aoTable.Titles.Add(loSelected.Title & cx.ccPipeTitle & Application.Project.LocationText)
				aoTable.Values.Add(Globals.GetLocations(loSelected.File, loResults.UncroppedStartIndex.GetValue, loResults.UncroppedStopIndex.GetValue))
				aoTable.Titles.Add(loSelected.Title & cx.ccPipeTitle & Strings.SurfaceDeviation & aoAnalysis.DeviationThreshold.Unit.ToString(LORDATIX.eUnitFormat.Symbols))
				aoTable.Values.Add(loResults.DeviationCropped.GetValues)
			Next
		End Sub


		''' <summary>
		''' Detailed output first adds a worksheet holding the deviation series. All selections then
		''' share one defective-segments sheet, each block being a title row followed by that
		''' selection's table.
		''' </summary>
		Private Shared Function ToExcel(ByVal aoAnalysis As RSE.Analysis, ByVal asFolder As String, ByVal abAllResults As Boolean) As ReportResults
			Dim loTable As DataTable
			Dim loPackage As ExcelPackage = New ExcelPackage
			Dim loResults As ReportResults = New ReportResults
			Try
				If aoAnalysis.Analyzed Then
					If abAllResults Then
						Dim loCharts As ChartTable = New ChartTable
						CollectDeviationResults(aoAnalysis, loCharts)
						Dim loWorksheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(Strings.SurfaceDeviation)
						Utils.ChartTableToExcel(loCharts, loWorksheet)
					End If
					Dim loFullWorksheet As ExcelWorksheet = loPackage.Workbook.Worksheets.Add(Strings.DefectiveSegments)
					For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
						loTable = CreateResultsTable(aoAnalysis, loSelection.Key, cx.ccPipeTitleFull)
						' A Dimension of Nothing means the sheet is still empty, so the first
						' title goes in cell A1. Later titles start two rows below the last used
						' row, leaving one blank row; if the previous block ends at row 10, the
						' next title lands on row 12.
						If loFullWorksheet.Dimension Is Nothing Then
							loFullWorksheet.Cells(1, 1).Value = loSelection.Expand(aoAnalysis.FilesReadOnly).Title
						Else
							loFullWorksheet.Cells(loFullWorksheet.Dimension.End.Row + 2, 1).Value = loSelection.Expand(aoAnalysis.FilesReadOnly).Title
						End If
						Utils.SaveDataTableToExcel(loTable, loFullWorksheet)
						loTable.Dispose()
					Next
				End If
				' The workbook is saved even when the analysis has not been run, in which case it
				' has no worksheets.
				Dim lsFile As String = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.RSE, Strings.Results, cx.ccXLSX)
				Dim loInfo As FileInfo = New FileInfo(lsFile)
				loPackage.SaveAs(loInfo)
				loResults.Files.Add(lsFile)
				loResults.Result = eReportStatus.Success
			Catch loEx As Exception
				' The row-limit case is recognised by comparing the exception message with a
				' constant, which gives callers a separate status from a general failure.
				If loEx.Message = cx.ccExcelRowLimitExceeded Then
					loResults.Result = eReportStatus.ExcelRowLimitExceeded
				Else
					loResults.Result = eReportStatus.Failed
				End If
				Application.EventLog.AddError(loEx)
			Finally
				loTable?.Dispose()
				loPackage?.Dispose()
			End Try
			Return loResults
		End Function


		''' <summary>
		''' Detailed output writes a single deviation file, and then one defective-segments file is
		''' written per selection, its name derived from that selection. Each writer is closed right
		''' after use, so the files are complete before they are listed in the results.
		''' </summary>
		Private Shared Function ToTextFiles(ByVal aoAnalysis As RSE.Analysis, ByVal asFolder As String, ByVal abAllResults As Boolean) As ReportResults
			Dim loTable As DataTable
			Dim loStream As StreamWriter
			Dim loResults As ReportResults = New ReportResults
			Try
				If abAllResults Then
					Dim lsFile As String = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.RSE, Strings.SurfaceDeviation, cx.ccTXT)
					Dim loCharts As ChartTable = New ChartTable
					CollectDeviationResults(aoAnalysis, loCharts)
					loStream = New StreamWriter(lsFile, False)
					loCharts.ToTextWriter(loStream)
					loStream.Close()
					loResults.Files.Add(lsFile)
				End If
				For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
					Dim lsFile As String = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.RSE, loSelection, True, Strings.DefectiveSegments, cx.ccTXT)
					loTable = CreateResultsTable(aoAnalysis, loSelection.Key, cx.ccPipeTitleFull)
					loStream = New StreamWriter(lsFile, False)
					Utils.SaveDataTableToStream(loTable, loStream)
					loStream.Close()
					loTable.Dispose()
					loResults.Files.Add(lsFile)
				Next
				loResults.Result = eReportStatus.Success
			Catch loEx As Exception
				loResults.Result = eReportStatus.Failed
				Application.EventLog.AddError(loEx)
			Finally
				loTable?.Dispose()
				' After a normal close the writer's BaseStream is Nothing, so this only closes a
				' writer left open by an exception partway through a write.
				If (loStream IsNot Nothing) AndAlso (loStream.BaseStream IsNot Nothing) Then loStream.Close()
			End Try
			Return loResults
		End Function


		''' <summary>
		''' Lays out the PDF as a title, the inputs (straightedge length and deviation threshold
		''' with their unit symbols) and the selection table. When the analysis has run, it adds a
		''' chart image and then one page per selection with its segment table. A single PDFTable is
		''' reused throughout, and each grid change is bracketed by SuspendRedraw and ResumeRedraw.
		''' </summary>
		Private Shared Function ToPDF(ByVal aoAnalysis As RSE.Analysis, ByVal asFolder As String) As ReportResults
			Dim loResults As ReportResults = New ReportResults
			Dim loReport As PDF.PDFDocument
			Dim loTable As PDF.PDFTable
			Dim loChart As ChartEx
			Try
				loChart = New ChartEx
				loTable = New PDF.PDFTable
				loTable.GridEx.AutoGenerateColumns() = True
				loTable.GridEx.SetWidth(7)
				loTable.GridEx.AutoResize() = False
				loTable.GridEx.Rows.Fixed() = 1
				loTable.GridEx.Cols.Fixed() = 0
				loReport = New PDF.PDFDocument(0.5F)
				loReport.AddPage()
				loReport.Title() = Strings.ReportTitle
				loReport.AddParagraph(Strings.Analysis & cx.ccColonSpace & Strings.AnalysisStraightedge, PDF.eStyle.Title, True)
				loReport.MoveDown()
				loReport.AddParagraph(Strings.Inputs, PDF.eStyle.Heading2, True)
				loReport.MoveDown()
				loReport.AddParagraph(Strings.StraightEdgeLength & aoAnalysis.StraightedgeLength.Unit.ToString(LORDATIX.eUnitFormat.Symbols) & cx.ccColonSpace & aoAnalysis.StraightedgeLength.ToString, PDF.eStyle.HeadingBody)
				loReport.MoveDown()
				loReport.AddParagraph(Strings.DeviationThreshold & aoAnalysis.DeviationThreshold.Unit.ToString(LORDATIX.eUnitFormat.Symbols) & cx.ccColonSpace & aoAnalysis.DeviationThreshold.ToString, PDF.eStyle.HeadingBody)
				loReport.MoveDown()
				loReport.AddParagraph(Strings.Selections, PDF.eStyle.Heading2, True)
				loTable.GridEx.SuspendRedraw()
				loTable.GridEx.AutoGenerateColumns() = True
				loTable.GridEx.SetWidth(7)
				loTable.GridEx.AutoResize() = False
				loTable.GridEx.Rows.Fixed() = 1
				loTable.GridEx.Cols.Fixed() = 0
				loTable.GridEx.Cols.Item(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
				loTable.GridEx.Cols.Item(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
				loTable.GridEx.DataSource() = CreateSelectionTable(aoAnalysis)
				loTable.GridEx.UpdateColumnFormats()
				loTable.GridEx.Cols.Item(loTable.GridEx.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
				loTable.GridEx.AutoSizeCols()
				loTable.GridEx.AutoSizeHeight()
				loTable.GridEx.ResumeRedraw()
				loReport.MoveDown()
				loReport.AddTable(loTable.GridEx)
				If aoAnalysis.Analyzed Then
					loReport.MoveDown()
					loReport.AddParagraph(Strings.Results, PDF.eStyle.Heading2, True)
					loChart.Reset()
					loChart.SetSize(7.25, 6)
					RSE.Charts.DrawChart(loChart, True)
					loReport.MoveDown()
					' The chart is rendered at 7.25 by 6 and inserted as a PNG image after an
					' extra downward move below the Results heading.
					loReport.Move(0, 12)
					loReport.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
					For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
						loTable.GridEx.SuspendRedraw()
						' Resetting clears the previous selection's grid, so the grid settings
						' must be applied again before the next data source is bound.
						loTable.Reset()
						loTable.GridEx.AutoGenerateColumns() = True
						loTable.GridEx.SetWidth(7)
						loTable.GridEx.AutoResize() = False
						loTable.GridEx.Rows.Fixed() = 1
						loTable.GridEx.Cols.Fixed() = 0
						loTable.GridEx.DataSource() = CreateResultsTable(aoAnalysis, loSelection.Key, cx.ccPipeTitleFull)
						loTable.GridEx.UpdateColumnFormats()
						' All three numeric columns (start, stop and deviation) are right-aligned
						' so that their values line up.
						loTable.GridEx.Cols.Item(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
						loTable.GridEx.Cols.Item(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
						loTable.GridEx.Cols.Item(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
						loTable.GridEx.AutoSizeCols()
						loTable.GridEx.ResumeRedraw()
						loReport.AddPage()
						loReport.AddParagraph(loSelection.Expand(aoAnalysis.FilesReadOnly).Title, PDF.eStyle.Heading, True)
						loReport.MoveDown()
						loReport.AddTable(loTable.GridEx)
					Next
				End If
				' The header and footers are registered only after every page exists; the footers
				' carry the product version on the left and the generation time, formatted with
				' the current culture, on the right.
				loReport.AddHeader(Application.Project.Title, StringAlignment.Far)
				loReport.AddFooter(cx.ccZaldaTix & Application.ProductVersion(False), StringAlignment.Near)
				loReport.AddFooter(DateTime.Now.ToString(cx.cc12HR, Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)
				loReport.AddFooters()
				Dim lsFilename As String = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.RSE, Strings.Results, cx.ccPDF)
				loReport.Save(lsFilename)
				loResults.Files.Add(lsFilename)
				loResults.Result = eReportStatus.Success
			Catch loEx As Exception
				Application.EventLog.AddError(loEx)
				loResults.Result = eReportStatus.Failed
			Finally
				' The table, chart and document are disposed whether or not the report was saved.
				loTable?.Dispose()
				loChart?.Dispose()
				loReport?.Dispose()
			End Try
			Return loResults
		End Function

	End Class

End Namespace

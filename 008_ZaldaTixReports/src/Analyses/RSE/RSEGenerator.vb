' Builds Rolling Straightedge report output for a project in PDF, Excel and text form.
' CreateReport picks the writer for the requested report type. The Excel and text writers produce
' files per selected profile, while the PDF writer assembles one document. All three writers take
' their rows from CreateResultsTable, which turns each profile's deviation segments into start and
' stop locations plus a deviation value. Detailed reports add the per-sample series from
' CollectDeviationResults, and each writer collects written file paths in a ReportResults, turning
' any exception into a status instead of rethrowing it.
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common.Analyses.RSE
Imports ZaldaTix.Languages
Imports LORDATIX
Imports LORDATIX.Properties
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports LORDATIX.Units

Namespace Analyses.RSE
	''' <summary>
	''' Sealed report generator whose work is done in shared helpers, so an instance carries only
	''' the allowed-report list filled by the constructor.
	''' </summary>
	Public NotInheritable Class RSEGenerator
		Inherits ReportGenerator

		Public Sub New()

			' Registers the five report types this generator accepts; CreateReport still returns
			' Nothing for any other type passed in.
			AllowedReports.Add(eReportType.SummaryPDF)
			AllowedReports.Add(eReportType.SummaryXLS)
			AllowedReports.Add(eReportType.SummaryTXT)
			AllowedReports.Add(eReportType.DetailedXLS)
			AllowedReports.Add(eReportType.DetailedTXT)

		End Sub

		Public Overrides Function CreateReport(ByVal aoProject As ZaldaTix.Common.Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
			Dim loResults As ReportResults
			Dim loAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis

			' Casts the project's straightedge analysis entry; if that entry is of another type
			' the cast throws before any report is started.
			loAnalysis = CType(aoProject.Analyses(eAnalysisType.RollingStraightedge), ZaldaTix.Common.Analyses.RSE.Analysis)

			Select Case aiType

				Case eReportType.DetailedTXT
					' The Boolean flag selects detailed output: True adds the per-sample deviation
					' series to the defective-segment output.
					loResults = ToTextFiles(aoProject, loAnalysis, asFolder, True)

				Case eReportType.DetailedXLS
					loResults = ToExcel(aoProject, loAnalysis, asFolder, True)

				Case eReportType.SummaryPDF
					loResults = ToPDF(loAnalysis, asFolder)

				Case eReportType.SummaryTXT
					loResults = ToTextFiles(aoProject, loAnalysis, asFolder, False)

				Case eReportType.SummaryXLS
					loResults = ToExcel(aoProject, loAnalysis, asFolder, False)

				' An unlisted type yields Nothing rather than a failed ReportResults, so callers
				' must check for Nothing.
				Case Else
					loResults = Nothing

			End Select

			Return loResults

		End Function

		''' <summary>
		''' Builds a three-column table (start location, stop location, deviation) for the one
		''' selected profile identified by asKey, with asHeaderSeparator placed between each caption
		''' text and its unit. All three output formats use this table, so column order and captions
		''' affect every report.
		''' </summary>
		Public Shared Function CreateResultsTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis,
		  ByVal asKey As String, ByVal asHeaderSeparator As String) As DataTable
			Dim liStartIndex As Integer
			Dim loTable As DataTable
			Dim loSelected As ExpandedSelection

			loTable = New DataTable
			loTable.Locale = Globalization.CultureInfo.CurrentCulture
			loTable.Columns.Add("Start", GetType(Double))
			loTable.Columns.Add("Stop", GetType(Double))
			loTable.Columns.Add("Deviation", GetType(Single))

			loTable.Columns(0).Caption = _
			  Strings.LocationStart & asHeaderSeparator &
			  aoAnalysis.UnitInfo.LocationText

			loTable.Columns(1).Caption = _
			  Strings.LocationStop & asHeaderSeparator &
			  aoAnalysis.UnitInfo.LocationText

			loTable.Columns(2).Caption = _
			  Strings.SurfaceDeviation & asHeaderSeparator &
			  aoAnalysis.DeviationThreshold.Unit.ToString(UnitFormat.ShortNameParantheses
			  )

			Dim loNumberFormat As Globalization.NumberFormatInfo
			' Mileposts get a fixed format argument of 4, while plain distances are formatted by
			' the project's distance unit; the formats are stored on each column under
			' Utils.EPND_TYPEFORMAT.
			If aoAnalysis.UnitInfo.UsingMileposts Then
				loNumberFormat = CreateNumberFormatInfo(4)
			Else
				loNumberFormat = _
				  CreateNumberFormatInfo(aoAnalysis.UnitInfo.DistanceUnit)
			End If
			loTable.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
			loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
			loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT,
			  aoAnalysis.DeviationThreshold.DisplayFormat)
			' When the analysis has not run, the table comes back with its columns and formats but
			' no rows.
			If aoAnalysis.Analyzed Then

				loSelected = aoAnalysis.SelectedProfiles(asKey).Expand(aoAnalysis.FilesReadOnly)
				' Segment indices are relative to the selected section, so the section's start
				' index is added to reach a sample in the whole file; a section starting at sample
				' 1000 with a segment starting at 25 reads the location at sample 1025.
				liStartIndex = loSelected.Section.StartIndex

				For Each loSegment As ZaldaTix.Common.SegmentStats In _
				  aoAnalysis.Results(asKey).DeviationSegments

					Dim loRow As DataRow = loTable.Rows.Add

					' Start and stop are read from the milepost array or the distance array
					' depending on the unit setting, matching the number format chosen above.
					If aoAnalysis.UnitInfo.UsingMileposts Then
						loRow(0) = loSelected.File.Mileposts.GetValue(
						  liStartIndex + loSegment.StartIndex.GetValue)
						loRow(1) = loSelected.File.Mileposts.GetValue(
						  liStartIndex + loSegment.StopIndex.GetValue)
					Else
						loRow(0) = loSelected.File.Distance.GetValue(
						  liStartIndex + loSegment.StartIndex.GetValue)
						loRow(1) = loSelected.File.Distance.GetValue(
						  liStartIndex + loSegment.StopIndex.GetValue)
					End If
					loRow(2) = loSegment.Value.GetValue

				Next

			End If

			Return loTable

		End Function

		''' <summary>
		''' One row per selected profile with its file, profile, section and wavelength filter
		''' inputs, used as the selections table in the PDF.
		''' </summary>
		Private Shared Function CreateSelectionTable(ByVal aoAnalysis _
		  As ZaldaTix.Common.Analyses.RSE.Analysis) As DataTable

			Dim loTable As DataTable

			loTable = New DataTable
			loTable.Locale = Globalization.CultureInfo.CurrentCulture
			loTable.Columns.Add(Strings.File, GetType(String))
			loTable.Columns.Add(Strings.Profile, GetType(String))
			loTable.Columns.Add(Strings.Section, GetType(String))
			loTable.Columns.Add(Strings.Filter, GetType(String))

			For Each loProfile As SelectedProfile _
			  In aoAnalysis.SelectedProfiles

				With loProfile.Expand(aoAnalysis.FilesReadOnly)
					Dim loRow As DataRow = loTable.Rows.Add

					loRow(0) = .File.Name
					loRow(1) = .Profile.Name.ToString
					loRow(2) = .Section.Name
					loRow(3) = loProfile.WavelengthFilterInputs.ToString
				End With

			Next

			Return loTable

		End Function

		''' <summary>
		''' Builds the two-column series for detailed reports: locations over the result's uncropped
		''' start-to-stop index range, and the cropped deviation values. Leave-out flags are marked
		''' over the same uncropped range, with the straightedge length passed in feet.
		''' </summary>
		Private Shared Function CollectDeviationResults(aAnalysis As Common.Analyses.RSE.Analysis, aSelection As ExpandedSelection, aUnits As UnitInformation) As ChartTable2


			Dim loChartTable = New ChartTable2()

			Dim loResult = aAnalysis.Results(aSelection.Key)

			loChartTable.Titles.Add(aUnits.LocationText)
			loChartTable.Values.Add(GetLocations(aSelection.File, loResult.UncroppedStartIndex.GetValue(), loResult.UncroppedStopIndex.GetValue(), aUnits))

			loChartTable.Titles.Add(Strings.SurfaceDeviation + aAnalysis.DeviationThreshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
			loChartTable.Values.Add(loResult.DeviationCropped.GetValues())

			loChartTable.LeaveOutStatus = Common.Utils.MarkLeaveOutsForAnalysisAsBoolean(aSelection.File, loResult.UncroppedStartIndex.GetValue(), loResult.UncroppedStopIndex.GetValue(), aAnalysis.StraightedgeLength.GetValue(eUnit.Feet))
			Return loChartTable

		End Function

		''' <summary>
		''' Writes one workbook per selected profile: a defective-segments sheet always, plus a
		''' surface-deviation sheet when abDetailed is set.
		''' </summary>
		Private Shared Function ToExcel(ByVal aProject As ZaldaTix.Common.Project,
		  ByVal aoAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis,
		  ByVal asFolder As String,
		  ByVal abDetailed As Boolean) As ReportResults

			Dim loAnalysisSheet As ExcelWorksheet
			Dim loUnits As UnitInformation
			Dim lsAnalysisName As String
			Dim loResults As ReportResults
			Dim loDataFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.DataFile)

			loUnits = aProject.CreateUnitInfo()
			lsAnalysisName = AnalysisType.ToShortString(eAnalysisType.RollingStraightedge)
			loDataFiles = aProject.Files.AsReadOnlyDictionary()

			loResults = New ReportResults

			Try
				For Each loSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles

					Dim loSelected = loSelectedProfile.Expand(loDataFiles)

					Dim loPackage = New ExcelPackage()

					Try

						loAnalysisSheet = loPackage.Workbook.Worksheets.Add(Strings.DefectiveSegments)
						Using loTable As DataTable = CreateResultsTable(aoAnalysis, loSelectedProfile.Key, " ")
							ExcelHelpers.SaveDataTableToExcel(loTable, loAnalysisSheet)
						End Using

						If abDetailed Then

							loAnalysisSheet = loPackage.Workbook.Worksheets.Add(Strings.SurfaceDeviation)
							ExcelHelpers.ChartTableToExcel3(CollectDeviationResults(aoAnalysis, loSelected, loUnits), loAnalysisSheet)

						End If

						' The filename combines folder, project title, analysis short name, file,
						' profile and section, so each selected profile gets its own workbook.
						Dim lsFilename = CreateResultFilename(asFolder, aProject.Title, lsAnalysisName, loSelected.File.Name,
														  loSelected.Profile.Name.GetValue, loSelected.Section.Name, True, Nothing, "xlsx")

						loPackage.SaveAs(New IO.FileInfo(lsFilename))
						loResults.Files.Add(lsFilename)

					Finally
						' Disposing in Finally releases the package even when building or saving
						' one workbook fails, before the outer Catch runs.
						loPackage?.Dispose()
					End Try

				Next

				loResults.Result = eReportStatus.Success

			Catch ex As Exception
				' An exception stops the loop; files saved before it stay listed in
				' loResults.Files while Result carries the status from the exception handler.
				loResults.Result = ExcelHelpers.HandleException(ex)
			End Try

			Return loResults

		End Function

		''' <summary>
		''' Always writes one defective-segments text file per selected profile; when abDetailed is
		''' set, a surface-deviation file per profile is written first in a separate pass.
		''' </summary>
		Private Shared Function ToTextFiles(ByVal aProject As ZaldaTix.Common.Project,
		  ByVal aoAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis,
		  ByVal asFolder As String,
		  ByVal abDetailed As Boolean) As ReportResults


			Dim loResult As ReportResults
			Dim loUnits As UnitInformation
			Dim lsAnalysisName As String
			Dim loDataFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.DataFile)

			loResult = New ReportResults()

			loUnits = aProject.CreateUnitInfo()
			lsAnalysisName = AnalysisType.ToShortString(eAnalysisType.RollingStraightedge)
			loDataFiles = aProject.Files.AsReadOnlyDictionary()

			Try
				If abDetailed Then

					For Each loSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles

						Dim loSelected = loSelectedProfile.Expand(loDataFiles)
						Dim loResults = CollectDeviationResults(aoAnalysis, loSelected, loUnits)

						Dim lsFilename = CreateResultFilename(asFolder, aProject.Title, lsAnalysisName, loSelected.File.Name,
															  loSelected.Profile.Name.GetValue, loSelected.Section.Name, True,
															Strings.SurfaceDeviation, "txt")

						' Opening with append False overwrites any existing file of the same name.
						Using loWriter = New IO.StreamWriter(lsFilename, False)
							loResults.ToTextWriter(loWriter)
						End Using

						loResult.Files.Add(lsFilename)
					Next

				End If

				' This pass runs for both summary and detailed text reports, so detailed output
				' lists the deviation files before the segment files.
				For Each loSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles

					With loSelectedProfile.Expand(loDataFiles)

						Dim lsFilename = CreateResultFilename(asFolder, aProject.Title, lsAnalysisName, .File.Name,
																.Profile.Name.GetValue, .Section.Name, True,
															Strings.DefectiveSegments, "txt")

						Using loTable As DataTable = CreateResultsTable(aoAnalysis, loSelectedProfile.Key, " ")

							Using loWriter As New IO.StreamWriter(lsFilename, False)
								SaveDataTableToStream(loTable, loWriter)
							End Using

						End Using

						loResult.Files.Add(lsFilename)

					End With

				Next

				loResult.Result = eReportStatus.Success

			Catch ex As Exception
				loResult.Result = ReportUtils.HandleException(ex)
			End Try

			Return loResult

		End Function

		''' <summary>
		''' Assembles a single PDF: inputs, the selection table, then, only if the analysis has run,
		''' a results chart followed by one page per selected profile with its percent out of spec
		''' and defective-segment table.
		''' </summary>
		Private Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.RSE.Analysis,
		  ByVal asFolder As String) As ReportResults

			Dim loTable As PdfTable = Nothing
			Dim lsFilename As String
			Dim loDoc As PdfDocument = Nothing
			Dim loChart As ChartEx = Nothing
			Dim loResults = New ReportResults

			Try

				loChart = New ChartEx
				loTable = New PdfTable
				loTable.GridEx.AutoGenerateColumns = True
				loTable.GridEx.SetWidth(7.0F)
				loTable.GridEx.AutoResize = False
				loTable.GridEx.Rows.Fixed = 1
				loTable.GridEx.Cols.Fixed = 0

				loDoc = New PdfDocument(0.5F)

				loDoc.AddPage()
				loDoc.Title = Strings.ReportTitle
				loDoc.AddParagraph(String.Format("{0}: {1}", Strings.Analysis, Strings.AnalysisStraightedge), eStyle.Heading1, True)
				loDoc.MoveDown()
				loDoc.AddParagraph(Strings.Inputs, eStyle.Heading2, True)
				loDoc.MoveDown()
				loDoc.AddParagraph(String.Format(Strings.StraightEdgeLength &
				  aoAnalysis.StraightedgeLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses
				  ) & ": {0}", aoAnalysis.StraightedgeLength.ToString), eStyle.Normal)
				loDoc.MoveDown()
				loDoc.AddParagraph(String.Format(Strings.DeviationThreshold &
				  aoAnalysis.DeviationThreshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses
				  ) & ": {0}", aoAnalysis.DeviationThreshold.ToString), eStyle.Normal)
				loDoc.MoveDown()
				loDoc.AddParagraph(Strings.Selections, eStyle.Heading2, True)
				' Redraw is suspended while the grid is bound and sized, then resumed before the
				' grid is added to the document.
				loTable.GridEx.SuspendRedraw()

				loTable.GridEx.AutoGenerateColumns = True
				loTable.GridEx.SetWidth(7.0F)
				loTable.GridEx.AutoResize = False
				loTable.GridEx.Rows.Fixed = 1
				loTable.GridEx.Cols.Fixed = 0

				loTable.GridEx.Cols(0).TextAlignFixed = TextAlignEnum.LeftCenter
				loTable.GridEx.Cols(0).TextAlign = TextAlignEnum.LeftCenter
				loTable.GridEx.DataSource = CreateSelectionTable(aoAnalysis)
				loTable.GridEx.UpdateColumnFormats()
				' The last column, the filter inputs text, is right-aligned, while the first
				' column stays left-aligned.
				loTable.GridEx.Cols(loTable.GridEx.LastCol).TextAlign = _
				  TextAlignEnum.GeneralRight

				loTable.GridEx.AutoSizeCols()
				loTable.GridEx.AutoSizeHeight()

				loTable.GridEx.ResumeRedraw()

				loDoc.MoveDown()
				loDoc.AddTable(loTable.GridEx)

				If aoAnalysis.Analyzed Then

					loDoc.MoveDown()
					loDoc.AddParagraph(Strings.Results, eStyle.Heading2, True)

					loChart.Reset()
					loChart.SetSize(7.25F, 6.0F)
					' The chart is drawn by Charts.DrawChart, which is not given this analysis
					' object, then placed as a PNG image.
					Charts.DrawChart(loChart, True)

					loDoc.MoveDown()
					loDoc.Move(0, 12)
					loDoc.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)

					For Each loSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles

						loTable.GridEx.SuspendRedraw()
						' Reset clears the grid left from the previous profile, so the column and
						' size settings are applied again on each pass.
						loTable.Reset()

						loTable.GridEx.AutoGenerateColumns = True
						loTable.GridEx.SetWidth(7.0F)
						loTable.GridEx.AutoResize = False
						loTable.GridEx.Rows.Fixed = 1
						loTable.GridEx.Cols.Fixed = 0

						loTable.GridEx.DataSource = CreateResultsTable(aoAnalysis, loSelectedProfile.Key, " ")
						loTable.GridEx.UpdateColumnFormats()
						loTable.GridEx.Cols(0).TextAlign = TextAlignEnum.GeneralRight
						loTable.GridEx.Cols(1).TextAlign = TextAlignEnum.GeneralRight
						loTable.GridEx.Cols(2).TextAlign = TextAlignEnum.GeneralRight
						loTable.GridEx.AutoSizeCols()
						loTable.GridEx.ResumeRedraw()

						loDoc.AddPage()
						' Each profile starts on a new page, headed by the title of its expanded
						' selection.
						loDoc.AddParagraph(loSelectedProfile.Expand(aoAnalysis.FilesReadOnly).Title, eStyle.Heading3, True)
						loDoc.MoveDown()
						loDoc.Move(0, 12)
						loDoc.AddParagraph(String.Format("{0}: {1}", Strings.RSEPercentOutOfSpec, aoAnalysis.Results(loSelectedProfile.Key).DeviationPercent.ToString()), eStyle.Normal, True)
						loDoc.MoveDown()
						loDoc.Move(0, 12)
						loDoc.AddTable(loTable.GridEx)

					Next

				End If

				' The header title comes from Workspace.Project rather than from a parameter of
				' this method.
				loDoc.AddHeader(Workspace.Project.Title, StringAlignment.Far)
				loDoc.AddFooter("ZaldaTix " & VersionText, StringAlignment.Near)
				loDoc.AddFooter(Date.Now.ToString("f", Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)
				loDoc.AddFooters()

				' One PDF per call, named from the folder, analysis type and results text, however
				' many profiles are selected.
				lsFilename = CreateResultFilename(asFolder, eAnalysisType.RollingStraightedge, Strings.Results, "pdf")
				loDoc.Save(lsFilename)
				loResults.Files.Add(lsFilename)
				loResults.Result = eReportStatus.Success

			Catch ex As Exception
				loResults.Result = ReportUtils.HandleException(ex)
			Finally
				' Table, chart and document are disposed in Finally whether or not saving
				' succeeded; each may still be Nothing if construction failed partway.
				loTable?.Dispose()
				loChart?.Dispose()
				loDoc?.Dispose()
			End Try

			Return loResults

		End Function

	End Class

End Namespace

' Builds the AFM (faulting) reports as a PDF, an Excel workbook or a set of text files, and
' exposes the DataTable builders those reports use. CreateReport fetches the project's AFM
' analysis and passes it to ToPDF, ToExcel or ToTextFiles according to the report type. Each
' writer loops over the analysis's actual selections and calls the shared Create*Table functions,
' which read units, location labels and the metric flag from Application.Project. Joint tables are
' produced only when the analysis has JointsFound, and faulting tables only when it is Analyzed.
' Every writer returns a ReportResults holding the written file paths and a status, and logs any
' exception instead of rethrowing it.
Imports LORDATIX.Reports.PDF
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.AFM
Imports ZaldaTix.Win.Analyses.AFM
Imports ZaldaTix.Common.Analyses
Imports OfficeOpenXml
Imports C1.Win.C1FlexGrid
Imports LORDATIX.UI.Win
Imports LORDATIX.Reports.Enums
Imports LORDATIX.Reports
Imports System.Globalization
Imports LORDATIX.Properties
Imports LORDATIX.Profiles

Namespace Analyses

	''' <summary>
	''' Sealed report generator for the AFM analysis; the base ReportGenerator supplies
	''' AllowedReports and the CreateReport contract this class fills in.
	''' </summary>
	Public NotInheritable Class AFMGenerator
		Inherits ReportGenerator

#Region " Enums "

		''' <summary>
		''' Column ordinals of the single-segment CreateJointsTable, used directly as DataRow and
		''' column indexes, so the member order must match the order of the Columns.Add calls there
		''' (Key is column 0, Spacing is column 4).
		''' </summary>
		Public Enum eJointTableColumn
			Key
			Enabled
			Location
			Note
			Spacing
		End Enum

		''' <summary>
		''' Member order lines up with the four columns CreateJointSpacingTable adds: segment key,
		''' start location, stop location and maximum spacing.
		''' </summary>
		Public Enum eJointsSegmentStatsColumn
			Key
			StartLocation
			StopLocation
			MaxSpacing
		End Enum


#End Region

#Region " Constructors "

		''' <summary>
		''' Registers only the three summary formats, so the generator is offered for PDF, XLS and
		''' TXT summaries but not for the detailed types.
		''' </summary>
		Public Sub New()

			AllowedReports.Add(eReportType.SummaryPDF)
			AllowedReports.Add(eReportType.SummaryXLS)
			AllowedReports.Add(eReportType.SummaryTXT)

		End Sub

#End Region

#Region " Exported "

		''' <summary>
		''' For DetailedXLS, DetailedTXT or any type not listed, no branch assigns loResults, so the
		''' function returns Nothing in those cases.
		''' </summary>
		Public Overrides Function CreateReport(aoProject As Common.Project, aiType As eReportType, asFolder As String) As ReportResults

			Dim loResults As ReportResults
			Dim loAnalysis As AFM.Analysis

			' The project is expected to already hold an AFM analysis under this key; every writer
			' dereferences it without a check.
			loAnalysis = aoProject.Analyses(AnalysisType.eAnalysisType.AFM)
			Select Case aiType

				Case eReportType.SummaryPDF
					loResults = ToPDF(loAnalysis, asFolder)

				Case eReportType.SummaryTXT
					loResults = ToTextFiles(loAnalysis, asFolder)

				Case eReportType.SummaryXLS
					loResults = ToExcel(loAnalysis, asFolder)

				Case eReportType.DetailedXLS

				Case eReportType.DetailedTXT

			End Select

			Return loResults

		End Function

#End Region

#Region " Private Methods "

		''' <summary>
		''' Writes one workbook per actual selection, with up to three sheets: Joints when joints
		''' were found, then FaultingSummary and FaultingDetails when the analysis was run. A
		''' selection with neither flag set still gets a saved workbook with no sheets.
		''' </summary>
		Private Shared Function ToExcel(aoAnalysis As AFM.Analysis, asFolder As String) As ReportResults

			Dim loDT As DataTable
			Dim loResults As New ReportResults
			Dim lsFileName As String
			Dim loPackage As ExcelPackage
			Dim loWorkSheet As ExcelWorksheet

			Try
				For Each loSelection In aoAnalysis.ActualSelections

					' Create the File Name
					lsFileName = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.AFM, loSelection, True, "AFM")

					' A fresh package is created per selection and disposed right after its save,
					' so sheet names never collide between selections.
					loPackage = New ExcelPackage

					If aoAnalysis.JointsFound Then

						' Segments(key) is the segment collection for the selection, so this calls
						' the SegmentCollection overload of CreateJointsTable, which gives one
						' Location/Description/Spacing row per joint across all segments,
						' including disabled joints.
						loDT = CreateJointsTable(aoAnalysis.Segments(loSelection.Key))

						loWorkSheet = loPackage.Workbook.Worksheets.Add(Languages.My.Resources.Strings.Joints)

						' Write the Joints
						Utils.SaveDataTableToExcel(loDT, loWorkSheet)
						loDT.Dispose()

					End If

					If aoAnalysis.Analyzed Then

						' Write the Segment Profile Details
						loDT = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, "@")
						loWorkSheet = loPackage.Workbook.Worksheets.Add(Languages.My.Resources.Strings.FaultingSummary)

						Utils.SaveDataTableToExcel(loDT, loWorkSheet)
						loDT.Dispose()

						' Write the Joint Details
						loDT = CreateJointFaultingTable(aoAnalysis, loSelection.Key)
						loWorkSheet = loPackage.Workbook.Worksheets.Add(Languages.My.Resources.Strings.FaultingDetails)

						Utils.SaveDataTableToExcel(loDT, loWorkSheet)
						loDT.Dispose()

					End If

					loPackage.SaveAs(New IO.FileInfo(lsFileName))
					loPackage.Dispose()

					' The path is recorded only after SaveAs succeeds, so on an exception the list
					' holds just the workbooks already written for earlier selections.
					loResults.Files.Add(lsFileName)

				Next

				loResults.Result = LORDATIX.Reports.Enums.eReportStatus.Success

			Catch ex As Exception

				' The row-limit case is recognised only by this exact exception message text; any
				' other message, or the same text translated, is reported as a plain failure.
				If ex.Message = "The maximum number of rows for a column was exceeded" Then
					loResults.Result = eReportStatus.ExcelRowLimitExceeded
				Else
					loResults.Result = LORDATIX.Reports.Enums.eReportStatus.Failed
				End If

				' Any exception stops the loop, so later selections get no workbook; the error is
				' logged and reported through Result rather than thrown.
				Application.EventLog.AddError(ex)

			Finally

				' Covers a table or package left open by an exception; on the normal path both
				' were already disposed inside the loop and are disposed a second time here.
				If loDT IsNot Nothing Then
					loDT.Dispose()
				End If

				If loPackage IsNot Nothing Then
					loPackage.Dispose()
				End If

			End Try

			Return loResults

		End Function

		''' <summary>
		''' Writes each table to its own text file, with the resource string (Joints,
		''' FaultingSummary, FaultingDetails) passed as the name part for each selection. All Joints
		''' files are written first, and then the two faulting files for each selection.
		''' </summary>
		Private Shared Function ToTextFiles(aoAnalysis As AFM.Analysis, asFolder As String) As ReportResults

			Dim loDT As DataTable
			Dim loStream As IO.StreamWriter
			Dim loResults As New ReportResults
			Dim lsFileName As String

			Try
				If aoAnalysis.JointsFound Then

					For Each loSelection In aoAnalysis.ActualSelections
						lsFileName = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.AFM, loSelection, True, Languages.My.Resources.Strings.Joints)
						' Append is False, so an existing file with the same generated name is
						' overwritten.
						loStream = New IO.StreamWriter(lsFileName, False)
						' As in ToExcel, this resolves to the SegmentCollection overload and lists
						' every joint of the selection's segments.
						loDT = CreateJointsTable(aoAnalysis.Segments(loSelection.Key))
						Utils.SaveDataTableToStream(loDT, loStream)
						loStream.Close()
						loDT.Dispose()
					Next

				End If

				If aoAnalysis.Analyzed Then

					' Write the Faulting Summary and Details
					For Each loSelection In aoAnalysis.ActualSelections

						lsFileName = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.AFM, loSelection, True, Languages.My.Resources.Strings.FaultingSummary)
						loStream = New IO.StreamWriter(lsFileName, False)
						loDT = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, "@")
						Utils.SaveDataTableToStream(loDT, loStream)
						loStream.Close()
						loDT.Dispose()

						lsFileName = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.AFM, loSelection, True, Languages.My.Resources.Strings.FaultingDetails)
						loStream = New IO.StreamWriter(lsFileName, False)
						loDT = CreateJointFaultingTable(aoAnalysis, loSelection.Key)
						Utils.SaveDataTableToStream(loDT, loStream)
						loStream.Close()
						loDT.Dispose()

					Next

				End If

				loResults.Result = LORDATIX.Reports.Enums.eReportStatus.Success

			Catch ex As Exception

				loResults.Result = eReportStatus.Failed
				Application.EventLog.AddError(ex)

			Finally

				If loDT IsNot Nothing Then
					loDT.Dispose()
				End If

				' A StreamWriter that has been closed reports no BaseStream, so this closes only a
				' writer an exception left open mid-write.
				If loStream IsNot Nothing AndAlso loStream.BaseStream IsNot Nothing Then
					loStream.Close()
				End If

			End Try

			Return loResults

		End Function

#End Region

#Region " Public Methods "

		''' <summary>
		''' Builds one PDF for the whole analysis. It holds the input settings and a table of the
		''' selected profiles, then a maximum joint spacing table per selection when joints were
		''' found. When the analysis was run, it adds per selection a new page with the max and
		''' accumulated faulting charts, followed by a separate page with the faulting summary
		''' table. Headers and footers are applied once all content is in place, and the document is
		''' saved under a single Results file name.
		''' </summary>
		Public Shared Function ToPDF(aoAnalysis As AFM.Analysis, asFolder As String) As ReportResults

			' A single chart and a single table grid are reused for every section; each reuse is
			' preceded by Reset so earlier data and columns do not carry over.
			Dim loChart As New ChartEx
			Dim loPDF As PDFDocument
			Dim loTable As PDFTable
			Dim loSelection As SelectedProfile
			Dim loExpanded As ExpandedSelection
			Dim loResults As New ReportResults
			Dim lsFileName As String

			Try
				loTable = New PDFTable

				' Create the Document
				loPDF = New PDFDocument(0.5F)
				loPDF.AddPage()

				loPDF.Title = Languages.My.Resources.Strings.ReportTitle

				' Inputs
				loPDF.AddParagraph(Languages.My.Resources.Strings.Analysis & LORDATIX.Utils.GetDelimiter(True) & Languages.My.Resources.Strings.AnalysisFaulting, LORDATIX.Reports.PDF.eStyle.Header1, True)
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.Inputs, LORDATIX.Reports.PDF.eStyle.Header2, True)

				' Nominal Joint Spacing
				loPDF.MoveDown()
				' Each input line joins a caption, the unit label of that setting and its value,
				' for example caption, unit label, delimiter, then the spacing value.
				loPDF.AddParagraph(Languages.My.Resources.Strings.NominalJointSpacing & aoAnalysis.JointSpacing.Unit.ToString(LORDATIX.eUnitFormat.Label) & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.JointSpacing.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Joint Window
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.JointWindow & aoAnalysis.JointWindow.Unit.ToString(LORDATIX.eUnitFormat.Label) & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.JointWindow.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Segment Length
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.SegmentLength & aoAnalysis.SegmentLength.Unit.ToString(LORDATIX.eUnitFormat.Label) & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.SegmentLength.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Joint ID Method
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.JointIDMethod & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.JointIDMethod.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Skewed Joints
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.SkewedJoints & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.UseSkewedJoints.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Include Cracks
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.IncludeCracks & LORDATIX.Utils.GetDelimiter(True) & aoAnalysis.IncludeCracks.ToString, LORDATIX.Reports.PDF.eStyle.Paragraph)

				' Selections
				loPDF.MoveDown()
				loPDF.AddParagraph(Languages.My.Resources.Strings.Selections, LORDATIX.Reports.PDF.eStyle.Header2, True)
				' Order matters here: redraw is suspended, the grid layout is set, the table is
				' bound, and only then are the columns formatted, aligned and sized from the bound
				' data before redraw resumes.
				With loTable.GridEx

					.SuspendRedraw()
					.AutoGenerateColumns = True

					.SetWidth(7.0F)

					.AutoResize = False

					.Rows.Fixed = 1
					.Cols.Fixed = 0

					.Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
					.Cols(0).TextAlign = TextAlignEnum.LeftTop

					.DataSource = CreateSelectionTable(aoAnalysis)

					.UpdateColumnFormats()

					' The last column is the Section name from CreateSelectionTable and is right
					' aligned, while column 0 (File) stays left aligned.
					.Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
					.AutoSizeCols()
					.AutoSizeHeight()
					.ResumeRedraw()

				End With

				loPDF.MoveDown()
				loPDF.AddTable(loTable.GridEx)

				' Create Max Joint Spacing chart
				If aoAnalysis.JointsFound Then

					' Joint Spacing
					loPDF.MoveDown()
					loPDF.AddParagraph(Languages.My.Resources.Strings.MaxJointSpacing, LORDATIX.Reports.PDF.eStyle.Header2, True)

					' Add a joint spacing table for each selection
					For Each loSelection In aoAnalysis.ActualSelections

						loExpanded = loSelection.Expand(aoAnalysis.FilesReadOnly)

						loPDF.MoveDown()
						loPDF.AddParagraph(loExpanded.Title, LORDATIX.Reports.PDF.eStyle.Header3, True)

						With loTable.GridEx

							.SuspendRedraw()
							' Clears the grid that still holds the selection table or the previous
							' selection's spacing rows before the new table is bound.
							loTable.Reset()
							.AutoGenerateColumns = True

							.SetWidth(7.0F)

							.AutoResize = False

							.Rows.Fixed = 1
							.Cols.Fixed = 0

							.DataSource = CreateJointSpacingTable(aoAnalysis, loSelection.Key, "@")

							.UpdateColumnFormats()
							' Column 0 is the segment key, so the PDF shows only start, stop and
							' maximum spacing, all right aligned.
							.Cols(0).Visible = False
							.Cols(1).TextAlign = TextAlignEnum.RightTop
							.Cols(2).TextAlign = TextAlignEnum.RightTop
							.Cols(3).TextAlign = TextAlignEnum.RightTop
							.AutoSizeCols()
							.ResumeRedraw()

							loPDF.MoveDown()
							loPDF.AddTable(loTable.GridEx)

						End With

					Next

				End If

				' Create the selected charts
				If aoAnalysis.Analyzed Then

					For Each loSelection In aoAnalysis.ActualSelections


						loExpanded = loSelection.Expand(aoAnalysis.FilesReadOnly)

						' Page Break
						loPDF.AddPage()
						loPDF.AddParagraph(loExpanded.Title, LORDATIX.Reports.PDF.eStyle.Header3, True)

						' Create the max faulting chart
						loChart.Reset()
						loChart.SetSize(7.25F, 4.25F)

						' The chart is filled from the selection key alone; the analysis object is
						' not passed in.
						Charts.ChartProfileMaxFaulting(loChart, loSelection.Key, True)

						loPDF.MoveDown()
						loPDF.Move(0, 12)
						loPDF.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)

						' Create the accumulated faulting chart
						loChart.Reset()
						loChart.SetSize(7.25F, 4.25F)

						Charts.ChartProfileAccumulatedFaulting(loChart, loSelection.Key, True)

						loPDF.MoveDown()
						loPDF.Move(0, 12)
						loPDF.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)

						' Create the faulting table
						With loTable.GridEx
							.SuspendRedraw()
							loTable.Reset()

							.AutoGenerateColumns = True

							.SetWidth(7.0F)

							.AutoResize = False

							.Rows.Fixed = 1
							.Cols.Fixed = 0

							.DataSource = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, "@")
							.UpdateColumnFormats()

							.Cols(0).TextAlign = TextAlignEnum.RightTop
							.Cols(1).TextAlign = TextAlignEnum.RightTop
							.Cols(2).TextAlign = TextAlignEnum.RightTop
							.Cols(3).TextAlign = TextAlignEnum.RightTop
							.AutoSizeCols()
							.ResumeRedraw()

							' The faulting table always starts on its own page, after the two
							' charts.
							loPDF.AddPage()
							loPDF.AddTable(loTable.GridEx)

						End With

					Next

				End If

				' Applied after all pages exist; the right footer carries the current date in the
				' long date pattern of the current culture.
				loPDF.AddHeader(Application.Project.Title, System.Drawing.StringAlignment.Far)
				loPDF.AddFooter(Languages.My.Resources.Strings.ProductName & Globals.Space & Application.ProductVersion(False), System.Drawing.StringAlignment.Near)
				loPDF.AddFooter(DateTime.Now.ToString("D", System.Globalization.CultureInfo.CurrentCulture), System.Drawing.StringAlignment.Far)
				loPDF.AddFooters()

				' Save to file
				lsFileName = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.AFM, Languages.My.Resources.Strings.Results, ".pdf")
				loPDF.Save(lsFileName)

				loResults.Files.Add(lsFileName)
				loResults.Result = LORDATIX.Reports.Enums.eReportStatus.Success

			Catch ex As Exception

				Application.EventLog.AddError(ex)
				loResults.Result = LORDATIX.Reports.Enums.eReportStatus.Failed

			Finally

				' loPDF and loTable are assigned inside the Try, so either can still be Nothing if
				' construction fails, which is why each disposal is guarded.
				If loTable IsNot Nothing Then
					loTable.Dispose()
				End If

				If loChart IsNot Nothing Then
					loChart.Dispose()
				End If

				If loPDF IsNot Nothing Then
					loPDF.Dispose()
				End If

			End Try

			Return loResults

		End Function

		''' <summary>
		''' Called to create a table for the Joints. 
		''' </summary>
		Public Shared Function CreateJointsTable(aoSegment As AFM.Segment) As DataTable

			' Location values are converted to the project's distance unit, while spacing is
			' stored as GetValue without a unit argument.
			Dim loDT As New DataTable
			Dim liUnit As LORDATIX.eUnit = Application.Project.DistanceUnit

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			loDT.Columns.Add(Languages.My.Resources.Strings.Segment, GetType(String))
			loDT.Columns.Add(Languages.My.Resources.Strings.Enabled, GetType(Boolean))
			loDT.Columns.Add(Application.Project.LocationText, GetType(Double))
			' The Note column holds a ListItem pairing the note's display text with its enum
			' value, not a plain string.
			loDT.Columns.Add(Languages.My.Resources.Strings.Description, GetType(LORDATIX.ListItem(Of JointNoteType.eJointNote)))
			' The spacing header carries the MetricCustom1 unit label for metric projects and the
			' US label otherwise; only the label changes here.
			If Application.Project.UsingMetric.GetValue() = True Then
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Spacing}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricCustom1).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Double))
			Else
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Spacing}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.US).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Double))
			End If

			' With no joints the table is returned with its five columns, no rows and no number
			' formats attached.
			If aoSegment.Joints.Count <> 0 Then

				' Format info is stored under key 0 of the column's ExtendedProperties: 4 decimals
				' for location and 1 for spacing.
				loDT.Columns(eJointTableColumn.Location).ExtendedProperties.Add(0, Utils.CreateNumberFormatInfo(4))
				loDT.Columns(eJointTableColumn.Spacing).ExtendedProperties.Add(0, Utils.CreateNumberFormatInfo(1))

				For Each loJoint In aoSegment.Joints

					With loDT.Rows.Add
						.Item(eJointTableColumn.Key) = loJoint.Key
						' Disabled joints are kept as rows with Enabled False, unlike the faulting
						' tables, which skip them.
						.Item(eJointTableColumn.Enabled) = loJoint.Enabled.GetValue
						.Item(eJointTableColumn.Location) = loJoint.Location.GetValue(liUnit)
						.Item(eJointTableColumn.Note) = New LORDATIX.ListItem(Of JointNoteType.eJointNote)(loJoint.JointNote.ToString, loJoint.JointNote.GetValue)
						.Item(eJointTableColumn.Spacing) = loJoint.Spacing.GetValue
					End With

				Next

			End If

			Return loDT

		End Function

		''' <summary>
		''' Called to create a table for the Joints. All Segments
		''' </summary>
		Public Shared Function CreateJointsTable(aoSegments As AFM.SegmentCollection) As DataTable

			Dim loDT As New DataTable
			Dim liUnit As LORDATIX.eUnit = Application.Project.DistanceUnit

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			' Three-column variant: location, note as plain text, and spacing. Rows follow segment
			' order and then joint order, and no number formats are attached.
			loDT.Columns.Add(Languages.My.Resources.Strings.Location & LORDATIX.Utils.GetDelimiter & Application.Project.LocationText, GetType(Double))
			loDT.Columns.Add(Languages.My.Resources.Strings.Description, GetType(String))
			If Application.Project.UsingMetric.GetValue Then
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Spacing}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricCustom1).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Double))
			Else
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Spacing}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.US).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Double))
			End If

			For Each loSegment In aoSegments
				For Each loJoint In loSegment.Joints
					With loDT.Rows.Add
						.Item(0) = loJoint.Location.GetValue(liUnit)
						.Item(1) = loJoint.JointNote.ToString
						.Item(2) = loJoint.Spacing.GetValue
					End With
				Next
			Next

			Return loDT

		End Function

		''' <summary>
		''' Called to create a table for the Selected Profiles. These are the selected profiles in the Analysis Wizard.
		''' </summary>
		Public Shared Function CreateSelectionTable(aoAnalysis As IAnalysis) As DataTable

			Dim loDT As New DataTable
			Dim loSelection As SelectedProfile

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			loDT.Columns.Add(Languages.My.Resources.Strings.File, GetType(String))
			loDT.Columns.Add(Languages.My.Resources.Strings.Section, GetType(String))

			For Each loSelection In aoAnalysis.SelectedProfiles

				' Each selection is expanded against the analysis's read-only file list to resolve
				' its file and section names.
				Dim loExpanded = loSelection.Expand(aoAnalysis.FilesReadOnly)

				With loDT.Rows.Add
					.Item(0) = loExpanded.File.Name
					.Item(1) = loExpanded.Section.Name
				End With

			Next

			Return loDT

		End Function

		''' <summary>
		''' Create a table for the profile faulting data.
		''' </summary>
		Public Shared Function CreateProfileFaultingTable(aoAnalysis As AFM.Analysis, asSelectionKey As String, asHeaderSeparator As String) As DataTable

			Dim loDT As New DataTable
			Dim loNFI As NumberFormatInfo
			Dim loFile As LORDATIX.Profiles.File
			Dim loExpanded As ExpandedSelection
			Dim loSegment As AFM.Segment

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			loDT.Columns.Add(Languages.My.Resources.Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText, GetType(Double))
			loDT.Columns.Add(Languages.My.Resources.Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText, GetType(Double))
			If Application.Project.UsingMetric.GetValue() Then
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Maximum}{asHeaderSeparator}{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricEngineering2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Accumulated}{asHeaderSeparator}{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricEngineering2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			Else
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Maximum}{asHeaderSeparator}{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.USCustom2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Accumulated}{asHeaderSeparator}{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.USCustom2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			End If

			' Formats are attached even when there are no rows: 4 decimals for both locations and
			' 2 for both faulting columns.
			loNFI = Utils.CreateNumberFormatInfo(4)
			loDT.Columns(0).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(4)
			loDT.Columns(1).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(2)
			loDT.Columns(2).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(2)
			loDT.Columns(3).ExtendedProperties.Add(0, loNFI)


			' An empty segment list yields a header-only table and skips expanding the selection;
			' the key itself must still exist in Segments.
			If aoAnalysis.Segments(asSelectionKey).Count <> 0 Then

				loExpanded = aoAnalysis.ActualSelections(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)
				loFile = loExpanded.File

				For Each loSegment In aoAnalysis.Segments(asSelectionKey)

					With loDT.Rows.Add
						' Segments store sample indexes, so each start and stop index is turned
						' into a location through the selection's file.
						.Item(0) = Globals.GetLocationValue(loFile, loSegment.StartIndex.GetValue)
						.Item(1) = Globals.GetLocationValue(loFile, loSegment.StopIndex.GetValue)
						.Item(2) = loSegment.MaximumFaulting.GetValue
						.Item(3) = loSegment.AccumulatedFaulting.GetValue
					End With

				Next

			End If

			Return loDT

		End Function

		''' <summary>
		''' Lists only enabled joints of one segment as key, location in the project distance unit,
		''' and faulting; a segment whose joints are all disabled gives a table with no rows.
		''' </summary>
		Public Shared Function CreateJointFaultingTable(aoSegment As AFM.Segment) As DataTable

			Dim loDT As New DataTable
			Dim liUnit As LORDATIX.eUnit = Application.Project.DistanceUnit
			Dim loNFI As NumberFormatInfo

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			loDT.Columns.Add(Languages.My.Resources.Strings.Segment, GetType(String))
			loDT.Columns.Add(Application.Project.LocationText, GetType(Double))

			If Application.Project.UsingMetric.GetValue() Then
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricEngineering2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			Else
				loDT.Columns.Add($"{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.USCustom2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			End If

			loNFI = Utils.CreateNumberFormatInfo(4)
			loDT.Columns(1).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(2)
			loDT.Columns(2).ExtendedProperties.Add(0, loNFI)

			If aoSegment.Joints.Count <> 0 Then

				For Each loJoint In aoSegment.Joints

					If loJoint.Enabled.GetValue Then
						With loDT.Rows.Add
							.Item(0) = loJoint.Key
							.Item(1) = loJoint.Location.GetValue(liUnit)
							.Item(2) = loJoint.Faulting.GetValue
						End With
					End If

				Next

			End If

			Return loDT

		End Function

		''' <summary>
		''' Used to create a datatable to display the joints in the grid. 
		''' </summary>
		''' <remarks>Build the table.</remarks>
		Public Shared Function CreateJointFaultingTable(aoAnalysis As AFM.Analysis, asSelectionKey As String) As DataTable

			Dim loSegName As Boolean
			Dim loDR As DataRow
			Dim loTmpStr As String
			Dim loTable As New DataTable
			Dim loFile As LORDATIX.Profiles.File
			Dim liUnit As LORDATIX.eUnit = Application.Project.DistanceUnit

			loTable.Locale = Globalization.CultureInfo.CurrentCulture

			loTable.Columns.Add(Languages.My.Resources.Strings.Segment & LORDATIX.Utils.GetDelimiter & Application.Project.LocationText, GetType(String))
			loTable.Columns.Add(Application.Project.LocationText, GetType(Double))
			If Application.Project.UsingMetric.GetValue Then
				loTable.Columns.Add($"{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricEngineering2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			Else
				loTable.Columns.Add($"{Languages.My.Resources.Strings.Faulting}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.USCustom2).ToString(LORDATIX.eUnitFormat.Label)}", GetType(Single))
			End If

			Dim loExpanded = aoAnalysis.ActualSelections(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)
			loFile = loExpanded.File
			For Each loSegment In aoAnalysis.Segments(asSelectionKey)

				' Reset for each segment so every segment's first enabled joint gets the name; a
				' segment with no enabled joints adds no rows at all.
				loSegName = True
				For Each loJoint In loSegment.Joints

					If loJoint.Enabled.GetValue Then
						loDR = loTable.Rows.Add

						' Set the segment name if it is needed
						If loSegName Then
							' The segment's text is built with the expanded file so that its
							' description can use that file's locations.
							loTmpStr = loSegment.ToString(loFile)
							loDR.Item(0) = loTmpStr

							loSegName = False
						End If
						loDR.Item(1) = loJoint.Location.GetValue(liUnit)
						loDR.Item(2) = loJoint.Faulting.GetValue
					End If

				Next

			Next

			Return loTable

		End Function

		''' <summary>
		''' One row per segment with its key, start and stop locations converted from indexes, and
		''' maximum joint spacing. The spacing header uses the Items unit format rather than the
		''' Label format used by the other tables.
		''' </summary>
		Public Shared Function CreateJointSpacingTable(aoAnalysis As AFM.Analysis, asSelectionKey As String, asHeaderSeparator As String) As DataTable

			Dim loFile As LORDATIX.Profiles.File
			Dim loDT As New DataTable
			Dim loNFI As NumberFormatInfo
			Dim loExpanded As ExpandedSelection

			loDT.Locale = Globalization.CultureInfo.CurrentCulture

			loDT.Columns.Add(Languages.My.Resources.Strings.Segment, GetType(String))
			loDT.Columns.Add(Languages.My.Resources.Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText, GetType(Double))
			loDT.Columns.Add(Languages.My.Resources.Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText, GetType(Double))
			If Application.Project.UsingMetric.GetValue() Then
				loDT.Columns.Add($"{Languages.My.Resources.Strings.MaxJointSpacing}{asHeaderSeparator}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.MetricCustom1).ToString(LORDATIX.eUnitFormat.Items)}", GetType(Single))
			Else
				loDT.Columns.Add($"{Languages.My.Resources.Strings.MaxJointSpacing}{asHeaderSeparator}{LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.US).ToString(LORDATIX.eUnitFormat.Items)}", GetType(Single))
			End If

			' Formats use 4 decimals for both locations and 2 for spacing; column 0 is the key and
			' gets none.
			loNFI = Utils.CreateNumberFormatInfo(4)
			loDT.Columns(1).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(4)
			loDT.Columns(2).ExtendedProperties.Add(0, loNFI)

			loNFI = Utils.CreateNumberFormatInfo(2)
			loDT.Columns(3).ExtendedProperties.Add(0, loNFI)

			' When the selection has no segments the table has headers only and the selection is
			' not expanded.
			If aoAnalysis.Segments(asSelectionKey).Count > 0 Then

				loExpanded = aoAnalysis.ActualSelections(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)
				loFile = loExpanded.File

				For Each loSegment In aoAnalysis.Segments(asSelectionKey)

					With loDT.Rows.Add
						.Item(0) = loSegment.Key
						.Item(1) = Globals.GetLocationValue(loFile, loSegment.StartIndex.GetValue)
						.Item(2) = Globals.GetLocationValue(loFile, loSegment.StopIndex.GetValue)
						.Item(3) = loSegment.MaxJointSpacing.GetValue
					End With

				Next

			End If

			Return loDT

		End Function


#End Region

	End Class

End Namespace

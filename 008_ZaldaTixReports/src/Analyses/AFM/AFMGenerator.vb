' Builds the automated faulting summary reports in three formats: a single PDF for the whole
' analysis, one Excel workbook per selection, or two text files per selection. CreateReport takes
' the faulting analysis out of the project and dispatches on the report type to ToPDF, ToExcel or
' ToTextFiles. Those writers walk the analysis's ActualSelections and fill their output from
' shared table builders. CreateProfileFaultingTable yields one row per segment,
' CreateJointFaultingTable one row per joint, and CreateSelectionTable one row per selected
' profile. Each writer returns a ReportResults with the written file paths and a status, turning
' caught exceptions into that status instead of rethrowing.
Imports ZaldaTix.Common
Imports ZaldaTix.Languages

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports System.Drawing

Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Reports
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports LORDATIX.Units

Imports ZaldaTix.Common.Analyses.AFM
Imports Segment = ZaldaTix.Common.Analyses.AFM.Segment

Namespace Analyses.AFM
    Public NotInheritable Class AFMGenerator
        Inherits ReportGenerator

        Public Sub New()
            MyBase.New()
            ' These are the only report types registered; CreateReport returns Nothing for any
            ' other type.
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
        End Sub

        Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
            ' CType throws InvalidCastException if the analysis stored under AutomatedFaulting is
            ' not the AFM Analysis type, and this line sits outside every writer's Try block.
            Dim loAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis = CType(aoProject.Analyses(eAnalysisType.AutomatedFaulting), ZaldaTix.Common.Analyses.AFM.Analysis)
            Dim loResult As ReportResults

            Select Case aiType
                Case eReportType.SummaryPDF
                    loResult = ToPDF(loAnalysis, asFolder)
                Case eReportType.SummaryTXT
                    loResult = ToTextFiles(loAnalysis, asFolder)
                Case eReportType.SummaryXLS
                    loResult = ToExcel(loAnalysis, asFolder)
                ' An unsupported type yields Nothing rather than a ReportResults with a failure
                ' status, so callers must check for Nothing.
                Case Else
                    loResult = Nothing
            End Select

            Return loResult
        End Function

        ''' <summary>
        ''' Writes one xlsx file per actual selection, named from the selection. Faulting sheets are
        ''' added only when the analysis has been analyzed: a per-segment summary sheet first, then
        ''' a per-joint details sheet.
        ''' </summary>
        Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis, ByVal asFolder As String) As ReportResults
            Dim loData As DataTable = Nothing, loWorksheet As OfficeOpenXml.ExcelWorksheet, loWorkbook As OfficeOpenXml.ExcelPackage = Nothing
            Dim lsFileName As String
            Dim loResult As New ReportResults

            Try
                For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                    lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.AutomatedFaulting, loSelection, True, "xlsx")

                    ' A new package is created for each selection, so every selection lands in its
                    ' own file; it is disposed right after saving.
                    loWorkbook = New OfficeOpenXml.ExcelPackage()

                    If aoAnalysis.Analyzed Then
                        ' A space is passed as the header separator, so summary headers read as
                        ' words joined by a single space.
                        loData = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, " ")
                        loWorksheet = loWorkbook.Workbook.Worksheets.Add(Strings.FaultingSummary)
                        ExcelHelpers.SaveDataTableToExcel(loData, loWorksheet)
                        ' Each table is disposed before loData is reassigned, so only the most
                        ' recent table is left for the Finally block.
                        loData.Dispose()

                        loData = CreateJointFaultingTable(aoAnalysis, loSelection.Key, aoAnalysis.UnitInfo)
                        loWorksheet = loWorkbook.Workbook.Worksheets.Add(Strings.FaultingDetails)
                        ExcelHelpers.SaveDataTableToExcel(loData, loWorksheet)
                        loData.Dispose()
                    End If

                    loWorkbook.SaveAs(New System.IO.FileInfo(lsFileName))
                    loWorkbook.Dispose()

                    ' A path is added only after its save succeeds, so if a later selection fails,
                    ' the earlier files stay listed while Result takes the handler's status.
                    loResult.Files.Add(lsFileName)
                Next

                ' Success is set only after every selection has been written.
                loResult.Result = eReportStatus.Success
            Catch ex As Exception
                loResult.Result = ExcelHelpers.HandleException(ex)
            Finally
                ' On an exception these release whichever table or package was live; on a normal
                ' run both still refer to objects already disposed inside the loop.
                loData?.Dispose()
                loWorkbook?.Dispose()
            End Try

            Return loResult
        End Function

        ''' <summary>
        ''' Writes two text files per actual selection, a segment summary and a joint details file,
        ''' told apart by the tag passed to CreateResultFilename. If the analysis is not analyzed,
        ''' no file is written, yet Result is still Success with an empty Files list.
        ''' </summary>
        Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis, ByVal asFolder As String) As ReportResults
            Dim loData As DataTable = Nothing
            Dim loWriter As System.IO.StreamWriter = Nothing
            Dim lsFileName As String
            Dim loResult As New ReportResults

            Try
                If aoAnalysis.Analyzed Then
                    For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.AutomatedFaulting, loSelection, True, Strings.FaultingSummary, "txt")

                        ' The False argument makes the writer overwrite any existing file instead
                        ' of appending to it.
                        loWriter = New System.IO.StreamWriter(lsFileName, False)
                        loData = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, " ")
                        Utils.SaveDataTableToStream(loData, loWriter)
                        ' Each writer is closed before loWriter is reassigned, so at most one file
                        ' is open at a time.
                        loWriter.Close()
                        loData.Dispose()

                        loResult.Files.Add(lsFileName)

                        ' The same selection with a different tag gives the details file its own
                        ' name next to the summary file.
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.AutomatedFaulting, loSelection, True, Strings.FaultingDetails, "txt")

                        loWriter = New System.IO.StreamWriter(lsFileName, False)
                        loData = CreateJointFaultingTable(aoAnalysis, loSelection.Key, aoAnalysis.UnitInfo)
                        Utils.SaveDataTableToStream(loData, loWriter)
                        loWriter.Close()
                        loData.Dispose()

                        loResult.Files.Add(lsFileName)
                    Next
                End If

                loResult.Result = eReportStatus.Success
            Catch ex As Exception
                loResult.Result = ReportUtils.HandleException(ex)
            Finally
                loData?.Dispose()
                ' After Close a StreamWriter's BaseStream is Nothing, so this skips writers the
                ' loop has already closed and closes only one left open by an exception.
                If loWriter IsNot Nothing AndAlso loWriter.BaseStream IsNot Nothing Then
                    loWriter.Close()
                End If
            End Try

            Return loResult
        End Function

        ''' <summary>
        ''' Produces one PDF for all selections: an inputs section, a table of selections, then for
        ''' each actual selection (only when analyzed) two chart images and the segment table. One
        ''' chart object and one grid are reused for every selection.
        ''' </summary>
        Public Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis, ByVal asFolder As String) As ReportResults
            Dim lsFileName As String
            Dim loDocument As PdfDocument = Nothing
            Dim loChart As New ChartEx()
            Dim loTable As PdfTable = Nothing
            Dim loExpandedSelection As ExpandedSelection
            Dim loResult As New ReportResults

            Try
                loTable = New PdfTable()
                loDocument = New PdfDocument(0.5F)

                loDocument.AddPage()
                loDocument.Title = Strings.ReportTitle

                loDocument.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisFaulting, eStyle.Heading1, True)

                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.Inputs, eStyle.Heading2, True)
                loDocument.MoveDown()
                ' Each input line is built as the label, then the value's unit in short form, then
                ' a colon and the value.
                loDocument.AddParagraph(Strings.JointWindow & aoAnalysis.JointWindow.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.JointWindow.ToString(), eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.SegmentLength & aoAnalysis.SegmentLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.SegmentLength.ToString(), eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.IncludeCracks & ": " & aoAnalysis.IncludeCracks.ToString(), eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.IncludeJointsInLeaveOuts & ": " & aoAnalysis.IncludeJointsInLeaveOuts.ToString(), eStyle.Normal)

                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.Selections, eStyle.Heading2, True)
                ' Redraw is suspended while the grid is set up and resumed at the end. One fixed
                ' row holds the headers, and zero fixed columns means no row-header column.
                With loTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = TextAlignEnum.LeftTop
                    ' With AutoGenerateColumns set, binding the table creates one grid column per
                    ' DataTable column, here file and section.
                    .DataSource = CreateSelectionTable(aoAnalysis)
                    .UpdateColumnFormats()
                    ' With two generated columns and no fixed column, LastCol is the section
                    ' column, which is right-aligned while the file column stays left-aligned.
                    .Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With

                loDocument.MoveDown()

                loDocument.AddTable(loTable.GridEx)

                If aoAnalysis.Analyzed Then
                    For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                        ' The expanded selection is used only for the page heading text.
                        loExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)

                        loDocument.AddPage()
                        loDocument.AddParagraph(loExpandedSelection.Title, eStyle.Heading3, True)

                        ' The chart is reset and resized before each plot, so each image shows one
                        ' chart only, rendered to PNG and placed on the page.
                        loChart.Reset()
                        loChart.SetSize(7.25F, 4.25F)
                        Charts.ChartProfileMaxFaulting(loChart, loSelection.Key, True)

                        loDocument.MoveDown()
                        loDocument.Move(0, 12)
                        loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)

                        ' The second chart shows accumulated faulting after the maximum faulting
                        ' chart, on the same page.
                        loChart.Reset()
                        loChart.SetSize(7.25F, 4.25F)
                        Charts.ChartProfileAccumulatedFaulting(loChart, loSelection.Key, True)

                        loDocument.MoveDown()
                        loDocument.Move(0, 12)
                        loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)

                        With loTable.GridEx
                            .SuspendRedraw()
                            ' The grid that held the selections table is reset and rebound, so
                            ' every selection's segment table goes through the same grid object.
                            loTable.Reset()
                            .AutoGenerateColumns = True
                            .SetWidth(7)
                            .AutoResize = False
                            .Rows.Fixed = 1
                            .Cols.Fixed = 0
                            .DataSource = CreateProfileFaultingTable(aoAnalysis, loSelection.Key, " ")
                            .UpdateColumnFormats()
                            ' CreateProfileFaultingTable always has four columns (start, stop,
                            ' maximum, accumulated), so every one of these indexes exists, and all
                            ' are right-aligned as numbers.
                            .Cols(0).TextAlign = TextAlignEnum.RightTop
                            .Cols(1).TextAlign = TextAlignEnum.RightTop
                            .Cols(2).TextAlign = TextAlignEnum.RightTop
                            .Cols(3).TextAlign = TextAlignEnum.RightTop
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With

                        ' Each segment table starts on a new page after the two charts.
                        loDocument.AddPage()
                        loDocument.AddTable(loTable.GridEx)
                    Next
                End If

                ' The header and footer texts are added once every page exists, and AddFooters is
                ' called after both AddFooter calls.
                loDocument.AddHeader(Workspace.Project.Title, StringAlignment.Far)

                loDocument.AddFooter("ZaldaTix " & ReportUtils.VersionText, StringAlignment.Near)
                ' The "f" format gives the long date with short time in the current culture.
                loDocument.AddFooter(DateTime.Now.ToString("f", Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)

                loDocument.AddFooters()

                ' The name takes the Results tag and no selection, since one PDF covers every
                ' selection.
                lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.AutomatedFaulting, Strings.Results, "pdf")
                loDocument.Save(lsFileName)

                loResult.Files.Add(lsFileName)
                loResult.Result = eReportStatus.Success
            Catch ex As Exception
                loResult.Result = ReportUtils.HandleException(ex)
            Finally
                ' Table, chart and document are disposed on every path, including after a failed
                ' save.
                loTable?.Dispose()
                loChart?.Dispose()
                loDocument?.Dispose()
            End Try

            Return loResult
        End Function

        ''' <summary>
        ''' Lists each entry of SelectedProfiles, not ActualSelections, as a file name and section
        ''' name pair of strings; taking IAnalysis lets any analysis type supply it.
        ''' </summary>
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable
            Dim loExpandedSelection As ExpandedSelection
            Dim loResult As New DataTable()
            Dim loRow As DataRow

            loResult.Locale = Globalization.CultureInfo.CurrentCulture
            loResult.Columns.Add(Strings.File, GetType(String))
            loResult.Columns.Add(Strings.Section, GetType(String))
            For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
                loExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
                loRow = loResult.Rows.Add()
                loRow(0) = loExpandedSelection.File.Name
                loRow(1) = loExpandedSelection.Section.Name
            Next

            Return loResult
        End Function

        ''' <summary>
        ''' Builds one row per segment of the given selection: start and stop location, maximum
        ''' faulting and accumulated faulting. Headers join words with asHeaderSeparator, and the
        ''' faulting unit label (millimeters or inches) follows the project's metric flag. The
        ''' values are stored as they come, with no conversion.
        ''' </summary>
        Public Shared Function CreateProfileFaultingTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis, ByVal asSelectionKey As String, ByVal asHeaderSeparator As String) As DataTable
            Dim loSelection As ExpandedSelection
            Dim loResult As New DataTable()
            Dim loFormat As Globalization.NumberFormatInfo
            Dim loRow As DataRow

            loResult.Locale = Globalization.CultureInfo.CurrentCulture

            loResult.Columns.Add(Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText, GetType(Double))
            loResult.Columns.Add(Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText, GetType(Double))

            If Workspace.Project.UsingMetric.GetValue Then
                loResult.Columns.Add(Strings.Maximum & asHeaderSeparator & Strings.Faulting & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
                loResult.Columns.Add(Strings.Accumulated & asHeaderSeparator & Strings.Faulting & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            Else
                loResult.Columns.Add(Strings.Maximum & asHeaderSeparator & Strings.Faulting & UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
                loResult.Columns.Add(Strings.Accumulated & asHeaderSeparator & Strings.Faulting & UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            End If

            ' Each column gets its own format object under the EPND_TYPEFORMAT key: 4 for the
            ' location columns and 2 for the faulting columns.
            loFormat = Utils.CreateNumberFormatInfo(4)
            loResult.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            loFormat = Utils.CreateNumberFormatInfo(4)
            loResult.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            loFormat = Utils.CreateNumberFormatInfo(2)
            loResult.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            loFormat = Utils.CreateNumberFormatInfo(2)
            loResult.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            ' A selection with no segments gets a table with headers and no rows, and its file is
            ' not expanded at all.
            If aoAnalysis.Segments(asSelectionKey).Count <> 0 Then
                loSelection = aoAnalysis.ActualSelections(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)

                For Each loSegment As Segment In aoAnalysis.Segments(asSelectionKey)
                    loRow = loResult.Rows.Add()
                    ' Segment start and stop are held as indexes and become locations through the
                    ' selection's file; for example, StartIndex 10 and StopIndex 50 give the
                    ' location values at those two indexes.
                    loRow(0) = Utils.GetLocationValue(loSelection.File, loSegment.StartIndex.GetValue())
                    loRow(1) = Utils.GetLocationValue(loSelection.File, loSegment.StopIndex.GetValue())
                    loRow(2) = loSegment.MaximumFaulting.GetValue()
                    loRow(3) = loSegment.AccumulatedFaulting.GetValue()
                Next
            End If

            Return loResult
        End Function

        ''' <summary>
        ''' Builds one row per joint of a single segment from a given file: joint key, location and
        ''' faulting. Unlike the analysis overload, the location header, metric choice and milepost
        ''' choice all come from aUnits, not from the project.
        ''' </summary>
        Public Shared Function CreateJointFaultingTable(ByVal aFile As DataFile, ByVal aoSegment As Segment, ByVal aUnits As UnitInformation) As DataTable
            Dim loRow As DataRow
            Dim loJoint As AfmJoint
            Dim loResult As New DataTable()
            Dim loFormat As Globalization.NumberFormatInfo
            ' The distance unit is read once up front and used for every row's GetDistance call.
            Dim loOriginalDistanceUnit As eUnit = aUnits.DistanceUnit

            loResult.Locale = Globalization.CultureInfo.CurrentCulture
            loResult.Columns.Add("Key", GetType(String))
            loResult.Columns.Add(aUnits.LocationText, GetType(Double))
            If aUnits.UsingMetric Then
                loResult.Columns.Add(Strings.Faulting & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            Else
                loResult.Columns.Add(Strings.Faulting & UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            End If

            loFormat = Utils.CreateNumberFormatInfo(4)
            loResult.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            loFormat = Utils.CreateNumberFormatInfo(2)
            loResult.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            If aoSegment.Joints.Count > 0 Then
                For Each loJoint In aoSegment.Joints
                    loRow = loResult.Rows.Add()

                    loRow(0) = loJoint.Key

                    ' Locations are given as mileposts when aUnits says so, and otherwise as
                    ' distances in the captured unit.
                    If aUnits.UsingMileposts Then
                        loRow(1) = aFile.GetMilepost(loJoint.LocationIndex.GetValue)
                    Else
                        loRow(1) = aFile.GetDistance(loJoint.LocationIndex.GetValue, loOriginalDistanceUnit)
                    End If

                    loRow(2) = loJoint.Faulting.GetValue
                Next
            End If

            Return loResult
        End Function

        ''' <summary>
        ''' Lists every joint of every segment in the selection, one row each. The segment label is
        ''' written only on the first joint row of a segment, and the rest keep an empty first cell.
        ''' For example, a segment with 3 joints followed by one with 2 gives 5 rows, labelled at
        ''' rows 0 and 3. A segment with no joints adds no rows and so no label.
        ''' </summary>
        Public Shared Function CreateJointFaultingTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis, ByVal asSelectionKey As String, ByVal aUnits As UnitInformation) As DataTable
            Dim lbShowKey As Boolean
            Dim loRow As DataRow
            Dim loResult As New DataTable()
            Dim loFile As DataFile
            Dim loJoint As AfmJoint
            ' Headers and the metric choice follow Workspace.Project, while the
            ' milepost-or-distance choice and the distance unit come from aUnits.
            Dim loOriginalDistanceUnit As eUnit = aUnits.DistanceUnit

            loResult.Locale = Globalization.CultureInfo.CurrentCulture
            loResult.Columns.Add(Strings.Segment & " " & Workspace.Project.LocationText, GetType(String))
            loResult.Columns.Add(Workspace.Project.LocationText, GetType(Double))
            If Workspace.Project.UsingMetric.GetValue Then
                loResult.Columns.Add(Strings.Faulting & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            Else
                loResult.Columns.Add(Strings.Faulting & UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))
            End If

            ' The selection's file is resolved once and reused to turn every joint's location
            ' index into a milepost or distance.
            loFile = aoAnalysis.ActualSelections(asSelectionKey).Expand(aoAnalysis.FilesReadOnly).File

            For Each loSegment As Segment In aoAnalysis.Segments(asSelectionKey)
                ' The flag is reset per segment so each segment's label appears exactly once, on
                ' its first joint row.
                lbShowKey = True

                For Each loJoint In loSegment.Joints
                    loRow = loResult.Rows.Add()
                    If lbShowKey Then
                        loRow(0) = Utils.SegmentToString(loSegment, loFile)
                        lbShowKey = False
                    End If

                    If aUnits.UsingMileposts Then
                        loRow(1) = loFile.GetMilepost(loJoint.LocationIndex.GetValue)
                    Else
                        loRow(1) = loFile.GetDistance(loJoint.LocationIndex.GetValue, loOriginalDistanceUnit)
                    End If

                    loRow(2) = loJoint.Faulting.GetValue
                Next
            Next

            Return loResult
        End Function
    End Class
End Namespace

' Builds the ride-quality analysis reports as PDF, Excel workbooks and text files. CreateReport
' takes the ride-quality analysis from the project and passes it to ToPDF, ToExcel or ToTextFiles
' according to the requested report type. Each writer branches on the analysis interval
' (continuous, fixed or full), builds tables with CreateResultsFixedTable,
' CollectContinuousProfiles, WriteLeaveOutsToTable or the Tables helpers, and writes them out.
' Every saved file path is added to a ReportResults, whose Result ends as Success or as the status
' from an exception handler. The table builders read shared settings from Workspace.Project, such
' as location text, mileposts, metric use and data files, so that project must be loaded first.
Imports System.Globalization
Imports System.Drawing
Imports C1.Win.C1Chart
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Common
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.RQ
Imports System.IO
Imports ZaldaTix.Languages
Imports OfficeOpenXml
Imports LORDATIX.Properties
Imports LORDATIX.UI.Win
Imports C1.Win.C1FlexGrid
Imports LORDATIX.Reports.PDF
Imports LORDATIX.Reports
Imports System.Drawing.Imaging
Imports ZaldaTix.Reports.Analyses
Namespace Analyses.RQ
    ''' <summary>
    ''' Report generator for the ride-quality analysis. It has no instance state beyond the
    ''' allowed-report list set in the constructor, and all of the table and file work is done in
    ''' shared methods.
    ''' </summary>
    Public NotInheritable Class RQGenerator
        Inherits ReportGenerator
        ''' <summary>
        ''' Registers the five report types this generator offers: summary PDF, XLS and TXT, and
        ''' detailed XLS and TXT. No detailed PDF is registered, and CreateReport has no branch for
        ''' one.
        ''' </summary>
        Public Sub New()
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
            AllowedReports.Add(eReportType.DetailedXLS)
            AllowedReports.Add(eReportType.DetailedTXT)
        End Sub
        ''' <summary>
        ''' Dispatches on the report type. The detailed and summary Excel and text variants share
        ''' one writer and differ only in the abDetailed flag. That flag matters only for the
        ''' continuous interval, where it adds the per-file chart-data files.
        ''' </summary>
        Public Overrides Function CreateReport(ByVal aoProject As ZaldaTix.Common.Project,
                            ByVal aiType As eReportType,
                            ByVal asFolder As String) As ReportResults
            ' DirectCast raises an InvalidCastException if the object stored under RideQuality is
            ' not an RQ Analysis. It does not convert the object.
            Dim loAnalysis As Common.Analyses.RQ.Analysis = DirectCast(aoProject.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)
            Select Case aiType
                Case eReportType.DetailedTXT : Return ToTextFiles(loAnalysis, asFolder, True)
                Case eReportType.DetailedXLS : Return ToExcel(loAnalysis, asFolder, True)
                Case eReportType.SummaryPDF : Return ToPDF(loAnalysis, asFolder)
                Case eReportType.SummaryTXT : Return ToTextFiles(loAnalysis, asFolder, False)
                Case eReportType.SummaryXLS : Return ToExcel(loAnalysis, asFolder, False)
                ' Any report type without a branch returns Nothing instead of a ReportResults, so
                ' callers must allow for a missing result.
                Case Else : Return Nothing
            End Select
        End Function
        ''' <summary>
        ''' Builds the fixed-interval results table for one data file. Each row is one segment that
        ''' is not left out. The columns are start and stop location, segment length, optional start
        ''' and stop latitude and longitude, and then the index values. asHeaderSeparator goes
        ''' between a caption and its unit: the file writers pass a space and the PDF passes vbCrLf,
        ''' so grid headers wrap onto two lines.
        ''' </summary>
        Public Shared Function CreateResultsFixedTable(aoAnalysis As Common.Analyses.RQ.Analysis, _
                                                  asFileKey As String, _
                                                  asHeaderSeparator As String) As DataTable
            Dim liInner As Integer
            Dim liIndex As Integer
            Dim liFirstCol As Integer
            Dim loRow As DataRow
            Dim loTable As DataTable
            Dim loUnit As LORDATIX.Units.Unit
            Dim lsUOM As String = ""
            Dim loSPs As IEnumerable(Of Common.SelectedProfile)
            Dim loNFI As Globalization.NumberFormatInfo
            Dim loType As Type = GetType(Single)
            ' Every selection on the requested file. Its count and order set both the IRI columns
            ' and the order in which value columns are filled.
            loSPs = aoAnalysis.SelectedProfiles.Where(Function(aoSelection) aoSelection.FileKey.GetValue = asFileKey)
            ' Mileposts are formatted with 4 decimals. Otherwise the number format follows the
            ' project's distance unit.
            If Workspace.Project.UsingMileposts.GetValue Then
                loNFI = Utils.CreateNumberFormatInfo(4)
            Else
                loNFI = Utils.CreateNumberFormatInfo(Workspace.Project.DistanceUnit)
            End If
            Dim lbIncludeLatLong As Boolean
            ' The four coordinate columns are added if any segment of any selection on this file
            ' has at least one route point. The loop stops at the first such selection.
            For liIndex = 0 To loSPs.Count - 1
                If aoAnalysis.CurrentRQIndex.ResultsFixed1(loSPs(liIndex).Key).SegmentStats.Any(Function(item) item.Route.Count > 0) Then
                    lbIncludeLatLong = True
                    Exit For
                End If
            Next
            loTable = New DataTable()
            loTable.Locale = CultureInfo.CurrentCulture
            ' The start and stop location columns are typed Single and carry the location format
            ' chosen above in their extended properties for the grid and file writers.
            loTable.Columns.Add(Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText, loType)
            loTable.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            loTable.Columns.Add(Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText, loType)
            loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            ' The column name stays "Length", and only the caption is localized with the fixed
            ' segment length unit. Code that looks up columns by name therefore does not depend on
            ' the language.
            loTable.Columns.Add("Length", GetType(Single))
            loTable.Columns(2).Caption = Strings.Length & asHeaderSeparator & aoAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
            loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, aoAnalysis.CurrentRQIndex.FixedSegmentLength.DisplayFormat)
            ' When the coordinate columns are present they sit at indices 3 to 6. The row fill
            ' below writes to those fixed positions, and the first value column moves from 3 to 7.
            If lbIncludeLatLong Then
                ' Latitude and longitude use 6 decimals and are typed Double, unlike the Single
                ' location and value columns.
                loNFI = Utils.CreateNumberFormatInfo(6)
                Dim loColumn As DataColumn
                loColumn = loTable.Columns.Add("StartLatitude", GetType(Double))
                loColumn.Caption = Strings.LocationStart & " " & Strings.Latitude
                loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                loColumn = loTable.Columns.Add("StartLongitude", GetType(Double))
                loColumn.Caption = Strings.LocationStart & " " & Strings.Longitude
                loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                loColumn = loTable.Columns.Add("StopLatitude", GetType(Double))
                loColumn.Caption = Strings.LocationStop & " " & Strings.Latitude
                loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                loColumn = loTable.Columns.Add("StopLongitude", GetType(Double))
                loColumn.Caption = Strings.LocationStop & " " & Strings.Longitude
                loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            End If
            ' loNFI is reused here for the index columns. Every value column takes the fixed
            ' threshold's display format and unit, whichever index is shown.
            loNFI = aoAnalysis.CurrentRQIndex.FixedThreshold.DisplayFormat
            loUnit = aoAnalysis.CurrentRQIndex.FixedThreshold.Unit
            ' When the threshold has no unit, lsUOM stays empty and captions carry no unit suffix.
            ' The RN caption never appends lsUOM at all.
            If Not loUnit Is Nothing Then lsUOM = asHeaderSeparator & loUnit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
            Dim loFile As DataFile = Nothing
            ' If the file key is not among the project files, no value columns and no rows are
            ' added, and the table is returned with only its location, length and coordinate
            ' columns.
            If Workspace.Project.Files.TryGetValue(asFileKey, loFile) Then
                ' The chosen index sets the value columns. HRI, MRI and RN each add one column.
                ' HRIandIRI and MRIandIRI add three: the combined index, then left IRI, then right
                ' IRI. IRI adds one column per selection on the file.
                Select Case aoAnalysis.RQIndex.GetValue
                    Case RideQualityIndex.HRI
                        ' Besides the format, each value column stores a file title in its
                        ' extended properties, which other parts of the program can read as a
                        ' series label.
                        With loTable.Columns.Add("HRI", loType)
                            .Caption = RQIndexType.ToString(RideQualityIndex.HRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name)
                        End With
                    Case RideQualityIndex.HRIandIRI
                        With loTable.Columns.Add("HRI", loType)
                            .Caption = RQIndexType.ToString(RideQualityIndex.HRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name)
                        End With
                        With loTable.Columns.Add("IRILeft", loType)
                            .Caption = Languages.Strings.Left & " - " & RQIndexType.ToString(RideQualityIndex.IRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name & ": " & Strings.Left)
                        End With
                        With loTable.Columns.Add("IRIRight", loType)
                            .Caption = Strings.Right & " - " & RQIndexType.ToString(RideQualityIndex.IRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name & ": " & Strings.Right)
                        End With
                    Case RideQualityIndex.IRI
                        Dim loES As Common.ExpandedSelection
                        For Each loSP In loSPs
                            loES = loSP.Expand(aoAnalysis.FilesReadOnly)
                            ' IRI columns are named from the current column count, so they stay
                            ' unique. For example, without coordinates, two selections produce
                            ' Col3 and Col4; with coordinates they produce Col7 and Col8.
                            With loTable.Columns.Add("Col" & loTable.Columns.Count.ToString(CultureInfo.InvariantCulture), loType)
                                .Caption = loES.Profile.Name.GetValue & " - " & RQIndexType.ToString(RideQualityIndex.IRI) & lsUOM
                                .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                                .ExtendedProperties.Add(Utils.EPND_FILETITLE, loES.Profile.Name.GetValue)
                            End With
                        Next
                    Case RideQualityIndex.MRI
                        With loTable.Columns.Add("MRI", loType)
                            .Caption = RQIndexType.ToString(RideQualityIndex.MRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name)
                        End With
                    Case RideQualityIndex.MRIandIRI
                        With loTable.Columns.Add("MRI", loType)
                            .Caption = RQIndexType.ToString(RideQualityIndex.MRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name)
                        End With
                        With loTable.Columns.Add("IRILeft", loType)
                            .Caption = Languages.Strings.Left & " - " & RQIndexType.ToString(RideQualityIndex.IRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name & ": " & Strings.Left)
                        End With
                        With loTable.Columns.Add("IRIRight", loType)
                            .Caption = Strings.Right & " - " & RQIndexType.ToString(RideQualityIndex.IRI) & lsUOM
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name & ": " & Strings.Right)
                        End With
                    Case RideQualityIndex.RN
                        With loTable.Columns.Add("RN", loType)
                            .Caption = RQIndexType.ToString(RideQualityIndex.RN)
                            .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
                            .ExtendedProperties.Add(Utils.EPND_FILETITLE, loFile.Name)
                        End With
                End Select
                ' Rows are created from the first ResultsFixed1 entry whose key starts with the
                ' file key. Every selection filled below is therefore expected to have the same
                ' kept segments in the same order. LINQ First throws an InvalidOperationException
                ' when no key matches.
                For Each loStats As Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1.First(Function(aoResult) aoResult.Key.StartsWith(asFileKey, StringComparison.Ordinal)).Value.SegmentStats
                    ' Left-out segments produce no row. The value loops apply the same LeaveOut
                    ' filter, which keeps their row counter aligned with the rows created here.
                    If Not loStats.LeaveOut Then
                        loRow = loTable.Rows.Add
                        'StartPoint
                        loRow(0) = Utils.GetLocationValue(loFile, loStats.StartIndex.GetValue)
                        'StopPoint
                        loRow(1) = Utils.GetLocationValue(loFile, loStats.StopIndex.GetValue)
                        'Length
                        loRow(2) = loStats.Length.GetValue
                        ' Segments without route points leave the four coordinate cells as DBNull,
                        ' even when the columns exist because another segment had a route.
                        If loStats.Route.Count > 0 Then
                            ' The first route point gives the start coordinates and the last gives
                            ' the stop coordinates. Y is written to the latitude columns and X to
                            ' the longitude columns.
                            loRow(3) = loStats.Route.First.Y
                            loRow(4) = loStats.Route.First.X
                            loRow(5) = loStats.Route.Last.Y
                            loRow(6) = loStats.Route.Last.X
                        End If
                    End If
                Next
                ' liFirstCol is the index of the first value column: 3 after start, stop and
                ' length, or 7 when the four coordinate columns come before it.
                If lbIncludeLatLong Then
                    liFirstCol = 7
                Else
                    liFirstCol = 3
                End If
                ' An empty ResultsFixed2 means only one result set exists. Each selection then
                ' fills its own column at liFirstCol plus its position in loSPs, matching the
                ' one-column-per-selection IRI layout.
                If aoAnalysis.CurrentRQIndex.ResultsFixed2.Count = 0 Then
                    'single data type, HRI, MRI, RN, or IRI
                    For liIndex = 0 To loSPs.Count - 1
                        liInner = 0
                        For Each loStats As Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(loSPs(liIndex).Key).SegmentStats
                            If Not loStats.LeaveOut Then
                                If loStats.Valid Then
                                    ' Valid segments store the index value. Invalid ones store
                                    ' Single.NaN instead of leaving DBNull, so the cell exists but
                                    ' shows as not a number.
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = loStats.Value.GetValue
                                Else
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = Single.NaN
                                End If
                                ' liInner counts only kept segments, so row N receives the N-th
                                ' kept segment. If a selection has more kept segments than rows
                                ' were created, Rows(liInner) throws.
                                liInner += 1
                            End If
                        Next
                    Next
                Else
                    'multiple columns of data, HRIIRI or MRIIRI
                    For liIndex = 0 To loSPs.Count - 1
                        liInner = 0
                        For Each loStats As Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(loSPs(liIndex).Key).SegmentStats
                            If Not loStats.LeaveOut Then
                                If loStats.Valid Then
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = loStats.Value.GetValue
                                Else
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = Single.NaN
                                End If
                                liInner += 1
                            End If
                        Next
                    Next
                    ' Shifts one column right so that ResultsFixed2 lands in the left-IRI column
                    ' added after the combined index column.
                    liFirstCol += 1
                    For liIndex = 0 To loSPs.Count - 1
                        liInner = 0
                        For Each loStats As Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed2(loSPs(liIndex).Key).SegmentStats
                            If Not loStats.LeaveOut Then
                                If loStats.Valid Then
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = loStats.Value.GetValue
                                Else
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = Single.NaN
                                End If
                                liInner += 1
                            End If
                        Next
                    Next
                    ' Shifts again so that ResultsFixed3 lands in the right-IRI column.
                    liFirstCol += 1
                    For liIndex = 0 To loSPs.Count - 1
                        liInner = 0
                        For Each loStats As Common.SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed3(loSPs(liIndex).Key).SegmentStats
                            If Not loStats.LeaveOut Then
                                If loStats.Valid Then
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = loStats.Value.GetValue
                                Else
                                    loTable.Rows(liInner)(liFirstCol + liIndex) = Single.NaN
                                End If
                                liInner += 1
                            End If
                        Next
                    Next
                End If
            End If
            Return loTable
        End Function
        ''' <summary>
        ''' Writes the Excel reports as one xlsx workbook per output and returns the list of saved
        ''' files. A failure part-way keeps the files already listed and replaces the status with
        ''' the handler's result.
        ''' </summary>
        Private Shared Function ToExcel(aoAnalysis As Common.Analyses.RQ.Analysis, asFolder As String, abDetailed As Boolean) As ReportResults
            Dim lsFileName As String
            Dim loPackage As ExcelPackage = Nothing
            Dim loWorksheet As ExcelWorksheet
            Dim loResults As ReportResults = New ReportResults()
            Try
                ' Continuous writes optional per-file chart data plus one defective-segment
                ' workbook per selection. Fixed writes one workbook per selection. Full writes a
                ' single workbook covering the whole analysis. Any other interval writes nothing
                ' but still reports Success.
                If aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                    If abDetailed Then
                        'continuous profile data
                        For Each lsKey As String In aoAnalysis.SelectedProfiles.FileKeys
                            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, Languages.Strings.Continuous & " - " &
                                                        aoAnalysis.FilesReadOnly(lsKey).Name & " - " &
                                                        Languages.Strings.ChartData, "xlsx")
                            ' A new package is created for each workbook and disposed right after
                            ' saving. The Finally block disposes whichever package loPackage
                            ' refers to last, which covers an exception thrown before the
                            ' per-iteration Dispose.
                            loPackage = New ExcelPackage()
                            loWorksheet = loPackage.Workbook.Worksheets.Add(Languages.Strings.AnalysisRideQuality)
                            ExcelHelpers.ChartTableToExcel2(CollectContinuousProfiles(aoAnalysis, lsKey), loWorksheet)
                            loPackage.SaveAs(New FileInfo(lsFileName))
                            loPackage.Dispose()
                            loResults.Files.Add(lsFileName)
                        Next
                    End If
                    'continuous results data
                    For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                        ' The file name is built from the selection, so each selection gets its
                        ' own workbook. The table, however, is built from the selection's key.
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, loSelection, True, Strings.DefectiveSegments, "xlsx")
                        Using loTable As DataTable = Tables.CreateResultsContinuousTable(aoAnalysis, loSelection.Key, " ")
                            loPackage = New ExcelPackage()
                            loWorksheet = loPackage.Workbook.Worksheets.Add(Strings.DefectiveSegments)
                            ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                            loPackage.SaveAs(New FileInfo(lsFileName))
                            loPackage.Dispose()
                            loResults.Files.Add(lsFileName)
                        End Using
                    Next
                ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                    'fixed data
                    For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, loSelection, True, Strings.FixedInterval, "xlsx")
                        ' The fixed table is built from the selection's file key. Two selections
                        ' on the same file therefore get workbooks with the same table content,
                        ' holding the values of every selection on that file.
                        Using loTable As DataTable = CreateResultsFixedTable(aoAnalysis, loSelection.FileKey.GetValue, " ")
                            loPackage = New ExcelPackage()
                            loWorksheet = loPackage.Workbook.Worksheets.Add(Languages.Strings.AnalysisRideQuality)
                            ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                            loPackage.SaveAs(New FileInfo(lsFileName))
                            loPackage.Dispose()
                            loResults.Files.Add(lsFileName)
                        End Using
                    Next
                ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
                    'fixed data
                    lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, Strings.Full, "xlsx")
                    Using loTable As DataTable = Tables.CreateResultsFullTable(aoAnalysis)
                        loPackage = New ExcelPackage()
                        loWorksheet = loPackage.Workbook.Worksheets.Add(Languages.Strings.AnalysisRideQuality)
                        ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        loPackage.Dispose()
                        loResults.Files.Add(lsFileName)
                    End Using
                End If
                ' Success is set only after every file in the chosen branch has been saved.
                loResults.Result = eReportStatus.Success
            Catch Ex As Exception
                ' Exceptions are mapped to a report status by ExcelHelpers here, whereas the text
                ' and PDF writers use ReportUtils.
                loResults.Result = ExcelHelpers.HandleException(Ex)
            Finally
                If Not loPackage Is Nothing Then loPackage.Dispose()
            End Try
            Return loResults
        End Function
        ''' <summary>
        ''' Writes the same outputs as ToExcel, in the same layout choices, as plain text files
        ''' through a StreamWriter. It returns the saved file names and a status in the same way.
        ''' </summary>
        Private Shared Function ToTextFiles(aoAnalysis As Common.Analyses.RQ.Analysis, asFolder As String, abDetailed As Boolean) As ReportResults
            Dim lsFileName As String
            Dim loWriter As StreamWriter = Nothing
            Dim loTable As DataTable = Nothing
            Dim loResults As ReportResults = New ReportResults()
            Try
                If aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                    If abDetailed Then
                        'continuous profile data
                        For Each lsKey As String In aoAnalysis.SelectedProfiles.FileKeys
                            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, Languages.Strings.Continuous & " - " & _
                                                        aoAnalysis.FilesReadOnly(lsKey).Name & " - " & _
                                                        Languages.Strings.ChartData, "txt")
                            Dim loTable2 As ChartTable = CollectContinuousProfiles(aoAnalysis, lsKey)
                            ' The False argument opens the file without appending, so an existing
                            ' file of the same name is overwritten.
                            loWriter = New StreamWriter(lsFileName, False)
                            Utils.ChartTableToText(loTable2, loWriter)
                            loWriter.Close()
                            loResults.Files.Add(lsFileName)
                        Next
                    End If
                    'continuous results data
                    For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, loSelection, True, Strings.DefectiveSegments, "txt")
                        ' Unlike ToExcel, tables are held in loTable outside a Using block. That
                        ' lets the Finally block dispose the table that was current when an
                        ' exception occurred.
                        loTable = Tables.CreateResultsContinuousTable(aoAnalysis, loSelection.Key, " ")
                        loWriter = New StreamWriter(lsFileName, False)
                        Utils.SaveDataTableToStream(loTable, loWriter)
                        loWriter.Close()
                        ' Each table is disposed once it is written. The Finally block disposes
                        ' the last one again, since loTable is not reset to Nothing.
                        loTable.Dispose()
                        loResults.Files.Add(lsFileName)
                    Next
                ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                    'fixed data
                    For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                        lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, loSelection, True, Strings.FixedInterval, "txt")
                        loTable = CreateResultsFixedTable(aoAnalysis,
                                                          loSelection.FileKey.GetValue(), " ")
                        loWriter = New StreamWriter(lsFileName, False)
                        Utils.SaveDataTableToStream(loTable, loWriter)
                        loWriter.Close()
                        loTable.Dispose()
                        loResults.Files.Add(lsFileName)
                    Next
                ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
                    'fixed data
                    lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, Strings.Full, "txt")
                    ' The single full-interval table is written to one text file, as in the Excel
                    ' branch.
                    loTable = Tables.CreateResultsFullTable(aoAnalysis)
                    loWriter = New StreamWriter(lsFileName, False)
                    Utils.SaveDataTableToStream(loTable, loWriter)
                    loWriter.Close()
                    loTable.Dispose()
                    loResults.Files.Add(lsFileName)
                End If
                loResults.Result = eReportStatus.Success
            Catch Ex As Exception
                loResults.Result = ReportUtils.HandleException(Ex)
            Finally
                ' Cleanup for an exception part-way: the current table is disposed, and the writer
                ' is closed if it is still open.
                If Not loTable Is Nothing Then loTable.Dispose()
                If Not loWriter Is Nothing Then
                    ' A StreamWriter that has been closed returns Nothing for BaseStream, so only
                    ' a writer left open by an exception is closed here.
                    If Not loWriter.BaseStream Is Nothing Then loWriter.Close()
                End If
            End Try
            Return loResults
        End Function
        ''' <summary>
        ''' Builds a single summary PDF in this order: title, inputs, selections, optional
        ''' leave-outs, results tables and charts, then header and footers, before saving. One grid
        ''' and one chart object are reused for every table and image.
        ''' </summary>
        Private Shared Function ToPDF(aoAnalysis As Common.Analyses.RQ.Analysis, _
                                     asFolder As String) As ReportResults
            Dim lsFileName As String
            Dim loDoc As PdfDocument = Nothing
            Dim loPdfTable As New PdfTable()
            Dim loChart As New ChartEx()
            Dim loReportResults As New ReportResults()
            ' The grid is set up before the Try block with automatic columns, a fixed width, no
            ' automatic resizing, one fixed header row and no fixed columns. The selections
            ' section repeats the same settings before binding.
            With loPdfTable.GridEx
                .SuspendRedraw()
                .AutoGenerateColumns = True
                .SetWidth(7.0!)
                .AutoResize = False
                .Rows.Fixed = 1
                .Cols.Fixed = 0
                .ResumeRedraw()
            End With
            ' Copies the analysis-level leave-out setting onto the current index before any
            ' results table is built. This change stays on the analysis after the report is
            ' finished.
            aoAnalysis.CurrentRQIndex.ExcludeLeaveOuts = aoAnalysis.ExcludeLeaveOuts
            Try
                loDoc = New PdfDocument(0.5F)
                loDoc.AddPage()
                loDoc.Title = Strings.ReportTitle
                'analysis name
                loDoc.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisRideQuality, eStyle.Heading1, True)
                loDoc.MoveDown()
                'inputs
                loDoc.AddParagraph(Strings.Inputs, eStyle.Heading2, True)
                loDoc.MoveDown()
                ' The threshold and base length are printed only for the fixed and continuous
                ' intervals. The full interval prints no inputs.
                If aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                    If aoAnalysis.CurrentRQIndex.FixedThreshold.HasUnits Then
                        ' When the threshold has units, the unit's short name goes between the
                        ' label and the colon. Without units, the label is followed directly by
                        ' the colon and value.
                        loDoc.AddParagraph(Strings.RQThreshold & aoAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.CurrentRQIndex.FixedThreshold.ToString(), eStyle.Normal)
                    Else
                        loDoc.AddParagraph(Strings.RQThreshold & ": " & aoAnalysis.CurrentRQIndex.FixedThreshold.ToString(), eStyle.Normal)
                    End If
                    loDoc.MoveDown()
                    loDoc.AddParagraph(Strings.Baselength & aoAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.CurrentRQIndex.FixedSegmentLength.ToString(), eStyle.Normal)
                ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                    If aoAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
                        loDoc.AddParagraph(Strings.RQThreshold & aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.CurrentRQIndex.ContinuousThreshold.ToString(), eStyle.Normal)
                    Else
                        loDoc.AddParagraph(Strings.RQThreshold & ": " & aoAnalysis.CurrentRQIndex.ContinuousThreshold.ToString(), eStyle.Normal)
                    End If
                    loDoc.MoveDown()
                    loDoc.AddParagraph(Strings.Baselength & aoAnalysis.CurrentRQIndex.ContinuousSegmentLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.CurrentRQIndex.ContinuousSegmentLength.ToString(), eStyle.Normal)
                End If
                loDoc.MoveDown()
                'selections
                loDoc.AddParagraph(Strings.Selections, eStyle.Heading2, True)
                With loPdfTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(7.0!)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    ' The selection table is bound, with its first column aligned left and its
                    ' last column aligned right, and columns and row heights are fitted before the
                    ' grid is added to the document.
                    .DataSource = Tables.CreateSelectionTable(aoAnalysis)
                    .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = TextAlignEnum.LeftTop
                    .Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loDoc.MoveDown()
                loDoc.AddTable(loPdfTable.GridEx)
                ' The leave-outs section lists, per data file, the ignore sections that overlap
                ' the selection. Files with no overlapping ignore sections get no heading or
                ' table.
                If aoAnalysis.ExcludeLeaveOuts Then
                    Dim loList As New List(Of String)()
                    Dim loTable As DataTable
                    loDoc.MoveDown()
                    loDoc.AddParagraph(Strings.LeaveOuts, eStyle.Heading2, True)
                    For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                        ' Files are deduplicated by key, so each file is listed once. Its
                        ' leave-outs are measured against the section of the first selection seen
                        ' on that file; later selections on the same file are skipped.
                        If Not loList.Contains(loSelection.FileKey.GetValue) Then
                            With loSelection.Expand(aoAnalysis.FilesReadOnly)
                                loList.Add(loSelection.FileKey.GetValue)
                                loTable = WriteLeaveOutsToTable(.File, .Section)
                                If loTable.Rows.Count <> 0 Then
                                    With loPdfTable.GridEx
                                        .SuspendRedraw()
                                        ' The grid content is cleared before it is re-bound, so
                                        ' each leave-out table starts without the rows of the
                                        ' previous table.
                                        loPdfTable.GridEx.Clear(ClearFlags.Content)
                                        .DataSource = loTable
                                        .UpdateColumnFormats()
                                        .AutoSizeCols()
                                        .AutoSizeHeight()
                                        .ResumeRedraw()
                                    End With
                                    loDoc.MoveDown()
                                    loDoc.AddParagraph(.File.Name, eStyle.Heading3, True)
                                    loDoc.MoveDown()
                                    ' Adds 12 extra units of vertical space below the heading
                                    ' before the table, as the results section also does.
                                    loDoc.Move(0, 12)
                                    loDoc.AddTable(loPdfTable.GridEx)
                                End If
                            End With
                        End If
                    Next
                End If
                ' The results section is written only when the analysis has been run. Without it,
                ' the PDF still holds the inputs, selections and leave-outs.
                If aoAnalysis.Analyzed Then
                    loDoc.MoveDown()
                    'results
                    loDoc.AddParagraph(Strings.Results, eStyle.Heading2, True)
                    If aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Continuous Then
                        'continuous interval
                        loChart.Reset()
                        loChart.SetSize(7.25, 6)
                        Charts.DrawContinuousChart(loChart, True)
                        loDoc.MoveDown()
                        loDoc.AddImage(loChart.GetImage(ImageFormat.Png), True)
                        loDoc.Move(0, 12) 'little extra spaced needed
                        With loPdfTable.GridEx
                            For Each loSelection As Common.SelectedProfile In aoAnalysis.SelectedProfiles
                                Dim loES As Common.ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
                                .SuspendRedraw()
                                loPdfTable.GridEx.Clear(ClearFlags.Content)
                                .DataSource = Tables.CreateResultsContinuousTable(aoAnalysis, loSelection.Key, " ")
                                .UpdateColumnFormats()
                                ' Every column is aligned right, including the location columns.
                                For liIndex As Integer = 0 To .LastCol
                                    .Cols(liIndex).TextAlign = TextAlignEnum.RightCenter
                                Next
                                .AutoSizeCols()
                                .ResumeRedraw()
                                loDoc.MoveDown()
                                loDoc.AddParagraph(loES.Title, eStyle.Heading3, True)
                                loDoc.MoveDown()
                                loDoc.AddTable(loPdfTable.GridEx)
                            Next
                        End With
                    ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Fixed Then
                        ' For the fixed interval, each file gets a heading, its results table and
                        ' then its chart. RN uses its own chart routine; every other index uses
                        ' DrawFixed.
                        For Each lsFileKey As String In aoAnalysis.SelectedProfiles.FileKeys
                            loDoc.MoveDown()
                            loDoc.AddParagraph(Common.Workspace.Project.Files(lsFileKey).Name, eStyle.Heading3, True)
                            With loPdfTable.GridEx
                                .SuspendRedraw()
                                loPdfTable.GridEx.Clear(ClearFlags.Content)
                                ' vbCrLf as the header separator puts each unit on a second header
                                ' line. AutoSizeRow(0) then gives the header row room for both
                                ' lines.
                                .DataSource = CreateResultsFixedTable(aoAnalysis, lsFileKey, vbCrLf)
                                .UpdateColumnFormats()
                                For liIndex As Integer = 0 To .LastCol
                                    ' Only the header cells are aligned left and top; the data
                                    ' cells keep the alignment set by UpdateColumnFormats.
                                    .Cols(liIndex).TextAlignFixed = TextAlignEnum.LeftTop
                                Next
                                .AutoSizeCols()
                                .AutoSizeRow(0)
                                .ResumeRedraw()
                            End With
                            loDoc.MoveDown()
                            loDoc.Move(0, 12) 'little extra spaced needed
                            loDoc.AddTable(loPdfTable.GridEx)
                            loChart.Reset()
                            loChart.SetSize(7.25, 6)
                            If aoAnalysis.RQIndex.GetValue = RideQualityIndex.RN Then
                                Charts.DrawFixedRN(loChart, lsFileKey, True)
                            Else
                                Charts.DrawFixed(loChart, lsFileKey, True)
                            End If
                            loDoc.MoveDown()
                            loDoc.Move(0, 12) 'little extra spaced needed
                            loDoc.AddImage(loChart.GetImage(ImageFormat.Png), True)
                        Next
                    ElseIf aoAnalysis.RQInterval.GetValue = RQIntervalType.eRQIntervalType.Full Then
                        'fixed data
                        With loPdfTable.GridEx
                            .SuspendRedraw()
                            ' The whole table object is reset here and every grid setting is
                            ' applied again, so this branch does not depend on the state left by
                            ' earlier tables. Sort position markers are also hidden.
                            loPdfTable.Reset()
                            .ShowSortPosition = ShowSortPositionEnum.None
                            .AutoGenerateColumns = True
                            .SetWidth(7.0!)
                            .AutoResize = False
                            .Rows.Fixed = 1
                            .Cols.Fixed = 0
                            .DataSource = Tables.CreateResultsFullTable(aoAnalysis)
                            .UpdateColumnFormats()
                            ' Rows are sorted ascending on column 0, which groups the
                            ' full-interval results by file.
                            .Sort(SortFlags.Ascending, 0) 'by file
                            ' For every index except IRI, the columns from index 2 on are aligned
                            ' right. Under IRI those columns keep the alignment from
                            ' UpdateColumnFormats.
                            If aoAnalysis.RQIndex.GetValue <> RideQualityIndex.IRI Then
                                For liIndex As Integer = 2 To .LastCol
                                    .Cols(liIndex).TextAlign = TextAlignEnum.RightCenter
                                Next
                            End If
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loDoc.MoveDown()
                        loDoc.AddTable(loPdfTable.GridEx)
                    End If
                End If
                ' The header and footers are added after all the content. AddFooters is called
                ' after both AddFooter calls.
                loDoc.AddHeader(Workspace.Project.Title, StringAlignment.Far)
                loDoc.AddFooter("ZaldaTix " & ReportUtils.VersionText, StringAlignment.Near)
                ' The footer timestamp uses the "f" pattern, which is the full date with a short
                ' time in the current culture.
                loDoc.AddFooter(Date.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
                loDoc.AddFooters()
                ' The PDF name is built from the analysis type and the Results label only, so each
                ' run overwrites or reuses the same file name in that folder.
                lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.RideQuality, Strings.Results, "pdf")
                loDoc.Save(lsFileName)
                loReportResults.Files.Add(lsFileName)
                loReportResults.Result = eReportStatus.Success
            Catch ex As Exception
                loReportResults.Result = ReportUtils.HandleException(ex)
            Finally
                ' Disposes the grid, the chart and the document whether or not an exception
                ' occurred. The document is Nothing only when its constructor was never reached or
                ' threw.
                If Not loPdfTable Is Nothing Then loPdfTable.Dispose()
                If Not loChart Is Nothing Then
                    loChart.Dispose()
                End If
                If Not loDoc Is Nothing Then loDoc.Dispose()
            End Try
            Return loReportResults
        End Function
        ''' <summary>
        ''' Lists the ignore sections of a file that overlap the given section, with start and stop
        ''' location, length and name. Start and stop are given in mileposts or the file's distance
        ''' values. Length is always in meters for metric projects and feet otherwise.
        ''' </summary>
        Public Shared Function WriteLeaveOutsToTable(aoFile As DataFile, aoSection As Section) As DataTable
            Dim loTable As New DataTable
            Dim loDR As DataRow
            Dim leDist As LORDATIX.Units.eUnit
            If Workspace.Project.UsingMetric.GetValue Then
                leDist = LORDATIX.Units.eUnit.Meters
            Else
                leDist = LORDATIX.Units.eUnit.Feet
            End If
            loTable.Locale = CultureInfo.CurrentCulture
            loTable.Columns.Add(Strings.LocationStart & " " & Workspace.Project.LocationText, GetType(Double))
            loTable.Columns.Add(Strings.LocationStop & " " & Workspace.Project.LocationText, GetType(Double))
            loTable.Columns.Add(Strings.Length & " " & LORDATIX.Units.UnitConversion.Units(leDist).ToString(LORDATIX.Units.UnitFormat.LongNameParantheses), GetType(Double))
            loTable.Columns.Add(Strings.Name, GetType(String))
            ' All three numeric columns use 3 decimals, whatever the location or length unit.
            Dim loNFI As Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(3)
            loTable.Columns(0).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNFI)
            For Each loSection As Section In aoFile.Sections
                ' The given section itself is skipped, even if it is an ignore section.
                If loSection.Key <> aoSection.Key Then
                    If loSection.Type.GetValue = eSectionType.Ignore Then
                        ' A section overlaps if it starts inside the range from start up to but
                        ' not including stop, or starts before the range and ends after its start.
                        ' For example, with a section from 100 to 200, an ignore section from 50
                        ' to 120 is listed. Ignore sections from 200 to 250 and from 50 to 100 are
                        ' not, since they only touch the ends.
                        If (loSection.StartIndex >= aoSection.StartIndex AndAlso _
                            loSection.StartIndex < aoSection.StopIndex) OrElse _
                            (loSection.StartIndex < aoSection.StartIndex AndAlso _
                             loSection.StopIndex > aoSection.StartIndex) Then
                            loDR = loTable.Rows.Add
                            ' Start and stop follow the project's location mode: milepost values
                            ' when mileposts are used, otherwise distance values at the section's
                            ' indices.
                            If Workspace.Project.UsingMileposts.GetValue Then
                                loDR(0) = aoFile.Mileposts.GetValue(loSection.StartIndex)
                                loDR(1) = aoFile.Mileposts.GetValue(loSection.StopIndex)
                            Else
                                loDR(0) = aoFile.Distance.GetValue(loSection.StartIndex)
                                loDR(1) = aoFile.Distance.GetValue(loSection.StopIndex)
                            End If
                            ' The length is taken from distance in the chosen unit, not from the
                            ' location columns, so it stays a true distance even when mileposts
                            ' are shown.
                            loDR(2) = aoFile.Distance.GetValue(loSection.StopIndex, leDist) - aoFile.Distance.GetValue(loSection.StartIndex, leDist)
                            loDR(3) = loSection.Name
                        End If
                    End If
                End If
            Next
            Return loTable
        End Function
        ''' <summary>
        ''' Builds chart data for one file. The first column holds location values, followed by one
        ''' index-output column per selection on that file, each titled with the selection's title
        ''' and the index name.
        ''' </summary>
        Public Shared Function CollectContinuousProfiles(aoAnalysis As Common.Analyses.RQ.Analysis, asFileKey As String) As ChartTable
            Dim lsTitle As String
            Dim leUnit As LORDATIX.Units.eUnit
            Dim loOut As New ChartTable()
            For Each loSP In aoAnalysis.SelectedProfiles.Where(Function(aoItem) aoItem.FileKey.GetValue = asFileKey)
                Dim loES As Common.ExpandedSelection = loSP.Expand(aoAnalysis.FilesReadOnly)
                Dim loRes As ResultsContinuous = aoAnalysis.CurrentRQIndex.ResultsContinuous(loSP.Key)
                ' The location column and the leave-out status come from the first selection only,
                ' using its uncropped start and stop indices. Later selections on the file are
                ' added as value columns and are expected to cover the same range.
                If loOut.Titles.Count = 0 Then
                    loOut.LeaveOutStatus = loRes.LeaveOutStatusCropped.GetValues
                    loOut.Titles.Add(Workspace.Project.LocationText)
                    loOut.Values.Add(Utils.GetLocations(loES.File, loRes.UncroppedStartIndex.GetValue, loRes.UncroppedStopIndex.GetValue))
                End If
                lsTitle = loES.Title & " - " & aoAnalysis.RQIndex.ToString
                ' RN titles get no unit. For other indices, the unit of the continuous threshold
                ' is appended, and the same unit is used to convert the output values.
                If aoAnalysis.RQIndex.GetValue <> RideQualityIndex.RN Then
                    leUnit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ID
                    lsTitle &= LORDATIX.Units.UnitConversion.Units(leUnit).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
                End If
                loOut.Titles.Add(lsTitle)
                ' The cropped output is added in leUnit, in the same order as its title, so that
                ' Titles and Values stay paired column by column.
                loOut.Values.Add(loRes.OutputCropped.GetValues(leUnit))
            Next
            Return loOut
        End Function
    End Class
End Namespace

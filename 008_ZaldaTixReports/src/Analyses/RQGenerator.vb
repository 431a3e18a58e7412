' Produces ride-quality analysis reports as PDF documents, Excel workbooks or text files.
' CreateReport takes the project's RQ analysis and passes it to ToPDF, ToExcel or ToTextFiles
' according to the report type. Each writer then branches on the analysis interval setting:
' continuous, fixed interval or full. CreateResultsFixedTable, WriteLeaveOutsToTable and
' CollectContinuousProfiles turn analysis results into DataTables or chart tables, which the
' writers hand to shared Utils helpers or bind to a grid drawn into the PDF. Each writer returns a
' ReportResults holding the saved file paths and a status, and logs any exception it catches to
' the application event log.
Namespace Analyses
    ''' <summary>
    ''' Every table builder and writer is Shared, so CreateReport is the only member that needs an
    ''' instance.
    ''' </summary>
    Public NotInheritable Class RQGenerator
        Inherits ReportGenerator

		''' <summary>
		''' Registers the five report types in the inherited AllowedReports list; they are exactly
		''' the five cases CreateReport handles.
		''' </summary>
		Public Sub New()
			AllowedReports.Add(eReportType.SummaryPDF)
			AllowedReports.Add(eReportType.SummaryXLS)
			AllowedReports.Add(eReportType.SummaryTXT)
			AllowedReports.Add(eReportType.DetailedXLS)
			AllowedReports.Add(eReportType.DetailedTXT)
		End Sub

        ''' <summary>
        ''' Detailed and summary TXT or XLS requests share one writer and differ only by the detail
        ''' flag, while PDF exists only as a summary. Any type outside the five cases falls through
        ''' to Nothing, so a caller must cope with a null result.
        ''' </summary>
        Public Overrides Function CreateReport(aoProject As Common.Project, aiType As eReportType, asFolder As String) As ReportResults
            Dim loAnalysis As Common.Analyses.RQ.Analysis = aoProject.Analyses(Common.AnalysisType.eAnalysisType.RQ)
            Select Case aiType
                Case eReportType.DetailedTXT
                    Return ToTextFiles(loAnalysis, asFolder, True)

                Case eReportType.DetailedXLS
                    Return ToExcel(loAnalysis, asFolder, True)

                Case eReportType.SummaryPDF
                    Return ToPDF(loAnalysis, asFolder)

                Case eReportType.SummaryTXT
                    Return ToTextFiles(loAnalysis, asFolder, False)

                Case eReportType.SummaryXLS
                    Return ToExcel(loAnalysis, asFolder, False)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the fixed-interval results table for a single file. Columns 0 to 2 hold start
        ''' location, stop location and segment length, and the index values start at column 3 in a
        ''' layout set by the chosen index type. Each column stores its number format under
        ''' extended-property key 0, and each value column also stores a series label under key 1.
        ''' asHeaderSeparator joins the parts of each caption; for example, vbCrLf gives two-line
        ''' headers.
        ''' </summary>
        Public Shared Function CreateResultsFixedTable(aoAnalysis As Common.Analyses.RQ.Analysis, asFileKey As String, asHeaderSeparator As String) As DataTable
            Dim liProfiles As Integer
            Dim loTable As DataTable
            Dim loUnit As LORDATIX.Unit
            Dim lsUnitLabel As String = String.Empty
            Dim loSelectedProfiles As IEnumerable(Of Common.SelectedProfile)
            Dim loNumberFormat As System.Globalization.NumberFormatInfo
            Dim loFile As LORDATIX.Profiles.File
            Dim loType As Type = GetType(Single)
            loFile = Common.Application.Project.Files(asFileKey)
            ' This sequence is lazy, so each later Count() call and each indexed access runs the
            ' Where again over SelectedProfiles. The order of the filtered profiles sets the order
            ' of the value columns.
            loSelectedProfiles = aoAnalysis.SelectedProfiles.Where(Function(s) s.FileKey.GetValue() = asFileKey)
            ' With mileposts in use, the location columns get the format built from the fixed
            ' argument 4; otherwise the format comes from the project distance unit.
            loNumberFormat = If(Common.Application.Project.UsingMileposts.GetValue(), Utils.CreateNumberFormatInfo(4), Utils.CreateNumberFormatInfo(Common.Application.Project.DistanceUnit))
            'table construction
            loTable = New DataTable()
            ' Uses the current culture so the table formats its values the same way the user sees
            ' them elsewhere.
            loTable.Locale = Globalization.CultureInfo.CurrentCulture
            loTable.Columns.Add(My.Resources.Strings.LocationStart & asHeaderSeparator & Common.Application.Project.LocationText, loType)
            loTable.Columns(0).ExtendedProperties.Add(0, loNumberFormat)
            loTable.Columns.Add(My.Resources.Strings.LocationStop & asHeaderSeparator & Common.Application.Project.LocationText, loType)
            loTable.Columns(1).ExtendedProperties.Add(0, loNumberFormat)
            ' The column name stays the fixed text "Segment Length", while the caption on the next
            ' line is localized and carries the segment-length unit.
            loTable.Columns.Add("Segment Length", GetType(Single))
            loTable.Columns(2).Caption = My.Resources.Strings.Length & asHeaderSeparator & aoAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(2)
            loTable.Columns(2).ExtendedProperties.Add(0, aoAnalysis.CurrentRQIndex.FixedSegmentLength.DisplayFormat)

            ' Every value column shares the threshold's display format and unit. A threshold
            ' without a unit leaves lsUnitLabel empty, so those captions get no unit suffix.
            loNumberFormat = aoAnalysis.CurrentRQIndex.FixedThreshold.DisplayFormat
            loUnit = aoAnalysis.CurrentRQIndex.FixedThreshold.Unit
            If loUnit IsNot Nothing Then
                lsUnitLabel = asHeaderSeparator & loUnit.ToString(2)
            End If

            ' The column layout chosen here must match the fill loops further down. IRI, RN and
            ' SFC add one value column at index 3, and PCI and RNSd add three at indexes 3, 4 and
            ' 5. PSI adds one column for each selected profile of this file. PCI and RNSd build
            ' the same three-column shape: an IRI or RN column, then left and right columns
            ' captioned with the PSI name.
            Select Case aoAnalysis.RQIndex.GetValue()
                Case Common.Analyses.RQ.RQIndexType.eRQType.IRI
                    With loTable.Columns.Add("IRI", loType)
                        .Caption = Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.IRI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name)
                    End With

                Case Common.Analyses.RQ.RQIndexType.eRQType.PCI
                    With loTable.Columns.Add("IRI", loType)
                        .Caption = Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.IRI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name)
                    End With
                    With loTable.Columns.Add("PCI_Left", loType)
                        .Caption = My.Resources.Strings.Left & " " & Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.PSI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name & " - " & My.Resources.Strings.Left)
                    End With
                    With loTable.Columns.Add("PCI_Right", loType)
                        .Caption = My.Resources.Strings.Right & " " & Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.PSI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name & " - " & My.Resources.Strings.Right)
                    End With

                Case Common.Analyses.RQ.RQIndexType.eRQType.PSI
                    For Each loProfile In loSelectedProfiles
                        Dim loExpanded = loProfile.Expand(aoAnalysis.FilesReadOnly)
                        ' The column count is appended to make each name unique, so the first PSI
                        ' column is PSI_3 and the next is PSI_4. This matches the 3 + liProfile
                        ' index used when the values are filled in.
                        With loTable.Columns.Add("PSI_" & loTable.Columns.Count.ToString(System.Globalization.CultureInfo.InvariantCulture), loType)
                            .Caption = loExpanded.Profile.Name.GetValue & " " & Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.PSI) & lsUnitLabel
                            .ExtendedProperties.Add(0, loNumberFormat)
                            .ExtendedProperties.Add(1, loExpanded.Profile.Name.GetValue)
                        End With
                    Next

                Case Common.Analyses.RQ.RQIndexType.eRQType.RN
                    With loTable.Columns.Add("RN", loType)
                        .Caption = Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.RN) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name)
                    End With

                Case Common.Analyses.RQ.RQIndexType.eRQType.RNSd
                    With loTable.Columns.Add("RN", loType)
                        .Caption = Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.RN) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name)
                    End With
                    With loTable.Columns.Add("PCI_Left", loType)
                        .Caption = My.Resources.Strings.Left & " " & Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.PSI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name & " - " & My.Resources.Strings.Left)
                    End With
                    With loTable.Columns.Add("PCI_Right", loType)
                        .Caption = My.Resources.Strings.Right & " " & Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.PSI) & lsUnitLabel
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name & " - " & My.Resources.Strings.Right)
                    End With

                ' The SFC caption, unlike the others, has no unit label appended.
                Case Common.Analyses.RQ.RQIndexType.eRQType.SFC
                    With loTable.Columns.Add("SFC", loType)
                        .Caption = Common.Analyses.RQ.RQIndexType.ToString(Common.Analyses.RQ.RQIndexType.eRQType.SFC)
                        .ExtendedProperties.Add(0, loNumberFormat)
                        .ExtendedProperties.Add(1, loFile.Name)
                    End With

            End Select
            ' Rows come from the first ResultsFixed1 entry whose key starts with the file key, and
            ' only segments that are valid and not left out get a row. For example, segments
            ' valid, left-out, valid give rows 0 and 1, with locations looked up from each
            ' segment's start and stop indexes. First throws when no key matches, and the calling
            ' writers turn that into a failed report.
            For Each lo_Segment In aoAnalysis.CurrentRQIndex.ResultsFixed1.First(Function(kvp) kvp.Key.StartsWith(asFileKey, StringComparison.Ordinal)).Value.SegmentStats
                If lo_Segment.Valid AndAlso Not lo_Segment.LeaveOut Then
                    Dim loRow As DataRow = loTable.Rows.Add()
                    loRow(0) = Common.Globals.GetLocationValue(loFile, lo_Segment.StartIndex.GetValue())
                    loRow(1) = Common.Globals.GetLocationValue(loFile, lo_Segment.StopIndex.GetValue())
                    loRow(2) = lo_Segment.Length.GetValue()
                End If
            Next
            ' An empty ResultsFixed2 means the index has a single result set. In that case each
            ' profile writes into its own column, 3 + liProfile, so two PSI profiles fill columns
            ' 3 and 4. Otherwise the three result sets go into columns 3, 4 and 5.
            If aoAnalysis.CurrentRQIndex.ResultsFixed2.Count = 0 Then
                For liProfile = 0 To loSelectedProfiles.Count() - 1
                    liProfiles = 0
                    ' liProfiles counts the kept segments and serves as the row index. The fill
                    ' therefore relies on each profile's kept segments lining up one to one with
                    ' the rows created above. Having more kept segments than rows makes
                    ' Rows(liProfiles) throw.
                    For Each lo_Segment In aoAnalysis.CurrentRQIndex.ResultsFixed1(loSelectedProfiles(liProfile).Key).SegmentStats
                        If lo_Segment.Valid AndAlso Not lo_Segment.LeaveOut Then
                            loTable.Rows(liProfiles)(3 + liProfile) = lo_Segment.Value.GetValue()
                            liProfiles += 1
                        End If
                    Next
                Next

            Else
                ' Three-set layout: each of the three loops writes one result set into one fixed
                ' column. Every profile of the file writes into those same cells, so the last
                ' profile in the filtered order supplies the final values.
                For liProfile = 0 To loSelectedProfiles.Count() - 1
                    liProfiles = 0
                    For Each lo_Segment In aoAnalysis.CurrentRQIndex.ResultsFixed1(loSelectedProfiles(liProfile).Key).SegmentStats
                        If lo_Segment.Valid AndAlso Not lo_Segment.LeaveOut Then
                            loTable.Rows(liProfiles)(3) = lo_Segment.Value.GetValue()
                            liProfiles += 1
                        End If
                    Next
                Next

                For liProfile = 0 To loSelectedProfiles.Count() - 1
                    liProfiles = 0
                    ' The second result set, keyed by the same profile keys as ResultsFixed1, goes
                    ' into column 4.
                    For Each lo_Segment In aoAnalysis.CurrentRQIndex.ResultsFixed2(loSelectedProfiles(liProfile).Key).SegmentStats
                        If lo_Segment.Valid AndAlso Not lo_Segment.LeaveOut Then
                            loTable.Rows(liProfiles)(4) = lo_Segment.Value.GetValue()
                            liProfiles += 1
                        End If
                    Next
                Next

                For liProfile = 0 To loSelectedProfiles.Count() - 1
                    liProfiles = 0
                    ' The third result set goes into column 5, which gives the six-column table
                    ' built for PCI and RNSd.
                    For Each lo_Segment In aoAnalysis.CurrentRQIndex.ResultsFixed3(loSelectedProfiles(liProfile).Key).SegmentStats
                        If lo_Segment.Valid AndAlso Not lo_Segment.LeaveOut Then
                            loTable.Rows(liProfiles)(5) = lo_Segment.Value.GetValue()
                            liProfiles += 1
                        End If
                    Next
                Next
            End If
            Return loTable
        End Function

#Region " Text Report "
        ''' <summary>
        ''' Writes one or more .xlsx workbooks, each with a single worksheet, into asFolder
        ''' according to the interval setting. The detail flag only adds the continuous chart-data
        ''' workbooks. Every saved path is appended to loResult.Files as soon as it is written.
        ''' </summary>
        Private Shared Function ToExcel(aoAnalysis As Common.Analyses.RQ.Analysis, asFolder As String, abDetailed As Boolean) As ReportResults
            Dim loTable As DataTable = Nothing
            Dim lsFilename As String
            Dim loResult As New ReportResults
            Dim loPackage As OfficeOpenXml.ExcelPackage = Nothing
            Dim loWorksheet As OfficeOpenXml.ExcelWorksheet
            Try
                ' Continuous: optional chart-data workbooks per file, then one defective-segment
                ' workbook per selected profile.
                If aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
                    If abDetailed Then
                        ' Detailed mode only: writes one chart-data workbook per distinct file
                        ' key. Each is built by CollectContinuousProfiles from every selected
                        ' profile on that file.
                        For Each lsFileKey In aoAnalysis.SelectedProfiles.FileKeys
                            lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, My.Resources.Strings.Continuous & " " & aoAnalysis.FilesReadOnly(lsFileKey).Name & " " & My.Resources.Strings.ChartData, ".xlsx")
                            loPackage = New OfficeOpenXml.ExcelPackage()
                            loWorksheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.AnalysisRideQuality)
                            Utils.ChartTableToExcel(CollectContinuousProfiles(aoAnalysis, lsFileKey), loWorksheet)
                            loPackage.SaveAs(New System.IO.FileInfo(lsFilename))
                            ' Each package is disposed right after it is saved, so its resources
                            ' are released on every pass instead of only in Finally.
                            loPackage.Dispose()
                            loResult.Files.Add(lsFilename)
                        Next
                    End If
                    ' Defective-segment workbooks are written in both summary and detailed mode,
                    ' with each file name built from the profile it covers.
                    For Each loSelectedProfile In aoAnalysis.SelectedProfiles
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, loSelectedProfile, True, My.Resources.Strings.DefectiveSegments, ".xlsx")
                        loTable = Common.Analyses.RQ.Tables.CreateResultsContinuousTable(aoAnalysis, loSelectedProfile.Key, vbCrLf)
                        loPackage = New OfficeOpenXml.ExcelPackage()
                        loWorksheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.DefectiveSegments)
                        Utils.SaveDataTableToExcel(loTable, loWorksheet)
                        loPackage.SaveAs(New System.IO.FileInfo(lsFilename))
                        loPackage.Dispose()
                        loTable.Dispose()
                        loResult.Files.Add(lsFilename)
                    Next

                ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.FixedInterval Then
                    ' Writes one workbook per selected profile. The table covers the profile's
                    ' whole file, so profiles on the same file produce workbooks with the same
                    ' table under different names.
                    For Each loSelectedProfile In aoAnalysis.SelectedProfiles
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, loSelectedProfile, True, My.Resources.Strings.FixedInterval, ".xlsx")
                        loTable = CreateResultsFixedTable(aoAnalysis, loSelectedProfile.FileKey.GetValue(), vbCrLf)
                        loPackage = New OfficeOpenXml.ExcelPackage()
                        loWorksheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.AnalysisRideQuality)
                        Utils.SaveDataTableToExcel(loTable, loWorksheet)
                        loPackage.SaveAs(New System.IO.FileInfo(lsFilename))
                        loPackage.Dispose()
                        loTable.Dispose()
                        loResult.Files.Add(lsFilename)
                    Next

                ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
                    ' Full interval: a single workbook built from the full results table of the
                    ' analysis.
                    lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, My.Resources.Strings.Full, ".xlsx")
                    loTable = Common.Analyses.RQ.Tables.CreateResultsFullTable(aoAnalysis)
                    loPackage = New OfficeOpenXml.ExcelPackage()
                    loWorksheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.AnalysisRideQuality)
                    Utils.SaveDataTableToExcel(loTable, loWorksheet)
                    loPackage.SaveAs(New System.IO.FileInfo(lsFilename))
                    loPackage.Dispose()
                    loTable.Dispose()
                    loResult.Files.Add(lsFilename)
                End If
                ' Success is set only after the chosen branch completes. An interval matching none
                ' of the three branches still reports success with no files.
                loResult.Result = eReportStatus.Success
            Catch ex As Exception
                ' The row-limit status depends on an exact match of the exception message text,
                ' and any other message reports a plain failure. Paths saved before the error stay
                ' in loResult.Files.
                If ex.Message = "Exceeded excel Row limit" Then
                    loResult.Result = eReportStatus.ExcelRowLimitExceeded
                Else
                    loResult.Result = eReportStatus.Failed
                End If
                Common.Application.EventLog.AddError(ex)
            Finally
                ' Cleans up the table and package that were current when an exception interrupted
                ' a branch.
                If loTable IsNot Nothing Then
                    loTable.Dispose()
                End If
                If loPackage IsNot Nothing Then
                    loPackage.Dispose()
                End If
            End Try
            Return loResult
        End Function

        ''' <summary>
        ''' Same branching and file naming as ToExcel, but writes .txt files through a StreamWriter.
        ''' Every failure is reported as Failed, since no row-limit case exists for text.
        ''' </summary>
        Private Shared Function ToTextFiles(aoAnalysis As Common.Analyses.RQ.Analysis, asFolder As String, abDetailed As Boolean) As ReportResults
            Dim loStream As System.IO.StreamWriter = Nothing
            Dim loTable As DataTable = Nothing
            Dim lsFilename As String
            Dim loResult As New ReportResults
            Try
                If aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
                    If abDetailed Then
                        For Each lsFileKey In aoAnalysis.SelectedProfiles.FileKeys
                            lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, My.Resources.Strings.Continuous & " " & aoAnalysis.FilesReadOnly(lsFileKey).Name & " " & My.Resources.Strings.ChartData, ".txt")
                            Dim loChartTable As ViewModels.ChartTable = CollectContinuousProfiles(aoAnalysis, lsFileKey)
                            ' The append argument False means an existing file with the same name
                            ' is overwritten.
                            loStream = New System.IO.StreamWriter(lsFilename, False)
                            Utils.ChartTableToText(loChartTable, loStream)
                            ' The writer is closed before the path is listed, so the file is
                            ' flushed and released by the time it appears in the results.
                            loStream.Close()
                            loResult.Files.Add(lsFilename)
                        Next
                    End If

                    For Each loSelectedProfile In aoAnalysis.SelectedProfiles
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, loSelectedProfile, True, My.Resources.Strings.DefectiveSegments, ".txt")
                        loTable = Common.Analyses.RQ.Tables.CreateResultsContinuousTable(aoAnalysis, loSelectedProfile.Key, vbCrLf)
                        loStream = New System.IO.StreamWriter(lsFilename, False)
                        Utils.SaveDataTableToStream(loTable, loStream)
                        loStream.Close()
                        loTable.Dispose()
                        loResult.Files.Add(lsFilename)
                    Next

                ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.FixedInterval Then
                    For Each loSelectedProfile In aoAnalysis.SelectedProfiles
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, loSelectedProfile, True, My.Resources.Strings.FixedInterval, ".txt")
                        loTable = CreateResultsFixedTable(aoAnalysis, loSelectedProfile.FileKey.GetValue(), vbCrLf)
                        loStream = New System.IO.StreamWriter(lsFilename, False)
                        Utils.SaveDataTableToStream(loTable, loStream)
                        loStream.Close()
                        loTable.Dispose()
                        loResult.Files.Add(lsFilename)
                    Next

                ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
                    lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, My.Resources.Strings.Full, ".txt")
                    loTable = Common.Analyses.RQ.Tables.CreateResultsFullTable(aoAnalysis)
                    loStream = New System.IO.StreamWriter(lsFilename, False)
                    Utils.SaveDataTableToStream(loTable, loStream)
                    loStream.Close()
                    loTable.Dispose()
                    loResult.Files.Add(lsFilename)
                End If
                loResult.Result = eReportStatus.Success
            Catch ex As Exception
                loResult.Result = eReportStatus.Failed
                Common.Application.EventLog.AddError(ex)
            Finally
                If loTable IsNot Nothing Then
                    loTable.Dispose()
                End If
                ' Close sets BaseStream to Nothing. This check therefore skips a writer already
                ' closed in a loop and closes only one left open by an exception.
                If loStream IsNot Nothing AndAlso loStream.BaseStream IsNot Nothing Then
                    loStream.Close()
                End If
            End Try
            Return loResult
        End Function

        ''' <summary>
        ''' Lists the leave-out sections of a file that overlap the given section, one row per
        ''' leave-out. The columns are start location, stop location, length and name, and the
        ''' numeric columns share one number format under extended-property key 0.
        ''' </summary>
        Public Shared Function WriteLeaveOutsToTable(aoFile As LORDATIX.Profiles.File, aoSection As LORDATIX.Profiles.Section) As DataTable
            Dim leUnit As LORDATIX.eUnit
            ' The length unit follows the metric setting, independently of how the location
            ' columns are shown.
            If Common.Application.Project.UsingMetric.GetValue Then
                leUnit = LORDATIX.eUnit.Meters
            Else
                leUnit = LORDATIX.eUnit.Feet
            End If

            Dim loTable As New DataTable
            Dim row As DataRow
            loTable.Locale = Globalization.CultureInfo.CurrentCulture
            loTable.Columns.Add(My.Resources.Strings.LocationStart & vbCrLf & Common.Application.Project.LocationText, GetType(Double))
            loTable.Columns.Add(My.Resources.Strings.LocationStop & vbCrLf & Common.Application.Project.LocationText, GetType(Double))
            loTable.Columns.Add(My.Resources.Strings.Length & vbCrLf & LORDATIX.UnitConversion.Unit(leUnit).ToString(2), GetType(Double))
            loTable.Columns.Add(My.Resources.Strings.Name, GetType(String))

            ' The same format, built from the argument 3, is stored on both location columns and
            ' on the length column.
            Dim loFormat As Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(3)
            'set info for location columns
            loTable.Columns(0).ExtendedProperties.Add(0, loFormat)
            loTable.Columns(1).ExtendedProperties.Add(0, loFormat)
            'set info for length column
            loTable.Columns(2).ExtendedProperties.Add(0, loFormat)
            For Each loLeaveOut In aoFile.Sections
                ' Skips the section itself by key, and considers only sections whose type is
                ' LeaveOut.
                If loLeaveOut.Key <> aoSection.Key AndAlso loLeaveOut.Type.GetValue() = LORDATIX.Profiles.eSectionType.LeaveOut Then
                    ' AndAlso binds tighter than OrElse, so a leave-out matches when it starts
                    ' inside [start, stop), or starts before the section and ends after its start.
                    ' For a section 100 to 200: 50 to 120 matches, 200 to 250 does not, and 50 to
                    ' 100 does not.
                    If loLeaveOut.StartIndex >= aoSection.StartIndex AndAlso loLeaveOut.StartIndex < (aoSection.StopIndex) OrElse (loLeaveOut.StartIndex < aoSection.StartIndex AndAlso loLeaveOut.StopIndex > aoSection.StartIndex) Then
                        row = loTable.Rows.Add()
                        ' The location columns show mileposts or distance values, depending on the
                        ' project setting.
                        If Common.Application.Project.UsingMileposts.GetValue Then
                            row(0) = aoFile.Mileposts.GetValue(loLeaveOut.StartIndex)
                            row(1) = aoFile.Mileposts.GetValue(loLeaveOut.StopIndex)
                        Else
                            row(0) = aoFile.Distance.GetValue(loLeaveOut.StartIndex)
                            row(1) = aoFile.Distance.GetValue(loLeaveOut.StopIndex)
                        End If
                        ' Length is always a distance difference in the metric or imperial unit
                        ' chosen above, even when the location columns show mileposts.
                        row(2) = aoFile.Distance.GetValue(loLeaveOut.StopIndex, leUnit) - aoFile.Distance.GetValue(loLeaveOut.StartIndex, leUnit)
                        row(3) = loLeaveOut.Name
                    End If
                End If
            Next
            Return loTable
        End Function
#End Region

#Region " PDF Report "
        ''' <summary>
        ''' Builds a single PDF with a title, the analysis inputs, the profile selections, optional
        ''' leave-out tables and, for an analysed run, results charts and tables. One PDFTable grid
        ''' and one chart control are reused for every table and image, then disposed together with
        ''' the document in Finally.
        ''' </summary>
        Private Shared Function ToPDF(aoAnalysis As Common.Analyses.RQ.Analysis, asFolder As String) As ReportResults
            Dim loPDF As LORDATIX.Reports.PDF.PDFDocument = Nothing
            Dim loTable As New LORDATIX.Reports.PDF.PDFTable
            Dim loChart As New LORDATIX.UI.Win.ChartEx
            Dim lsFilename As String
            Dim loResult As New ReportResults

            ' Initial grid setup: generated columns, a fixed width, no automatic resizing, and one
            ' fixed header row with no fixed columns.
            With loTable.GridEx
                .SuspendRedraw()
                .AutoGenerateColumns = True
                .SetWidth(7)
                .AutoResize = False
                .Rows.Fixed = 1
                .Cols.Fixed = 0
                .ResumeRedraw()
            End With
            ' Copies the analysis leave-out choice onto the current index before any results are
            ' read below.
            aoAnalysis.CurrentRQIndex.ExcludeLeaveOuts = aoAnalysis.ExcludeLeaveOuts.GetValue()
            Try
                'intialize pdf
                loPDF = New LORDATIX.Reports.PDF.PDFDocument(0.5)
                loPDF.AddPage()
                '-- title --
                loPDF.Title = My.Resources.Strings.ReportTitle
                loPDF.AddParagraph(My.Resources.Strings.Analysis & " - " & My.Resources.Strings.AnalysisRideQuality, LORDATIX.Reports.PDF.eStyle.Title, True)
                loPDF.MoveDown()

                '-- print inputs --
                loPDF.AddParagraph(My.Resources.Strings.Inputs, LORDATIX.Reports.PDF.eStyle.Heading, True)
                loPDF.MoveDown()
                ' Only the fixed-interval and continuous settings print a threshold and base
                ' length, each taken from its own pair of index properties. A full-interval
                ' analysis prints no parameters. When the threshold has units, the unit text sits
                ' between the label and the value.
                If aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.FixedInterval Then
                    'print analysis parameters
                    If aoAnalysis.CurrentRQIndex.FixedThreshold.HasUnits Then
                        loPDF.AddParagraph(My.Resources.Strings.RQThreshold & aoAnalysis.CurrentRQIndex.FixedThreshold.Unit.ToString(3) & " - " & aoAnalysis.CurrentRQIndex.FixedThreshold.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)
                    Else
                        loPDF.AddParagraph(My.Resources.Strings.RQThreshold & " - " & aoAnalysis.CurrentRQIndex.FixedThreshold.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)
                    End If
                    loPDF.MoveDown()
                    'print analysis parameters
                    loPDF.AddParagraph(My.Resources.Strings.Baselength & aoAnalysis.CurrentRQIndex.FixedSegmentLength.Unit.ToString(3) & " - " & aoAnalysis.CurrentRQIndex.FixedSegmentLength.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)

                ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
                    'print analysis parameters
                    If aoAnalysis.CurrentRQIndex.ContinuousThreshold.HasUnits Then
                        loPDF.AddParagraph(My.Resources.Strings.RQThreshold & aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ToString(3) & " - " & aoAnalysis.CurrentRQIndex.ContinuousThreshold.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)
                    Else
                        loPDF.AddParagraph(My.Resources.Strings.RQThreshold & " - " & aoAnalysis.CurrentRQIndex.ContinuousThreshold.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)
                    End If
                    loPDF.MoveDown()
                    'print analysis parameters
                    loPDF.AddParagraph(My.Resources.Strings.Baselength & aoAnalysis.CurrentRQIndex.ContinuousSegmentLength.Unit.ToString(3) & " - " & aoAnalysis.CurrentRQIndex.ContinuousSegmentLength.ToString, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext1)
                End If
                loPDF.MoveDown()
                '-- print selections --
                loPDF.AddParagraph(My.Resources.Strings.Selections, LORDATIX.Reports.PDF.eStyle.Heading, True)
                ' The grid settings are applied again before binding the selection table, and the
                ' first column is left-aligned while the last is right-aligned.
                With loTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .DataSource = Common.Analyses.RQ.Tables.CreateSelectionTable(aoAnalysis)
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loPDF.MoveDown()
                loPDF.AddTable(loTable.GridEx)

                ' The leave-out section appears only when leave-outs are excluded in the analysis.
                If aoAnalysis.ExcludeLeaveOuts.GetValue Then
                    Dim leaveOutAdded As New List(Of String)
                    Dim leaveOutTable As DataTable
                    loPDF.MoveDown()
                    loPDF.AddParagraph(My.Resources.Strings.LeaveOuts, LORDATIX.Reports.PDF.eStyle.Heading, True)
                    For Each loProfile In aoAnalysis.SelectedProfiles
                        ' leaveOutAdded removes duplicate file keys, so each file's leave-outs
                        ' appear once. They are found relative to the section of the first
                        ' selected profile on that file.
                        If Not leaveOutAdded.Contains(loProfile.FileKey.GetValue) Then
                            Dim leaveOutFile As Common.ExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
                            leaveOutAdded.Add(loProfile.FileKey.GetValue)
                            leaveOutTable = WriteLeaveOutsToTable(leaveOutFile.File, leaveOutFile.Section)
                            ' The row count converts to Boolean, so a file with no overlapping
                            ' leave-outs gets neither a heading nor a table.
                            If leaveOutTable.Rows.Count Then
                                With loTable.GridEx
                                    .SuspendRedraw()
                                    ' The same grid object is reused: its content is cleared and
                                    ' the new table bound before each AddTable call.
                                    loTable.GridEx.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
                                    .DataSource = leaveOutTable
                                    .UpdateColumnFormats()
                                    .AutoSizeCols()
                                    .AutoSizeHeight()
                                    .ResumeRedraw()
                                End With
                                loPDF.MoveDown()
                                loPDF.AddParagraph(leaveOutFile.File.Name, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext2, True)
                                loPDF.MoveDown()
                                loPDF.Move(0, 12)
                                loPDF.AddTable(loTable.GridEx)
                            End If
                        End If
                    Next
                End If
                ' Results are printed only when the analysis has been analysed; otherwise the
                ' document ends after the inputs, selections and leave-outs.
                If aoAnalysis.Analyzed Then
                    '-- print results --
                    loPDF.MoveDown()
                    loPDF.AddParagraph(My.Resources.Strings.Results, LORDATIX.Reports.PDF.eStyle.Heading, True)
                    ' Continuous: one chart covering the analysis, then a defective-segment table
                    ' for each selected profile, titled with that profile's expanded title.
                    If aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous Then
                        With loChart
                            .Reset()
                            .SetSize(7.25, 6)
                            Win.Analyses.RQ.Charts.DrawContinuousChart(loChart, True)
                            loPDF.MoveDown()
                            loPDF.AddImage(.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
                            loPDF.Move(0, 12)
                            With loTable.GridEx
                                For Each Item In aoAnalysis.SelectedProfiles
                                    Dim expanded As Common.ExpandedSelection = Item.Expand(aoAnalysis.FilesReadOnly)
                                    .SuspendRedraw()
                                    loTable.GridEx.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
                                    .DataSource = Common.Analyses.RQ.Tables.CreateResultsContinuousTable(aoAnalysis, Item.Key, vbCrLf)
                                    .UpdateColumnFormats()
                                    For colIndex = 0 To .LastCol
                                        .Cols(colIndex).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                                    Next
                                    .AutoSizeCols()
                                    .ResumeRedraw()
                                    loPDF.MoveDown()
                                    loPDF.AddParagraph(expanded.Title, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext2, True)
                                    loPDF.MoveDown()
                                    loPDF.AddTable(loTable.GridEx)
                                Next
                            End With
                        End With

                    ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.FixedInterval Then
                        ' Fixed interval: for each file key, first the fixed results table, then
                        ' that file's chart. The chart is reset and resized on every pass.
                        With loChart
                            For Each lsKey In aoAnalysis.SelectedProfiles.FileKeys
                                loPDF.MoveDown()
                                loPDF.AddParagraph(Common.Application.Project.Files(lsKey).Name, LORDATIX.Reports.PDF.eStyle.lordatixPDFtext2, True)
                                loTable.GridEx.SuspendRedraw()
                                loTable.GridEx.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
                                loTable.GridEx.DataSource = CreateResultsFixedTable(aoAnalysis, lsKey, LORDATIX.ControlChars.CrLf)
                                loTable.GridEx.UpdateColumnFormats()
                                For colIndex = 0 To loTable.GridEx.LastCol
                                    loTable.GridEx.Cols(colIndex).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                                Next
                                loTable.GridEx.AutoSizeCols()
                                loTable.GridEx.AutoSizeRow(0)
                                loTable.GridEx.ResumeRedraw()
                                loPDF.MoveDown()
                                loPDF.Move(0, 12)
                                loPDF.AddTable(loTable.GridEx)
                                .Reset()
                                .SetSize(7.25, 6)
                                ' SFC results are drawn with DrawFixedRN; every other index type
                                ' uses DrawFixed.
                                If aoAnalysis.RQIndex.GetValue() = Common.Analyses.RQ.RQIndexType.eRQType.SFC Then
                                    Win.Analyses.RQ.Charts.DrawFixedRN(loChart, lsKey, True)
                                Else
                                    Win.Analyses.RQ.Charts.DrawFixed(loChart, lsKey, True)
                                End If
                                loPDF.MoveDown()
                                loPDF.Move(0, 12)
                                loPDF.AddImage(.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
                            Next
                        End With

                    ElseIf aoAnalysis.RQInterval.GetValue() = Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Full Then
                        ' Full: the table is reset and every grid setting is applied again, so
                        ' nothing from the earlier tables carries over.
                        With loTable.GridEx
                            .SuspendRedraw()
                            loTable.Reset()
                            .ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
                            .AutoGenerateColumns = True
                            .SetWidth(7)
                            .AutoResize = False
                            .Rows.Fixed = 1
                            .Cols.Fixed = 0
                            .DataSource = Common.Analyses.RQ.Tables.CreateResultsFullTable(aoAnalysis)
                            .UpdateColumnFormats()
                            'preform initial sort
                            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 0)
                            ' For every index type except PSI, the columns from index 2 onward are
                            ' right-aligned; PSI keeps the default alignment.
                            If aoAnalysis.RQIndex.GetValue() <> Common.Analyses.RQ.RQIndexType.eRQType.PSI Then
                                For colIndex = 2 To .LastCol
                                    .Cols(colIndex).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                                Next
                            End If
                            .AutoSizeCols()
                            .ResumeRedraw()
                        End With
                        loPDF.MoveDown()
                        loPDF.AddTable(loTable.GridEx)
                    End If
                End If

                ' The header and footers are added after all content. The two AddFooter calls
                ' register the left and right footer text, and AddFooters then applies them.
                loPDF.AddHeader(Common.Application.Project.Title, System.Drawing.StringAlignment.Far)
                loPDF.AddFooter("Program Version: " & Common.Application.ProductVersion(False), System.Drawing.StringAlignment.Near)
                loPDF.AddFooter(System.DateTime.Now.ToString("M/d/yyyy h:mm - tt", Globalization.CultureInfo.CurrentCulture), System.Drawing.StringAlignment.Far)
                loPDF.AddFooters()

                '========================================================================================
                'save file to disk
                '========================================================================================
                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.RQ, My.Resources.Strings.Results, ".pdf")
                ' The file is written only after the whole document is built, so an earlier
                ' failure leaves no PDF and adds no path to Files.
                loPDF.Save(lsFilename)
                loResult.Files.Add(lsFilename)

                loResult.Result = eReportStatus.Success

            Catch ex As Exception
                Common.Application.EventLog.AddError(ex)
                loResult.Result = eReportStatus.Failed

            Finally
                ' Disposes the grid table, the chart and the document whether or not the build
                ' succeeded.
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
            Return loResult
        End Function
#End Region

#Region " Chart Tables "
        ''' <summary>
        ''' Builds the continuous chart-data table for one file: a shared location series first,
        ''' then one value series for each selected profile on that file. Titles and Values grow in
        ''' step, so index i in Titles labels index i in Values.
        ''' </summary>
        Public Shared Function CollectContinuousProfiles(aoAnalysis As Common.Analyses.RQ.Analysis, asFileKey As String) As ViewModels.ChartTable
            Dim lsTitle As String
            Dim leUnit As LORDATIX.eUnit
            Dim loTable As New ViewModels.ChartTable
            Dim loExpanded As Common.ExpandedSelection
            Dim loResults As Common.Analyses.RQ.ResultsContinuous
            For Each loProfile In aoAnalysis.SelectedProfiles.Where(Function(x) x.FileKey.GetValue() = asFileKey)
                loExpanded = loProfile.Expand(aoAnalysis.FilesReadOnly)
                loResults = aoAnalysis.CurrentRQIndex.ResultsContinuous(loProfile.Key)
                ' Only the first profile sets the location series and the leave-out status, using
                ' its uncropped start and stop indexes. Later profiles on the same file are
                ' expected to share those locations.
                If loTable.Titles.Count = 0 Then
                    loTable.LeaveOutStatus = loResults.LeaveOutStatusCropped.GetValues()
                    loTable.Titles.Add(Common.Application.Project.LocationText)
                    loTable.Values.Add(Common.Globals.GetLocations(loExpanded.File, loResults.UncroppedStartIndex.GetValue, loResults.UncroppedStopIndex.GetValue))
                End If
                lsTitle = loExpanded.Title & My.Resources.Strings.ComboSpacer & aoAnalysis.RQIndex.ToString
                ' PSI titles get no unit suffix; every other index appends the continuous
                ' threshold's unit text.
                If aoAnalysis.RQIndex.GetValue() <> Common.Analyses.RQ.RQIndexType.eRQType.PSI Then
                    leUnit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ID
                    lsTitle = lsTitle & LORDATIX.UnitConversion.Unit(leUnit).ToString(3)
                End If
                loTable.Titles.Add(lsTitle)
                ' The cropped output values are converted into leUnit before being stored as this
                ' profile's series.
                loTable.Values.Add(loResults.OutputCropped.GetValues(leUnit))
            Next
            Return loTable
        End Function
#End Region

    End Class
End Namespace

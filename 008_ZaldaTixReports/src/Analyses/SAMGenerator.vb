' Writes a project's smoothness analysis to disk as a PDF summary, Excel workbooks or
' tab-separated text files, and reports the written paths and a status in a ReportResults.
' CreateReport picks the format and decides whether a run covers one trace or two. For a Ride
' result with a second path, it calls the Excel or text writer once per trace and passes the same
' ReportResults, so both calls add to one file list; the second call runs only if the first
' succeeded. ToExcel and ToTextFiles emit the same sections in the same order, built by the shared
' table helpers. ToPDF lays out selections and leave-outs, hands each trace to ToPDFHelper and
' then appends the grinding section. Each writer catches its own exceptions, logs them and reports
' failure through the status.
Imports System.IO
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.ViewModels
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports ZaldaTix.Win.Analyses.SAM
Imports System.Globalization
Imports RQ = ZaldaTix.Common.Analyses.RQ
Imports SAM = ZaldaTix.Common.Analyses.SAM
Imports Strings = ZaldaTix.Reports.My.Resources.Strings

Namespace Analyses

  ''' <summary>
  ''' Generates the smoothness analysis reports
  ''' </summary>
  Public NotInheritable Class SAMGenerator
    Inherits ReportGenerator

    ''' <summary>
    ''' Registers the five report types this generator handles. CreateReport has a branch for each
    ''' of them; for any other type its Select falls through and the function returns Nothing.
    ''' </summary>
    Public Sub New()
      AllowedReports.Add(eReportType.SummaryPDF)
      AllowedReports.Add(eReportType.SummaryXLS)
      AllowedReports.Add(eReportType.SummaryTXT)
      AllowedReports.Add(eReportType.DetailedXLS)
      AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    ''' <summary>
    ''' Dispatches one report request. Detailed variants pass True for graphs and summary variants
    ''' pass False. Detailed variants pair the trace with the item used for the profile and
    ''' comparison charts: Trace1 with Unknown makes those charts pull both traces, while a two-path
    ''' Ride run passes each trace with itself, so each workbook or file set holds one side only.
    ''' </summary>
    Public Overrides Function CreateReport(aoProject As Common.Project, aiType As eReportType, asFolder As String) As ReportResults
      Dim oRQ As SAM.Analysis
      Dim oResults As New ReportResults
      ' The cast requires the project's Smoothness entry to be a SAM.Analysis; otherwise CType
      ' throws InvalidCastException. This runs outside any Try, so that exception reaches the
      ' caller instead of becoming a Failed status.
      oRQ = CType(aoProject.Analyses(Common.AnalysisType.eAnalysisType.Smoothness), SAM.Analysis)
      Select Case aiType
        Case eReportType.DetailedTXT
          ' Two-path Ride case: Trace1 is written first, and Trace2 follows only when the Trace1
          ' pass left the shared status at Success. A failed first pass therefore stops the run,
          ' and the files it already wrote stay listed.
          If oRQ.RQIndex.GetValue = Common.Analyses.RQ.RQIndexType.eRQType.Ride AndAlso oRQ.Results.ContainsItem2 Then
            ToTextFiles(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, oResults)
            If oResults.Result = eReportStatus.Success Then
              ToTextFiles(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace2, Common.Analyses.SAM.eSAMResultItemNumber.Trace2, oResults)
            End If
          Else
            ToTextFiles(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, Common.Analyses.SAM.eSAMResultItemNumber.Unknown, oResults)
          End If
          ' oResults carries the files of both passes, and its status is whatever the last pass
          ' that ran left in it.
          Return oResults
        Case eReportType.DetailedXLS
          ' Same split as the text branch, but each pass here produces one workbook, which ToExcel
          ' names Left or Right.
          If oRQ.RQIndex.GetValue = Common.Analyses.RQ.RQIndexType.eRQType.Ride AndAlso oRQ.Results.ContainsItem2 Then
            ToExcel(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, oResults)
            If oResults.Result = eReportStatus.Success Then
              ToExcel(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace2, Common.Analyses.SAM.eSAMResultItemNumber.Trace2, oResults)
            End If
          Else
            ToExcel(oRQ, asFolder, True, Common.Analyses.SAM.eSAMResultItemNumber.Trace1, Common.Analyses.SAM.eSAMResultItemNumber.Unknown, oResults)
          End If
          Return oResults
        ' The PDF covers every trace in one document, so it needs no per-trace dispatch and builds
        ' its own ReportResults.
        Case eReportType.SummaryPDF
          Return ToPDF(oRQ, asFolder)
        Case eReportType.SummaryTXT
          ' Summary output always starts with Trace1 paired with Unknown. A second pass for Trace2
          ' runs only after a successful first pass, and only when the results hold a Continuous
          ' entry for Trace2. ToTextFiles then picks the name prefix: Left and Right for a
          ' two-path Ride result, otherwise none for Trace1 and Right for Trace2.
          ToTextFiles(oRQ, asFolder, False, SAM.eSAMResultItemNumber.Trace1, SAM.eSAMResultItemNumber.Unknown, oResults)
          If oResults.Result = eReportStatus.Success AndAlso oRQ.Results.ContainsKey(SAM.eSAMResultType.Continuous, SAM.eSAMResultItemNumber.Trace2, False) Then
            ToTextFiles(oRQ, asFolder, False, SAM.eSAMResultItemNumber.Trace2, SAM.eSAMResultItemNumber.Unknown, oResults)
          End If
          Return oResults
        Case eReportType.SummaryXLS
          ' The Excel summary follows the same two-pass rule, and each pass saves its own
          ' workbook.
          ToExcel(oRQ, asFolder, False, SAM.eSAMResultItemNumber.Trace1, SAM.eSAMResultItemNumber.Unknown, oResults)
          If oResults.Result = eReportStatus.Success AndAlso oRQ.Results.ContainsKey(SAM.eSAMResultType.Continuous, SAM.eSAMResultItemNumber.Trace2, False) Then
            ToExcel(oRQ, asFolder, False, SAM.eSAMResultItemNumber.Trace2, SAM.eSAMResultItemNumber.Unknown, oResults)
          End If
          Return oResults
      End Select
    End Function

    ''' <summary>
    ''' Builds the chart table for one continuous pass: a location column, the no-grinding trace
    ''' and, when a ground result is given, the after-grinding trace. Both traces use their cropped
    ''' output. The locations are computed only over the no-grinding result's uncropped start and
    ''' stop indices on the first selected profile's file, so no separate location column is built
    ''' for the ground trace. Leave-out flags also come from the no-grinding result.
    ''' </summary>
    Private Shared Function CollectContinuousProfiles(aoSam As SAM.Analysis, aoNoGrinding As RQ.ResultsContinuous, aoGrindded As RQ.ResultsContinuous) As ChartTable
      Dim sHeader As String = String.Empty
      ' For every index type except FRI, the column titles get the unit abbreviation of the
      ' no-grinding output appended; FRI titles carry the index name only.
      If aoSam.RQIndex.GetValue <> Common.Analyses.RQ.RQIndexType.eRQType.FRI Then sHeader = Global.LORDATIX.UnitConversion.Unit(CType(aoNoGrinding.OutputCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)
      Dim oProfiles As New ChartTable
      ' Only the first selected profile is used. It is expanded against the analysis's read-only
      ' file list to reach the underlying file for the location column.
      Dim oExpandedSelection = CType(aoSam, IAnalysis).SelectedProfiles(0).Expand(CType(aoSam, IAnalysis).FilesReadOnly)

      oProfiles.LeaveOutStatus = aoNoGrinding.LeaveOutStatusCropped.GetValues

      ' Titles and Values are added in step, so the n-th title labels the n-th value array; any
      ' new column must add to both lists.
      oProfiles.Titles.Add(Common.Application.Project.LocationText)
      oProfiles.Values.Add(Common.Globals.GetLocations(oExpandedSelection.File, aoNoGrinding.UncroppedStartIndex.GetValue, aoNoGrinding.UncroppedStopIndex.GetValue))
      oProfiles.Titles.Add(String.Concat(Strings.NoGrinding, ControlChars.Tab, aoSam.RQIndex.ToString, sHeader))
      oProfiles.Values.Add(aoNoGrinding.OutputCropped.GetValues())
      ' When the ground result is Nothing, the table keeps only the location and no-grinding
      ' columns.
      If aoGrindded IsNot Nothing Then
        oProfiles.Titles.Add(String.Concat(Strings.AfterGrinding, ControlChars.Tab, aoSam.RQIndex.ToString, sHeader))
        oProfiles.Values.Add(aoGrindded.OutputCropped.GetValues)
      End If
      Return oProfiles
    End Function

    ''' <summary>
    ''' Writes one workbook for a single trace (aiResultID1), with one sheet per section, then saves
    ''' it. aiResultID2 only drives the profile and comparison chart sheets, which exist only when
    ''' abIncludeGraphs is True. On success the path is appended to aoResults.Files and the status
    ''' is set to Success. If an exception occurs before the save completes, no path is added, the
    ''' status becomes ExcelRowLimitExceeded or Failed, and the exception is logged.
    ''' </summary>
    Private Shared Sub ToExcel(aoSam As SAM.Analysis, asFolder As String, abIncludeGraphs As Boolean, aiResultID1 As Common.Analyses.SAM.eSAMResultItemNumber, aiResultID2 As Common.Analyses.SAM.eSAMResultItemNumber, aoResults As ReportResults)
      Dim oSmoothTable As DataTable = Nothing
      Dim oFile As String
      Dim oExpandedSelection As ExpandedSelection
      Dim oWorksheet As OfficeOpenXml.ExcelWorksheet
      Dim oPackage As OfficeOpenXml.ExcelPackage = Nothing
      Try

        ' Expanded once up front because the profile, profilograph and straightedge sheets all
        ' need the underlying file.
        oExpandedSelection = CType(aoSam, IAnalysis).SelectedProfiles(0).Expand(CType(aoSam, IAnalysis).FilesReadOnly)
        oPackage = New OfficeOpenXml.ExcelPackage


        Dim oRQContinuousNoGrind As RQ.ResultsContinuous

        Dim oRQContinuousGrind As RQ.ResultsContinuous
        ' The result fetched with False is written under the no-grinding title and the one fetched
        ' with True under the after-grinding title, both for the short pass of this trace.
        oRQContinuousNoGrind = aoSam.Results.RQContinuous(aiResultID1, False, eContinuousType.Short)
        oRQContinuousGrind = aoSam.Results.RQContinuous(aiResultID1, True, eContinuousType.Short)

        If abIncludeGraphs Then
          ' EPPlus rejects a second worksheet with the same name in one workbook, so every sheet
          ' name added here must stay distinct. The table sheets differ from the chart sheets by
          ' the (SI units) suffix.
          oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.ShortContinuous)
          ' ChartTableToExcel receives either two or three value columns besides the locations,
          ' depending on whether a ground result exists.
          Utils.ChartTableToExcel(CollectContinuousProfiles(aoSam, oRQContinuousNoGrind, oRQContinuousGrind), oWorksheet)
        End If

        oWorksheet = oPackage.Workbook.Worksheets.Add(String.Concat(Strings.ShortContinuous, " (SI units)"))
        ' The no-grinding table and, for a ground analysis, the after-grinding table go onto the
        ' same worksheet. Each is named from its resource string before being handed to
        ' SaveDataTableToExcel.
        oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousNoGrind, ControlChars.CrLf)
        oSmoothTable.TableName = Strings.NoGrinding
        Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
        ' Each table is disposed as soon as it is written. The variable keeps the reference, so
        ' the Finally block also reaches a table that an exception interrupted.
        oSmoothTable.Dispose()
        ' Grinded is checked here rather than whether the ground result is Nothing. The table
        ' sheet therefore depends on the analysis flag, while the chart sheet above depends on
        ' CollectContinuousProfiles seeing a ground result.
        If aoSam.Grinded Then
          oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousGrind, ControlChars.CrLf)
          oSmoothTable.TableName = Strings.AfterGrinding
          Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
          oSmoothTable.Dispose()
        End If

        oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.HistogramResultsShort)
        ' Histograms are built from the analysis, the pass type and the trace id, not from the
        ' results fetched above.
        oSmoothTable = SAM.Tables.CreateHistogramTable(aoSam, eContinuousType.Short, aiResultID1, ControlChars.CrLf)
        Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
        oSmoothTable.Dispose()

        ' The same two variables are reused for the long pass; everything from here to the long
        ' histogram mirrors the short-pass block.
        oRQContinuousNoGrind = aoSam.Results.RQContinuous(aiResultID1, False, eContinuousType.Long)
        oRQContinuousGrind = aoSam.Results.RQContinuous(aiResultID1, True, eContinuousType.Long)

        If abIncludeGraphs Then
          oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.LongContinuous)
          Utils.ChartTableToExcel(CollectContinuousProfiles(aoSam, oRQContinuousNoGrind, oRQContinuousGrind), oWorksheet)
        End If

        oWorksheet = oPackage.Workbook.Worksheets.Add(String.Concat(Strings.LongContinuous, " (SI units)"))
        oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousNoGrind, ControlChars.CrLf)
        oSmoothTable.TableName = Strings.NoGrinding
        Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
        oSmoothTable.Dispose()
        If aoSam.Grinded Then
          oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousGrind, ControlChars.CrLf)
          oSmoothTable.TableName = Strings.AfterGrinding
          Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
          oSmoothTable.Dispose()
        End If

        oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.HistogramResultsLong)
        oSmoothTable = SAM.Tables.CreateHistogramTable(aoSam, eContinuousType.Long, aiResultID1, ControlChars.CrLf)
        Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
        oSmoothTable.Dispose()

        oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.FixedInterval)
        ' The fixed-interval sheet has no grinding split; the table takes only the trace id.
        oSmoothTable = SAM.Tables.CreateResultsFixedTable(aoSam, ControlChars.CrLf, aiResultID1)
        Utils.SaveDataTableToExcel(oSmoothTable, oWorksheet)
        oSmoothTable.Dispose()

        If abIncludeGraphs Then
          ' With aiResultID2 Unknown, the profile sheet shows both traces side by side; with a
          ' trace id, it shows only that trace. Leave-out status comes from the selected analysis,
          ' not from a continuous result as in the continuous charts.
          Dim oChartTable = CreateProfilesTable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
          oChartTable.LeaveOutStatus = aoSam.SelectedAnalysis.SelectionLeaveOuts
          oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.Profile)
          Utils.ChartTableToExcel(oChartTable, oWorksheet)
        End If

        ' At most one comparison sheet is added: the profilograph sheet for a Profilograph
        ' comparison, the straightedge sheet for Straightedge, and none for any other type.
        If abIncludeGraphs AndAlso aoSam.ComparisonInputs.ComparisonType.GetValue = SAM.ComparisonType.eComparisonType.Profilograph Then
          Dim oChartTable = CreateProfilographTable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
          oChartTable.LeaveOutStatus = aoSam.SelectedAnalysis.SelectionLeaveOuts
          oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.AnalysisProfilograph)
          Utils.ChartTableToExcel(oChartTable, oWorksheet)
        End If

        If abIncludeGraphs AndAlso aoSam.ComparisonInputs.ComparisonType.GetValue = SAM.ComparisonType.eComparisonType.Straightedge Then
          Dim oChartTable = CreateRSETable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
          oChartTable.LeaveOutStatus = aoSam.SelectedAnalysis.SelectionLeaveOuts
          oWorksheet = oPackage.Workbook.Worksheets.Add(Strings.AnalysisStraightedge)
          Utils.ChartTableToExcel(oChartTable, oWorksheet)
        End If
        ' Left or Right goes into the file name for two-path Ride results, so each side gets its own
        ' workbook. Any other Trace2 workbook gets Right; in every other case the name carries no side.
        If aoSam.RQIndex.GetValue = Common.Analyses.RQ.RQIndexType.eRQType.Ride AndAlso aoSam.Results.ContainsItem2 Then
          If aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace1 Then
            oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, Strings.Left, ".xlsx")
          ElseIf aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace2 Then
            oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, Strings.Right, ".xlsx")
          End If
        ElseIf aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace2 Then
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, Strings.Right, ".xlsx")
        Else
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, ".xlsx")
        End If
        ' Only after SaveAs returns are the path recorded and the status set to Success.
        oPackage.SaveAs(New FileInfo(oFile))
        aoResults.Files.Add(oFile)
        aoResults.Result = eReportStatus.Success

      Catch ex As Exception
        ' The row-limit status is chosen by matching the exception message exactly. Any other
        ' exception maps to Failed, and both cases are logged.
        If ex.Message = "Too many rows" Then
          aoResults.Result = eReportStatus.ExcelRowLimitExceeded
        Else
          aoResults.Result = eReportStatus.Failed
        End If
        Common.Application.EventLog.AddError(ex)
      Finally
        If oSmoothTable IsNot Nothing Then oSmoothTable.Dispose()
        ' The package is disposed on every path, whether or not it was saved.
        If oPackage IsNot Nothing Then oPackage.Dispose()
      End Try
    End Sub

    ''' <summary>
    ''' Writes one trace's results as a set of tab-separated files instead of one workbook. The
    ''' sections and their order match ToExcel, and each section becomes its own file whose name
    ''' starts with the side prefix. Each path is appended to aoResults.Files right after its file
    ''' is closed. If a later step throws, the status becomes Failed, but the files already written
    ''' stay listed.
    ''' </summary>
    Private Shared Sub ToTextFiles(aoSam As SAM.Analysis, asFolder As String, abIncludeGraphs As Boolean, aiResultID1 As Common.Analyses.SAM.eSAMResultItemNumber, aiResultID2 As Common.Analyses.SAM.eSAMResultItemNumber, aoResults As ReportResults)
      Dim oFile As String
      Dim oSmoothTable As DataTable = Nothing
      Dim sProfileHeader As String = Nothing
      Dim oWriter As StreamWriter = Nothing
      ' The expansion runs before the Try, so an exception here propagates to CreateReport instead
      ' of becoming a Failed status.
      Dim oExpandedSelection = CType(aoSam, IAnalysis).SelectedProfiles(0).Expand(CType(aoSam, IAnalysis).FilesReadOnly)
      ' The Left or Right prefix, followed by a tab, is added for two-path Ride results, and the
      ' Right prefix for any other Trace2 call; in every other case file names carry no side. For
      ' a Ride result with aiResultID1 neither trace, the header stays Nothing, which String.Concat
      ' treats as empty.
      If aoSam.RQIndex.GetValue = Common.Analyses.RQ.RQIndexType.eRQType.Ride AndAlso aoSam.Results.ContainsItem2 Then
        If aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace1 Then
          sProfileHeader = String.Concat(Strings.Left, ControlChars.Tab)
        ElseIf aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace2 Then
          sProfileHeader = String.Concat(Strings.Right, ControlChars.Tab)
        End If
      ElseIf aiResultID1 = Common.Analyses.SAM.eSAMResultItemNumber.Trace2 Then
        sProfileHeader = String.Concat(Strings.Right, ControlChars.Tab)
      Else
        sProfileHeader = String.Empty
      End If
      Try
        Dim oProfiles As ChartTable
        ' The short and long results are fetched inside the Try, so a failure while fetching them
        ' becomes a Failed status.
        Dim oRQContinuousNoGrind = aoSam.Results.RQContinuous(aiResultID1, False, eContinuousType.Short)
        Dim oRQContinuousGrind = aoSam.Results.RQContinuous(aiResultID1, True, eContinuousType.Short)

        If abIncludeGraphs Then
          oProfiles = CollectContinuousProfiles(aoSam, oRQContinuousNoGrind, oRQContinuousGrind)

          ' Chart-data file names use the first selected profile plus the prefix and section name.
          ' StreamWriter with append False overwrites any existing file of the same name.
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.ShortContinuous), ".tsv")
          oWriter = New StreamWriter(oFile, False)
          Utils.ChartTableToText(oProfiles, oWriter)
          ' Each writer is closed before its path is recorded, so a listed file is complete. The
          ' variable is then reused for the next file.
          oWriter.Close()
          aoResults.Files.Add(oFile)
        End If

        ' Table file names add the grinding label and (SI Units). For example, the left side of a
        ' two-path Ride run gets the name text: the Left string, a tab, the short-continuous
        ' string, a space, the no-grinding string, a space and (SI Units).
        oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, String.Concat(sProfileHeader, Strings.ShortContinuous, " ", Strings.NoGrinding, " (SI Units)"), ".tsv")
        oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousNoGrind, ControlChars.CrLf)
        oWriter = New StreamWriter(oFile, False)
        Utils.SaveDataTableToStream(oSmoothTable, oWriter)
        oWriter.Close()
        oSmoothTable.Dispose()
        aoResults.Files.Add(oFile)

        ' After-grinding files exist only for a ground analysis. Without grinding, each pass
        ' yields the chart file (with graphs), one table and one histogram.
        If aoSam.Grinded Then
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, String.Concat(sProfileHeader, Strings.ShortContinuous, " ", Strings.AfterGrinding, " (SI Units)"), ".tsv")
          oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousGrind, ControlChars.CrLf)
          oWriter = New StreamWriter(oFile, False)
          Utils.SaveDataTableToStream(oSmoothTable, oWriter)
          oWriter.Close()
          oSmoothTable.Dispose()
          aoResults.Files.Add(oFile)
        End If

        ' The histogram name separates the section from the Histogram label with a tab rather than
        ' a space.
        oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, String.Concat(sProfileHeader, Strings.ShortContinuous, ControlChars.Tab, Strings.Histogram), ".tsv")
        oSmoothTable = SAM.Tables.CreateHistogramTable(aoSam, eContinuousType.Short, aiResultID1, ControlChars.CrLf)
        oWriter = New StreamWriter(oFile, False)
        Utils.SaveDataTableToStream(oSmoothTable, oWriter)
        oWriter.Close()
        oSmoothTable.Dispose()
        aoResults.Files.Add(oFile)

        ' The long pass reuses the variables and repeats the short-pass layout with the long
        ' labels.
        oRQContinuousNoGrind = aoSam.Results.RQContinuous(aiResultID1, False, eContinuousType.Long)
        oRQContinuousGrind = aoSam.Results.RQContinuous(aiResultID1, True, eContinuousType.Long)

        If abIncludeGraphs Then
          oProfiles = CollectContinuousProfiles(aoSam, oRQContinuousNoGrind, oRQContinuousGrind)

          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.LongContinuous), ".tsv")
          oWriter = New StreamWriter(oFile, False)
          Utils.ChartTableToText(oProfiles, oWriter)
          oWriter.Close()
          aoResults.Files.Add(oFile)
        End If

        oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.LongContinuous, " ", Strings.NoGrinding, " (SI Units)"), ".tsv")
        oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousNoGrind, ControlChars.CrLf)
        oWriter = New StreamWriter(oFile, False)
        Utils.SaveDataTableToStream(oSmoothTable, oWriter)
        oWriter.Close()
        oSmoothTable.Dispose()
        aoResults.Files.Add(oFile)

        If aoSam.Grinded Then
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles.First, True, String.Concat(sProfileHeader, Strings.LongContinuous, " ", Strings.AfterGrinding, " (SI Units)"), ".tsv")
          oSmoothTable = SAM.Tables.CreateResultsContinuousTable(aoSam, oRQContinuousGrind, ControlChars.CrLf)
          oWriter = New StreamWriter(oFile, False)
          Utils.SaveDataTableToStream(oSmoothTable, oWriter)
          oWriter.Close()
          oSmoothTable.Dispose()
          aoResults.Files.Add(oFile)
        End If

        oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.LongContinuous, ControlChars.Tab, Strings.Histogram), ".tsv")
        oSmoothTable = SAM.Tables.CreateHistogramTable(aoSam, eContinuousType.Long, aiResultID1, ControlChars.CrLf)
        oWriter = New StreamWriter(oFile, False)
        Utils.SaveDataTableToStream(oSmoothTable, oWriter)
        oWriter.Close()
        oSmoothTable.Dispose()
        aoResults.Files.Add(oFile)

        oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.FixedInterval), ".tsv")
        oSmoothTable = SAM.Tables.CreateResultsFixedTable(aoSam, ControlChars.CrLf, aiResultID1)
        oWriter = New StreamWriter(oFile, False)
        Utils.SaveDataTableToStream(oSmoothTable, oWriter)
        oWriter.Close()
        oSmoothTable.Dispose()
        aoResults.Files.Add(oFile)

        ' Success is set once all tables are written, before the graph files; with graphs off, the
        ' method ends here. Example: no grinding and no graphs gives five files (two per
        ' continuous pass plus fixed interval). Graphs, grinding and a Profilograph comparison
        ' give eleven: four per pass, then fixed interval, profile and comparison.
        aoResults.Result = eReportStatus.Success

        If abIncludeGraphs Then
          ' When graphs are on, the profile file is always written; whether a comparison file
          ' follows depends on the comparison type.
          Dim oChartTable = CreateProfilesTable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
          oChartTable.LeaveOutStatus = aoSam.SelectedAnalysis.SelectionLeaveOuts
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, String.Concat(sProfileHeader, Strings.Profile), ".tsv")
          oWriter = New StreamWriter(oFile, False)
          Utils.ChartTableToText(oChartTable, oWriter)
          oWriter.Close()
          aoResults.Files.Add(oFile)

          ' None and Count produce no comparison file. Exit Sub leaves through the Finally block
          ' with the status already at Success.
          Dim iComparisonType = aoSam.ComparisonInputs.ComparisonType.GetValue
          Select Case iComparisonType
            Case SAM.ComparisonType.eComparisonType.None, SAM.ComparisonType.eComparisonType.Count
              Exit Sub
            Case Else
              ' The comparison file name is the side prefix followed by the comparison type's text
              ' form.
              Dim sName = String.Format(CultureInfo.CurrentCulture, "{0}{1}", sProfileHeader, aoSam.ComparisonInputs.ComparisonType.ToString)
              oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, CType(aoSam, IAnalysis).SelectedProfiles(0), True, sName, ".tsv")
              Select Case iComparisonType
                ' Profilograph and Straightedge each swap in their own comparison chart table
                ' before the file is written.
                Case SAM.ComparisonType.eComparisonType.Profilograph : oChartTable = CreateProfilographTable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
                Case SAM.ComparisonType.eComparisonType.Straightedge : oChartTable = CreateRSETable(oExpandedSelection.File, aoSam.Results, aiResultID2, CType(aoSam, IAnalysis).UnitInfo)
              End Select
              oWriter = New StreamWriter(oFile, False)
              Utils.ChartTableToText(oChartTable, oWriter)
              oWriter.Close()
              aoResults.Files.Add(oFile)
              aoResults.Result = eReportStatus.Success
          End Select
        End If
      Catch ex As Exception
        ' Any exception, including one from a graph step after Success was set, turns the status
        ' into Failed and is logged.
        aoResults.Result = eReportStatus.Failed
        Common.Application.EventLog.AddError(ex)
      Finally
        If oSmoothTable IsNot Nothing Then oSmoothTable.Dispose()
        ' A closed StreamWriter reports no BaseStream, so this closes only a writer that an
        ' exception left open.
        If oWriter IsNot Nothing AndAlso oWriter.BaseStream IsNot Nothing Then oWriter.Close()
      End Try
    End Sub

    ''' <summary>
    ''' Builds one PDF covering all traces. The first page holds the selection table and, when
    ''' excluded leave-outs exist, a leave-out table. Then comes a results section per trace written
    ''' by ToPDFHelper, then the grinding section for a ground analysis, then headers and footers
    ''' before the file is saved. The status starts at Success and only this method's Catch changes
    ''' it, so exceptions caught inside ToPDFHelper leave it at Success.
    ''' </summary>
    Private Shared Function ToPDF(aoAnalysis As SAM.Analysis, asFolder As String) As ReportResults
      Dim oPDF As PDFDocument = Nothing
      Dim oTable As PDFTable = Nothing
      Dim oChart As ChartEx = Nothing
      Dim oDataTable As DataTable = Nothing
      Dim oFile As String
      Dim oReportResult As New ReportResults With {.Result = eReportStatus.Success}
      Try
        oChart = New ChartEx
        oTable = New PDFTable
        oPDF = New PDFDocument(0.5F)
        oPDF.AddPage()
        oPDF.Title = Strings.ReportTitle
        oPDF.AddParagraph(String.Concat(Strings.Analysis, ControlChars.Tab, Strings.AnalysisSA), eStyle.Header1, True)
        oPDF.MoveDown()
        oPDF.AddParagraph(Strings.Selections, eStyle.Header2, True)
        ' Redraw is suspended while the grid is configured and bound, then resumed. The grid has
        ' one fixed header row and no fixed column, and it is sized to its content before being
        ' placed in the PDF.
        With oTable.GridEx
          .SuspendRedraw()
          .AutoGenerateColumns = True
          .SetWidth(7)
          .AutoResize = False
          .Rows.Fixed = 1
          .Cols.Fixed = 0
          ' The selection table is bound directly; AutoGenerateColumns gives one grid column per
          ' table column.
          .DataSource = SAM.Tables.CreateSelectionTable(aoAnalysis)
          .AutoSizeCols()
          .AutoSizeHeight()
          .ResumeRedraw()
        End With
        oPDF.MoveDown()
        oPDF.AddTable(oTable.GridEx)

        ' Leave-outs are listed only when ExcludeLeaveOuts is on and the table for the first
        ' selected profile's file and section has at least one row; an empty table adds nothing.
        If aoAnalysis.ExcludeLeaveOuts.GetValue Then
          Dim oExpandedSelection = CType(aoAnalysis, IAnalysis).SelectedProfiles(0).Expand(CType(aoAnalysis, IAnalysis).FilesReadOnly)
          oDataTable = RQGenerator.WriteLeaveOutsToTable(oExpandedSelection.File, oExpandedSelection.Section)
          If oDataTable.Rows.Count <> 0 Then
            oTable.GridEx.SuspendRedraw()
            ' The same grid object is reused, so its content is cleared and rebound instead of
            ' building a second PDFTable.
            oTable.GridEx.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
            oTable.GridEx.DataSource = oDataTable
            oTable.GridEx.UpdateColumnFormats()
            oTable.GridEx.AutoSizeCols()
            oTable.GridEx.AutoSizeHeight()
            oTable.GridEx.ResumeRedraw()
            oPDF.MoveDown()
            oPDF.AddParagraph(Strings.LeaveOuts, eStyle.Header2, True)
            oPDF.MoveDown()
            oPDF.AddTable(oTable.GridEx)
          End If
          ' Disposed here in both cases; the reference stays set, so the Finally block reaches it
          ' as well.
          oDataTable.Dispose()
        End If

        ' Results always start on a new page after the selection page.
        oPDF.AddPage()

        ' An analysis that has not been analyzed gets no trace sections. The grinding section
        ' below does not check Analyzed.
        If aoAnalysis.Analyzed Then
          ' For a two-path Ride result, the left trace always gets a section, and the right one
          ' only when the results contain an ExtraProfile entry for Trace2. Every other case gets
          ' a single Results section for Trace1.
          If aoAnalysis.RQIndex.GetValue = Common.Analyses.RQ.RQIndexType.eRQType.Ride AndAlso aoAnalysis.Results.ContainsItem2 Then
            oPDF.AddParagraph(Strings.LeftProfile, eStyle.Header2, True)
            ToPDFHelper(aoAnalysis, oPDF, SAM.eSAMResultItemNumber.Trace1)
            If aoAnalysis.Results.ContainsKey(SAM.eSAMResultType.ExtraProfile, eSAMResultItemNumber.Trace2, False) Then
              oPDF.AddPage()
              oPDF.AddParagraph(Strings.RightProfile, eStyle.Header2, True)
              ToPDFHelper(aoAnalysis, oPDF, SAM.eSAMResultItemNumber.Trace2)
            End If
          Else
            oPDF.AddParagraph(Strings.Results, eStyle.Header2, True)
            ToPDFHelper(aoAnalysis, oPDF, SAM.eSAMResultItemNumber.Trace1)
          End If
        End If

        ' Nothing above changes the initial Success status, so this block runs whenever no
        ' exception was thrown. The grinding section appears once, after all traces, and describes
        ' the selected grinder and strategy.
        If oReportResult.Result = eReportStatus.Success Then
          If aoAnalysis.Grinded Then
            oPDF.AddPage()
            oPDF.AddParagraph(Strings.Grinding, eStyle.Header2, True)
            oPDF.MoveDown()
            oPDF.AddParagraph(Strings.Grinder, eStyle.Header3, True)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.GrinderType, ControlChars.Tab, aoAnalysis.GrinderType.ToString), eStyle.String)
            oPDF.MoveDown()
            ' Each grinder setting line is the label with the unit abbreviation, a tab and the
            ' value; GrinderType and HeadPosition lines carry no unit.
            oPDF.AddParagraph(String.Concat(Strings.MaxGrindingDepth, CType(aoAnalysis.SelectedGrinder.MaxGrindingDepth, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrinder.MaxGrindingDepth.ToString), eStyle.String)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.HeadPosition, ControlChars.Tab, aoAnalysis.SelectedGrinder.HeadPosition.ToString.ToString), eStyle.String)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.Wheelbase, CType(aoAnalysis.SelectedGrinder.Wheelbase, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrinder.Wheelbase.ToString), eStyle.String)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.TandemSpread, CType(aoAnalysis.SelectedGrinder.TandemSpread, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrinder.TandemSpread.ToString), eStyle.String)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.ShortCutoffWavelength, CType(aoAnalysis.SelectedGrinder.ShortWavelengthCutoff, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrinder.ShortWavelengthCutoff.ToString), eStyle.String)
            oPDF.MoveDown()
            oPDF.AddParagraph(String.Concat(Strings.GrindingStrategy, ControlChars.Tab, aoAnalysis.SelectedGrindingStrategy.Name.ToString), eStyle.Header3, True)
            oPDF.MoveDown()

            ' Total ground length is written in meters when the project uses metric units and in
            ' feet otherwise, with the matching abbreviation in the label.
            If Common.Application.Project.UsingMetric.GetValue Then
              oPDF.AddParagraph(String.Concat(Strings.TotalGrinded, Global.LORDATIX.UnitConversion.Unit(Global.LORDATIX.eUnit.Meters).ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString(Global.LORDATIX.eUnit.Meters)), eStyle.String)
            Else
              oPDF.AddParagraph(String.Concat(Strings.TotalGrinded, Global.LORDATIX.UnitConversion.Unit(Global.LORDATIX.eUnit.Feet).ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString(Global.LORDATIX.eUnit.Feet)), eStyle.String)
            End If
            ' The column settings index columns 0 to 7, so the grinding-locations table needs at
            ' least eight columns. Column 6 is hidden and column 0 is shown as text.
            With oTable.GridEx
              .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
              .SuspendRedraw()
              oTable.Reset()
              .AutoGenerateColumns = True
              .SetWidth(7.5)
              .AutoResize = False
              .Rows.Fixed = 1
              .Cols.Fixed = 0
              .DataSource = SAM.Tables.CreateGrindingLocationsTable(aoAnalysis, True)
              .Cols(0).DataType = GetType(String)
              .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
              .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(3).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
              .Cols(4).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(5).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(6).Visible = False
              .Cols(7).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .UpdateColumnFormats()
              .AutoSizeCols()
              .AutoSizeRow(0)
              .ResumeRedraw()
            End With
            oPDF.MoveDown()
            oPDF.AddTable(oTable.GridEx)

            oChart.Reset()
            oChart.SetSize(7.5, 5)
            ' The grinding chart is drawn for the same analysis, then embedded as a PNG image
            ' below the table.
            Charts.DrawGrindingLocationsChart(aoAnalysis, oChart, True)
            oPDF.MoveDown()
            oPDF.Move(0, 12)
            oPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)
          End If

        End If

        If oReportResult.Result = eReportStatus.Success Then
          ' The header carries the project title; the footers carry the product version and the
          ' creation time in the current culture's general date format ("G").
          oPDF.AddHeader(Common.Application.Project.Title, StringAlignment.Far)
          oPDF.AddFooter(String.Concat("Created by ", Common.Application.ProductVersion(False)), StringAlignment.Near)
          oPDF.AddFooter(Date.Now.ToString("G", CultureInfo.CurrentCulture), StringAlignment.Far)
          oPDF.AddFooters()

          ' This overload names the file from the analysis type and the Results text only, without
          ' a selected profile.
          oFile = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.Smoothness, Strings.Results, ".pdf")
          oPDF.Save(oFile)
          oReportResult.Files.Add(oFile)
          oReportResult.Result = eReportStatus.Success

        End If
      Catch ex As Exception
        ' Any exception in this method itself, including a failed save, marks the whole report
        ' Failed and adds no path.
        Common.Application.EventLog.AddError(ex)
        oReportResult.Result = eReportStatus.Failed
      Finally
        If oDataTable IsNot Nothing Then oDataTable.Dispose()
        If oTable IsNot Nothing Then oTable.Dispose()
        If oChart IsNot Nothing Then oChart.Dispose()
        If oPDF IsNot Nothing Then oPDF.Dispose()
      End Try
      Return oReportResult
    End Function

    ''' <summary>
    ''' Writes one trace's result pages into an open PDF: short continuous, long continuous, fixed
    ''' interval and, unless the comparison type is None, a comparison page. For each continuous
    ''' pass it prints base length and threshold, failed percent and distance, the histogram table,
    ''' the continuous chart, the histogram charts and the excessive-deviation tables. Exceptions
    ''' are logged and not rethrown, so a failure leaves the PDF with whatever was added before it.
    ''' </summary>
    Private Shared Sub ToPDFHelper(aoAnalysis As SAM.Analysis, aoPDF As PDFDocument, aiResultsID As SAM.eSAMResultItemNumber)
      Dim oTable As PDFTable = Nothing
      Dim oChart As ChartEx = Nothing
      Dim oDataTable As DataTable = Nothing

      Dim oRQContinuousNoGrind As RQ.ResultsContinuous
      Dim oRQContinuousGrind As RQ.ResultsContinuous
      Try
        If aoAnalysis.Analyzed Then
          ' One chart and one grid are created per trace and are reset or rebound for every table
          ' and image below; both are disposed in the Finally block.
          oChart = New ChartEx
          oTable = New PDFTable
          With oTable.GridEx
            .AutoGenerateColumns = True
            .Cols.Fixed = 0
            .SetWidth(7.5)
          End With

          ' These two variables hold the short-pass results until the long section overwrites
          ' them.
          oRQContinuousNoGrind = aoAnalysis.Results.RQContinuous(aiResultsID, False, eContinuousType.Short)
          oRQContinuousGrind = aoAnalysis.Results.RQContinuous(aiResultsID, True, eContinuousType.Short)

          '' Short Continuous Tables and Graph
          aoPDF.AddParagraph(Strings.ShortContinuous, eStyle.Header3, True)
          aoPDF.MoveDown()

          aoPDF.AddParagraph(String.Concat(Strings.Baselength, CType(aoAnalysis.SelectedAnalysis.ShortSegmentLength, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.ShortSegmentLength.ToString), eStyle.String)
          aoPDF.MoveDown()
          ' A threshold with units shows the unit abbreviation after the label; a unitless
          ' threshold shows only a tab and the value.
          If CType(aoAnalysis.SelectedAnalysis.ShortThreshold, Global.LORDATIX.Properties.IProperty).HasUnits Then
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, CType(aoAnalysis.SelectedAnalysis.ShortThreshold, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.ShortThreshold.ToString), eStyle.String)
          Else
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, ControlChars.Tab, aoAnalysis.SelectedAnalysis.ShortThreshold.ToString), eStyle.String)
          End If
          aoPDF.MoveDown()

          aoPDF.AddParagraph(Strings.NoGrinding, Global.LORDATIX.Reports.PDF.eStyle.Header4)
          aoPDF.MoveDown()
          ' The failed percent and distance come from the histogram results of the no-grinding
          ' result. The distance label carries that property's own unit text.
          aoPDF.AddParagraph(Strings.HistogramPercentFailed & ControlChars.Tab & oRQContinuousNoGrind.HistogramResults.TotalPercentBad.ToString, eStyle.String)
          aoPDF.MoveDown()
          aoPDF.AddParagraph(String.Concat(Strings.HistogramDistanceFailed, " ", CType(oRQContinuousNoGrind.HistogramResults.TotalDistanceBad, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString, ControlChars.Tab, oRQContinuousNoGrind.HistogramResults.TotalDistanceBad.ToString), eStyle.String)

          ' After-grinding figures are added only for a ground analysis and come from the result
          ' fetched with True.
          If aoAnalysis.Grinded Then
            aoPDF.MoveDown()
            aoPDF.AddParagraph(Strings.AfterGrinding, Global.LORDATIX.Reports.PDF.eStyle.Header4)
            aoPDF.MoveDown()
            aoPDF.AddParagraph(Strings.HistogramPercentFailed & ControlChars.Tab & oRQContinuousGrind.HistogramResults.TotalPercentBad.ToString, eStyle.String)
            aoPDF.MoveDown()
            aoPDF.AddParagraph(String.Concat(Strings.HistogramDistanceFailed, " ", CType(oRQContinuousGrind.HistogramResults.TotalDistanceBad, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString, ControlChars.Tab, oRQContinuousGrind.HistogramResults.TotalDistanceBad.ToString), eStyle.String)
          End If

          oTable.GridEx.SuspendRedraw()
          ' Every histogram column is right-aligned; only the header row is autosized in height.
          oTable.GridEx.DataSource = SAM.Tables.CreateHistogramTable(aoAnalysis, eContinuousType.Short, aiResultsID, Global.LORDATIX.ControlChars.CrLf)
          oTable.GridEx.UpdateColumnFormats()
          For Each oColumn As C1.Win.C1FlexGrid.Column In oTable.GridEx.Cols
            oColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
          Next
          oTable.GridEx.AutoSizeCols()
          oTable.GridEx.AutoSizeRow(0)
          oTable.GridEx.ResumeRedraw()
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddTable(oTable.GridEx)

          oChart.Reset()
          oChart.SetSize(7.5, 4)
          ' The continuous chart is drawn from the analysis, pass and trace id, not from the
          ' results fetched above.
          Charts.DrawContinuous(oChart, True, aoAnalysis, eContinuousType.Short, aiResultsID)
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)

          oChart.Reset()
          oChart.SetSize(7.5, 4.7)
          ' The histogram drawn with False starts a new page; for a ground analysis, the one drawn
          ' with True follows on the same page.
          Charts.DrawHistogram(oChart, True, aoAnalysis, eContinuousType.Short, aiResultsID, False)
          aoPDF.AddPage()
          aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)

          If aoAnalysis.Grinded Then
            oChart.Reset()
            oChart.SetSize(7.5, 4.7)
            Charts.DrawHistogram(oChart, True, aoAnalysis, eContinuousType.Short, aiResultsID, True)
            aoPDF.MoveDown()
            aoPDF.Move(0, 12)
            aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)
          End If

          aoPDF.AddPage()
          ' Short-pass deviations: with no no-grinding deviation segments, only a message is
          ' printed; otherwise the continuous-results table is added. The after-grinding heading
          ' is added only together with its table, so when the ground result has no segments, just
          ' the message appears.
          aoPDF.AddParagraph("Excessive Deviations - " & "No Grinding", Global.LORDATIX.Reports.PDF.eStyle.Header4, False)
          If oRQContinuousNoGrind.DeviationSegments.Count = 0 Then
            aoPDF.MoveDown()
            aoPDF.AddParagraph("No Excessive Deviations Found", Global.LORDATIX.Reports.PDF.eStyle.String)
          Else
            oTable.GridEx.SuspendRedraw()
            oTable.GridEx.DataSource = SAM.Tables.CreateResultsContinuousTable(aoAnalysis, oRQContinuousNoGrind, ControlChars.CrLf)
            oTable.GridEx.UpdateColumnFormats()
            oTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.AutoSizeCols()
            oTable.GridEx.AutoSizeRow(0)
            oTable.GridEx.ResumeRedraw()
            aoPDF.MoveDown()
            aoPDF.AddTable(oTable.GridEx)
          End If
          If aoAnalysis.Grinded Then
            If oRQContinuousGrind.DeviationSegments.Count = 0 Then
              aoPDF.MoveDown()
              aoPDF.AddParagraph("No Excessive Deviations Found", Global.LORDATIX.Reports.PDF.eStyle.String)
            Else
              aoPDF.MoveDown()
              aoPDF.AddParagraph("Excessive Deviations - " & "After Grinding", Global.LORDATIX.Reports.PDF.eStyle.Header4, False)
              oTable.GridEx.SuspendRedraw()
              oTable.GridEx.DataSource = SAM.Tables.CreateResultsContinuousTable(aoAnalysis, oRQContinuousGrind, ControlChars.CrLf)
              oTable.GridEx.UpdateColumnFormats()
              oTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.AutoSizeCols()
              oTable.GridEx.ResumeRedraw()
              aoPDF.MoveDown()
              aoPDF.AddTable(oTable.GridEx)
            End If

          End If

          '' Long Continuous Tables and Graphs
          aoPDF.AddPage()
          ' The long pass refetches both results and repeats the short layout, with one
          ' difference: a non-empty no-grinding deviation table starts a new page with its
          ' heading, while an empty one only adds the message.
          oRQContinuousNoGrind = aoAnalysis.Results.RQContinuous(aiResultsID, False, eContinuousType.Long)
          oRQContinuousGrind = aoAnalysis.Results.RQContinuous(aiResultsID, True, eContinuousType.Long)
          aoPDF.AddParagraph(Strings.LongContinuous, eStyle.Header3, True)
          aoPDF.MoveDown()

          aoPDF.AddParagraph(String.Concat(Strings.Baselength, CType(aoAnalysis.SelectedAnalysis.LongSegmentLength, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.LongSegmentLength.ToString), eStyle.String)
          aoPDF.MoveDown()
          If CType(aoAnalysis.SelectedAnalysis.LongThreshold, Global.LORDATIX.Properties.IProperty).HasUnits Then
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, CType(aoAnalysis.SelectedAnalysis.LongThreshold, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.LongThreshold.ToString), eStyle.String)
          Else
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, ControlChars.Tab, aoAnalysis.SelectedAnalysis.LongThreshold.ToString), eStyle.String)
          End If
          aoPDF.MoveDown()

          aoPDF.AddParagraph(Strings.NoGrinding, Global.LORDATIX.Reports.PDF.eStyle.Header4)
          aoPDF.MoveDown()
          aoPDF.AddParagraph(Strings.HistogramPercentFailed & ControlChars.Tab & oRQContinuousNoGrind.HistogramResults.TotalPercentBad.ToString, eStyle.String)
          aoPDF.MoveDown()
          aoPDF.AddParagraph(String.Concat(Strings.HistogramDistanceFailed, " ", CType(oRQContinuousNoGrind.HistogramResults.TotalDistanceBad, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString, ControlChars.Tab, oRQContinuousNoGrind.HistogramResults.TotalDistanceBad.ToString), eStyle.String)

          If aoAnalysis.Grinded Then
            aoPDF.MoveDown()
            aoPDF.AddParagraph(Strings.AfterGrinding, Global.LORDATIX.Reports.PDF.eStyle.Header4)
            aoPDF.MoveDown()
            aoPDF.AddParagraph(Strings.HistogramPercentFailed & ControlChars.Tab & oRQContinuousGrind.HistogramResults.TotalPercentBad.ToString, eStyle.String)
            aoPDF.MoveDown()
            aoPDF.AddParagraph(String.Concat(Strings.HistogramDistanceFailed, " ", CType(oRQContinuousGrind.HistogramResults.TotalDistanceBad, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString, ControlChars.Tab, oRQContinuousGrind.HistogramResults.TotalDistanceBad.ToString), eStyle.String)
          End If

          oTable.GridEx.SuspendRedraw()
          oTable.GridEx.DataSource = SAM.Tables.CreateHistogramTable(aoAnalysis, eContinuousType.Long, aiResultsID, Global.LORDATIX.ControlChars.CrLf)
          oTable.GridEx.UpdateColumnFormats()
          For Each oColumn As C1.Win.C1FlexGrid.Column In oTable.GridEx.Cols
            oColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
          Next
          oTable.GridEx.AutoSizeCols()
          oTable.GridEx.AutoSizeRow(0)
          oTable.GridEx.ResumeRedraw()
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddTable(oTable.GridEx)

          oChart.Reset()
          oChart.SetSize(7.5, 4)
          Charts.DrawContinuous(oChart, True, aoAnalysis, eContinuousType.Long, aiResultsID)
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)

          oChart.Reset()
          oChart.SetSize(7.5, 4.7)
          Charts.DrawHistogram(oChart, True, aoAnalysis, eContinuousType.Long, aiResultsID, False)
          aoPDF.AddPage()
          aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)

          If aoAnalysis.Grinded Then
            oChart.Reset()
            oChart.SetSize(7.5, 4.7)
            Charts.DrawHistogram(oChart, True, aoAnalysis, eContinuousType.Long, aiResultsID, True)
            aoPDF.MoveDown()
            aoPDF.Move(0, 12)
            aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)
          End If

          ' Long-pass deviations follow the same empty-or-table rule as the short pass.
          If oRQContinuousNoGrind.DeviationSegments.Count = 0 Then
            aoPDF.MoveDown()
            aoPDF.AddParagraph("No Excessive Deviations Found", Global.LORDATIX.Reports.PDF.eStyle.String)
          Else
            aoPDF.AddPage()
            aoPDF.AddParagraph("Excessive Deviations - " & "No Grinding", Global.LORDATIX.Reports.PDF.eStyle.Header4, False)
            oTable.GridEx.SuspendRedraw()
            oTable.GridEx.DataSource = SAM.Tables.CreateResultsContinuousTable(aoAnalysis, oRQContinuousNoGrind, ControlChars.CrLf)
            oTable.GridEx.UpdateColumnFormats()
            oTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            oTable.GridEx.AutoSizeCols()
            oTable.GridEx.AutoSizeRow(0)
            oTable.GridEx.ResumeRedraw()
            aoPDF.MoveDown()
            aoPDF.AddTable(oTable.GridEx)
          End If
          If aoAnalysis.Grinded Then
            If oRQContinuousGrind.DeviationSegments.Count = 0 Then
              aoPDF.MoveDown()
              aoPDF.AddParagraph("No Excessive Deviations Found", Global.LORDATIX.Reports.PDF.eStyle.String)
            Else
              aoPDF.MoveDown()
              aoPDF.AddParagraph("Excessive Deviations - " & "After Grinding", Global.LORDATIX.Reports.PDF.eStyle.Header4, False)
              oTable.GridEx.SuspendRedraw()
              oTable.GridEx.DataSource = SAM.Tables.CreateResultsContinuousTable(aoAnalysis, oRQContinuousGrind, ControlChars.CrLf)
              oTable.GridEx.UpdateColumnFormats()
              oTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              oTable.GridEx.AutoSizeCols()
              oTable.GridEx.ResumeRedraw()
              aoPDF.MoveDown()
              aoPDF.AddTable(oTable.GridEx)
            End If
          End If

          '' Fixed Interval Graphs
          aoPDF.AddPage()
          ' The fixed-interval section always starts a new page and has no grinding split.
          aoPDF.AddParagraph(Strings.FixedInterval, eStyle.Header3, True)
          aoPDF.MoveDown()


          aoPDF.AddParagraph(String.Concat(Strings.Baselength, CType(aoAnalysis.SelectedAnalysis.FixedSegmentLength, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.FixedSegmentLength.ToString), eStyle.String)
          aoPDF.MoveDown()
          oChart.Reset()
          oChart.SetSize(7.5, 5)
          If CType(aoAnalysis.SelectedAnalysis.FixedThreshold, Global.LORDATIX.Properties.IProperty).HasUnits Then
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, CType(aoAnalysis.SelectedAnalysis.FixedThreshold, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(Global.LORDATIX.eUnitFormat.Abbreviation), ControlChars.Tab, aoAnalysis.SelectedAnalysis.FixedThreshold.ToString), eStyle.String)
          Else
            aoPDF.AddParagraph(String.Concat(Strings.RQThreshold, ControlChars.Tab, aoAnalysis.SelectedAnalysis.FixedThreshold.ToString), eStyle.String)
          End If
          ' The fixed chart is drawn from the trace id and placed between the threshold line and
          ' the fixed-interval table.
          Charts.DrawFixed(oChart, True, aiResultsID)
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)
          With oTable.GridEx
            .SuspendRedraw()
            .DataSource = SAM.Tables.CreateResultsFixedTable(aoAnalysis, Global.LORDATIX.ControlChars.CrLf, aiResultsID)
            .UpdateColumnFormats()
            For Each oColumn As C1.Win.C1FlexGrid.Column In .Cols
              oColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            Next
            .AutoSizeCols()
            .AutoSizeRow(0)
            .ResumeRedraw()
          End With
          aoPDF.MoveDown()
          aoPDF.Move(0, 12)
          aoPDF.AddTable(oTable.GridEx)

          '' Comparisons Graphs
          If aoAnalysis.ComparisonInputs.ComparisonType.GetValue <> SAM.ComparisonType.eComparisonType.None Then
            aoPDF.AddPage()
            aoPDF.AddParagraph(Strings.Comparison, eStyle.Header3, True)
            If aoAnalysis.ComparisonInputs.ComparisonType.GetValue <> SAM.ComparisonType.eComparisonType.Profilograph AndAlso aoAnalysis.ComparisonInputs.ComparisonType.GetValue <> SAM.ComparisonType.eComparisonType.Count Then


              If aoAnalysis.ComparisonInputs.ComparisonType.GetValue = SAM.ComparisonType.eComparisonType.Straightedge Then
                aoPDF.MoveDown()
                ' The straightedge length line uses the wheelbase property's unit text and a space
                ' before the value, not a tab.
                aoPDF.AddParagraph(String.Concat(Strings.StraightEdgeLength, CType(aoAnalysis.ComparisonInputs.StraightedgeWheelbase, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ToString(), " ", aoAnalysis.ComparisonInputs.StraightedgeWheelbase.ToString), eStyle.String)
              End If
            End If
            aoPDF.MoveDown()
            aoPDF.AddParagraph(String.Concat(Strings.Filter, " ", aoAnalysis.ComparisonInputs.WavelengthFilter.ToString), eStyle.String)
            oChart.Reset()
            oChart.SetSize(7.5, 5)
            Charts.DrawComparison(oChart, aoAnalysis, aiResultsID, True)
            aoPDF.MoveDown()
            aoPDF.Move(0, 12)
            aoPDF.AddImage(oChart.GetImage(Imaging.ImageFormat.Png), True)

          End If
        End If
      Catch ex As Exception
        Common.Application.EventLog.AddError(ex)
      Finally
        If oDataTable IsNot Nothing Then oDataTable.Dispose()
        If oTable IsNot Nothing Then oTable.Dispose()
        If oChart IsNot Nothing Then oChart.Dispose()
      End Try
    End Sub

    ''' <summary>
    ''' Builds the elevation chart table for the profile sheet or file. With aiItem Unknown, both
    ''' traces are fetched and laid out side by side; with a trace id, only that trace is used and
    ''' oProfile2 stays Nothing. No-grinding columns come first, then after-grinding ones when a
    ''' ground profile exists, all in aoUIn's elevation unit. Example: two traces with grinding give
    ''' five value arrays (locations, left and right no grinding, left and right after grinding),
    ''' with titles in the same order.
    ''' </summary>
    Private Shared Function CreateProfilesTable(aoFile As LORDATIX.Profiles.File, aoResults As SAM.SAMResults, aiItem As SAM.eSAMResultItemNumber, aoUIn As Common.UnitInformation) As ChartTable
      Dim oProfiles As New ChartTable
      Dim oProfile1, oProfile2 As Global.LORDATIX.WavelengthFilterResults2

      Dim oLocations() As Double
      Dim oData() As Single

      ' The no-grinding profile for Trace1, or for aiItem, must exist: it is dereferenced for the
      ' location range without a check. A NullReferenceException there reaches the caller's Catch.
      If aiItem = SAM.eSAMResultItemNumber.Unknown Then
        oProfile1 = aoResults.Profile(SAM.eSAMResultItemNumber.Trace1, False)
        oProfile2 = aoResults.Profile(SAM.eSAMResultItemNumber.Trace2, False)
      Else
        oProfile1 = aoResults.Profile(aiItem, False)
      End If

      oProfiles.Titles.Add(aoUIn.LocationText)
      ' Locations come from the first trace's uncropped index range and serve every column.
      oLocations = Common.Globals.GetLocations(aoFile, oProfile1.UncroppedStartIndex.GetValue, oProfile1.UncroppedStopIndex.GetValue)
      oProfiles.Values.Add(oLocations)

      oData = oProfile1.CroppedValues.GetValues(aoUIn.ElevationUnit)
      oProfiles.Values.Add(oData)
      ' Value arrays are added before their titles here, but both lists still end up in the same
      ' order.
      If oProfile2 Is Nothing Then
        oProfiles.Titles.Add(String.Concat(Strings.NoGrinding, ControlChars.Tab, Strings.Elevation, Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

      Else

        oData = oProfile2.CroppedValues.GetValues(aoUIn.ElevationUnit)
        oProfiles.Values.Add(oData)

        oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.Elevation,
                                         Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

        oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.Elevation,
                                         Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
      End If

      If aiItem = eSAMResultItemNumber.Unknown Then
        oProfile1 = aoResults.Profile(eSAMResultItemNumber.Trace1, True)
        oProfile2 = aoResults.Profile(eSAMResultItemNumber.Trace2, True)
      Else
        oProfile1 = aoResults.Profile(aiItem, True)
      End If

      ' Ground columns are added only when a ground profile exists for Trace1 or aiItem; otherwise
      ' the table holds just the no-grinding columns. In the Unknown case oProfile2 is refetched,
      ' so the left/right split is decided separately for ground data.
      If oProfile1 IsNot Nothing Then
        oData = oProfile1.CroppedValues.GetValues(aoUIn.ElevationUnit)
        oProfiles.Values.Add(oData)
        If oProfile2 Is Nothing Then
          oProfiles.Titles.Add(String.Concat(Strings.AfterGrinding, ControlChars.Tab, Strings.Elevation, Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        Else
          oData = oProfile2.CroppedValues.GetValues(aoUIn.ElevationUnit)
          oProfiles.Values.Add(oData)

          oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.Elevation,
                                         Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

          oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.Elevation,
                                      Global.LORDATIX.UnitConversion.Unit(aoUIn.ElevationUnit).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        End If
      End If
      Return oProfiles
    End Function

    ''' <summary>
    ''' Same layout as CreateProfilesTable, but with profilograph traces. Locations come from the
    ''' first trace's distance start and stop indices instead of uncropped indices, values are taken
    ''' in their own unit, and each column title carries the unit of its own trace.
    ''' </summary>
    Private Shared Function CreateProfilographTable(aoFile As LORDATIX.Profiles.File, aoResults As SAM.SAMResults, aiItem As SAM.eSAMResultItemNumber, aoUIn As Common.UnitInformation) As ChartTable
      Dim oProfiles As New ChartTable
      Dim oProfilograph1, oProfilograph2 As Common.Analyses.PG.Result
      Dim oLocations() As Double
      Dim oData() As Single
      If aiItem = eSAMResultItemNumber.Unknown Then
        oProfilograph1 = aoResults.Profilograph(eSAMResultItemNumber.Trace1, False)
        oProfilograph2 = aoResults.Profilograph(eSAMResultItemNumber.Trace2, False)
      Else
        oProfilograph1 = aoResults.Profilograph(aiItem, False)
      End If

      oProfiles.Titles.Add(aoUIn.LocationText)
      ' The no-grinding profilograph for Trace1, or for aiItem, must exist; it is dereferenced
      ' here without a check.
      oLocations = Common.Globals.GetLocations(aoFile, oProfilograph1.DistanceStartIndex.GetValue, oProfilograph1.DistanceStopIndex.GetValue)
      oProfiles.Values.Add(oLocations)

      oData = oProfilograph1.TraceCropped.GetValues
      oProfiles.Values.Add(oData)

      If oProfilograph2 Is Nothing Then
          oProfiles.Titles.Add(String.Concat(Strings.NoGrinding, ControlChars.Tab, Strings.ProfilographResponse,
                                        Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph1.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
      Else

        oData = oProfilograph2.TraceCropped.GetValues
        oProfiles.Values.Add(oData)

        oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.ProfilographResponse,
                                        Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph1.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

        oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.ProfilographResponse,
                                        Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph2.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

      End If

      If aiItem = eSAMResultItemNumber.Unknown Then
        oProfilograph1 = aoResults.Profilograph(eSAMResultItemNumber.Trace1, True)
        oProfilograph2 = aoResults.Profilograph(eSAMResultItemNumber.Trace2, True)
      Else
        oProfilograph1 = aoResults.Profilograph(aiItem, True)
      End If

      ' After-grinding columns are appended only when a ground profilograph result exists for
      ' Trace1 or aiItem.
      If oProfilograph1 IsNot Nothing Then
        oData = oProfilograph1.TraceCropped.GetValues
        oProfiles.Values.Add(oData)
        If oProfilograph2 Is Nothing Then
          oProfiles.Titles.Add(String.Concat(Strings.AfterGrinding, ControlChars.Tab, Strings.ProfilographResponse, Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph1.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        Else
          oData = oProfilograph2.TraceCropped.GetValues
          oProfiles.Values.Add(oData)

          oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.ProfilographResponse,
                                  Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph1.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

          oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.ProfilographResponse,
                                  Global.LORDATIX.UnitConversion.Unit(CType(oProfilograph2.TraceCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        End If
      End If
      Return oProfiles
    End Function

    ''' <summary>
    ''' Same layout again for straightedge results: the columns hold cropped surface deviation in
    ''' each result's own unit, and locations come from the first result's uncropped index range.
    ''' </summary>
    Private Shared Function CreateRSETable(aoFile As LORDATIX.Profiles.File, aoResults As SAM.SAMResults, aiItem As SAM.eSAMResultItemNumber, aoUIn As Common.UnitInformation) As ChartTable
      Dim oProfiles As New ChartTable
      Dim oStraightedge1, oStraightedge2 As Common.Analyses.RSE.Result
      Dim oLocations() As Double
      Dim oData() As Single
      If aiItem = eSAMResultItemNumber.Unknown Then
        oStraightedge1 = aoResults.Straightedge(eSAMResultItemNumber.Trace1, False)
        oStraightedge2 = aoResults.Straightedge(eSAMResultItemNumber.Trace2, False)
      Else
        oStraightedge1 = aoResults.Straightedge(aiItem, False)
      End If

      oProfiles.Titles.Add(aoUIn.LocationText)
      ' The no-grinding straightedge result for Trace1, or for aiItem, must exist; it is
      ' dereferenced here without a check.
      oLocations = Common.Globals.GetLocations(aoFile, oStraightedge1.UncroppedStartIndex.GetValue, oStraightedge1.UncroppedStopIndex.GetValue)
      oProfiles.Values.Add(oLocations)

      oData = oStraightedge1.DeviationCropped.GetValues
      oProfiles.Values.Add(oData)

      If oStraightedge2 Is Nothing Then
          oProfiles.Titles.Add(String.Concat(Strings.NoGrinding, ControlChars.Tab, Strings.SurfaceDeviation,
                                           Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge1.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
      Else

        oData = oStraightedge2.DeviationCropped.GetValues
        oProfiles.Values.Add(oData)

          oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.SurfaceDeviation,
                                           Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge1.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

          oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.NoGrinding, ControlChars.Tab, Strings.SurfaceDeviation,
                                           Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge2.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
      End If

      If aiItem = eSAMResultItemNumber.Unknown Then
        oStraightedge1 = aoResults.Straightedge(eSAMResultItemNumber.Trace1, True)
        oStraightedge2 = aoResults.Straightedge(eSAMResultItemNumber.Trace2, True)
      Else
        oStraightedge1 = aoResults.Straightedge(aiItem, True)
      End If

      ' After-grinding columns are appended only when a ground straightedge result exists for
      ' Trace1 or aiItem.
      If oStraightedge1 IsNot Nothing Then
        oData = oStraightedge1.DeviationCropped.GetValues
        oProfiles.Values.Add(oData)
        If oStraightedge2 Is Nothing Then
          oProfiles.Titles.Add(String.Concat(Strings.AfterGrinding, ControlChars.Tab, Strings.SurfaceDeviation, Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge1.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        Else
          oData = oStraightedge2.DeviationCropped.GetValues
          oProfiles.Values.Add(oData)

          oProfiles.Titles.Add(String.Concat(Strings.LeftProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.SurfaceDeviation,
                                           Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge1.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))

          oProfiles.Titles.Add(String.Concat(Strings.RightProfile, ControlChars.Tab, Strings.AfterGrinding, ControlChars.Tab, Strings.SurfaceDeviation,
                                           Global.LORDATIX.UnitConversion.Unit(CType(oStraightedge2.DeviationCropped, Global.LORDATIX.Properties.IPropertyNumeric).Unit.ID).ToString(Global.LORDATIX.eUnitFormat.Abbreviation)))
        End If
      End If
      Return oProfiles
    End Function


  End Class

End Namespace

' Produces the output files for a project's PG analysis in the report formats the generator
' accepts. CreateReport takes the PG analysis from the project and passes it to ToExcel,
' ToTextFiles or ToPDF, depending on the requested type. Each writer builds its tables through
' Tables and writes them out with Utils or a PDFDocument. It returns a ReportResults that lists
' the files written and a status. Exceptions never leave a writer: they are logged to
' Application.EventLog and turned into a failure status. Detailed variants also include the
' profilograph responses table.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports LORDATIX
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports Lang = ZaldaTix.Reports.My.Resources.Strings

Namespace Analyses
    ''' <summary>
    ''' Report generator for the PG analysis, covering summary PDF, summary and detailed Excel, and
    ''' summary and detailed text.
    ''' </summary>
    Public NotInheritable Class PGGenerator
        Inherits ReportGenerator

#Region "Constructor"

        ''' <summary>
        ''' Registers the five report types that CreateReport handles; there is no detailed PDF
        ''' variant.
        ''' </summary>
        Public Sub New()
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
            AllowedReports.Add(eReportType.DetailedXLS)
            AllowedReports.Add(eReportType.DetailedTXT)
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The DirectCast runs outside any Try, so if the project's PG entry is not a PG Analysis,
        ''' the exception goes to the caller instead of becoming a Failed result.
        ''' </summary>
        Public Overrides Function CreateReport(aoProject As Project, aiType As eReportType, asFolder As String) As ReportResults
            Dim loProfi As ZaldaTix.Common.Analyses.PG.Analysis = DirectCast(aoProject.Analyses(AnalysisType.eAnalysisType.PG), ZaldaTix.Common.Analyses.PG.Analysis)
            Select Case aiType
                Case eReportType.DetailedTXT
                    Return ToTextFiles(loProfi, asFolder, True)
                Case eReportType.DetailedXLS
                    Return ToExcel(loProfi, asFolder, True)
                Case eReportType.SummaryPDF
                    Return ToPDF(loProfi, asFolder)
                Case eReportType.SummaryTXT
                    Return ToTextFiles(loProfi, asFolder, False)
                Case eReportType.SummaryXLS
                    Return ToExcel(loProfi, asFolder, False)
            End Select
            ' Reached only for a type outside the five handled cases; the caller then gets Nothing
            ' rather than a ReportResults.
            Return Nothing
        End Function

#End Region

#Region "Excel"

        ''' <summary>
        ''' Writes one workbook: a Simulation sheet, an optional ProfilographResponse sheet when
        ''' aiDetailed is True, and a Scallops sheet. If the analysis has not been analyzed, nothing
        ''' is written and the result is still Success with an empty Files list.
        ''' </summary>
        Private Shared Function ToExcel(aoAnal As ZaldaTix.Common.Analyses.PG.Analysis, asFolder As String, aiDetailed As Boolean) As ReportResults
            Dim lsFile As String = Nothing
            Dim loData As Data.DataTable = Nothing
            Dim loExcel As ExcelPackage = Nothing
            Dim loWs As ExcelWorksheet
            Dim loResults As New ReportResults
            Try
                If aoAnal.Analyzed Then
                    lsFile = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PG, Lang.Results, _
                                                        My.Resources.XLSExt)

                    loExcel = New ExcelPackage
                    loData = Tables.CreateSimulationResultsTable(aoAnal, My.Resources.NumFormat)
                    ' The sheet is created and filled in one statement, so sheet order in the
                    ' workbook follows call order.
                    Utils.SaveDataTableToExcel(loData, loExcel.Workbook.Worksheets.Add(Lang.Simulation))
                    If aiDetailed Then
                        loWs = loExcel.Workbook.Worksheets.Add(Lang.ProfilographResponse)
                        Utils.ChartTableToExcel(Tables.CreateResponsesTable(aoAnal), loWs)
                    End If
                    ' Every selected profile writes to this single worksheet, one
                    ' SaveDataTableToExcel call per profile, rather than getting a sheet of its
                    ' own.
                    loWs = loExcel.Workbook.Worksheets.Add(Lang.Scallops)
                    For Each loProfile As SelectedProfile In aoAnal.SelectedProfiles
                        loData = Tables.CreateScallopsResultsTable(aoAnal, loProfile.Key, ScallopViewType.eScallopViewType.All, My.Resources.NumFormat)
                        ' The table is renamed to the expanded profile title before it is saved,
                        ' so each profile's block is identified by its title.
                        loData.TableName = loProfile.Expand(aoAnal.FilesReadOnly).Title
                        Utils.SaveDataTableToExcel(loData, loWs)
                        loData.Dispose()
                    Next
                    ' The file is written only after every sheet is built, so an exception earlier
                    ' leaves no workbook on disk and no entry in Files.
                    loExcel.SaveAs(New FileInfo(lsFile))
                    loResults.Files.Add(lsFile)
                End If
                loResults.Result = eReportStatus.Success
            Catch loEx As Exception
                ' The row-limit case is detected by comparing the exception message with the
                ' RowLimitExceeded resource text; any other message, or a differently worded one,
                ' gives Failed.
                If loEx.Message = My.Resources.RowLimitExceeded Then
                    loResults.Result = eReportStatus.ExcelRowLimitExceeded
                Else
                    loResults.Result = eReportStatus.Failed
                End If
                Application.EventLog.AddError(loEx)
            Finally
                If loData IsNot Nothing Then
                    loData.Dispose()
                End If
                If loExcel IsNot Nothing Then
                    loExcel.Dispose()
                End If
            End Try
            Return loResults
        End Function

#End Region

#Region "Text"

        ''' <summary>
        ''' Writes one text file per table: simulation results, the responses table when aiDetailed
        ''' is True, then one scallops file per selected profile. Unlike ToExcel, there is no check
        ''' of Analyzed here.
        ''' </summary>
        Private Shared Function ToTextFiles(aoAnal As ZaldaTix.Common.Analyses.PG.Analysis, asFolder As String, aiDetailed As Boolean) As ReportResults
            Dim loStream As StreamWriter = Nothing
            Dim loData As Data.DataTable = Nothing
            Dim lsFile As String
            Dim loResults As New ReportResults
            Try
                lsFile = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PG, Lang.Simulation, My.Resources.TextExt)
                ' The False argument makes each file overwrite any existing file of the same name
                ' instead of appending to it.
                loStream = New StreamWriter(lsFile, False)
                loData = Tables.CreateSimulationResultsTable(aoAnal, My.Resources.NumFormat)
                Utils.SaveDataTableToStream(loData, loStream)
                ' The stream is closed before loStream is reused for the next file, because the
                ' Finally block can only close the last writer assigned.
                loStream.Close()
                loData.Dispose()
                ' A file is added to Files only after its stream is closed. If a later file fails,
                ' the earlier ones stay listed and on disk, but the status is Failed.
                loResults.Files.Add(lsFile)
                If aiDetailed Then
                    lsFile = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PG, Lang.ProfilographResponse, My.Resources.TextExt)
                    loStream = New StreamWriter(lsFile, False)
                    Tables.CreateResponsesTable(aoAnal).ToTextWriter(loStream)
                    loStream.Close()
                    loData.Dispose()
                    loResults.Files.Add(lsFile)
                End If
                For Each loProfile As SelectedProfile In aoAnal.SelectedProfiles
                    ' The scallops filename is built with the overload that also takes the
                    ' profile, so each profile gets its own file name.
                    lsFile = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PG, loProfile, True, Lang.Scallops, My.Resources.TextExt)
                    loStream = New StreamWriter(lsFile, False)
                    loData = Tables.CreateScallopsResultsTable(aoAnal, loProfile.Key, ScallopViewType.eScallopViewType.All, My.Resources.NumFormat)
                    Utils.SaveDataTableToStream(loData, loStream)
                    loStream.Close()
                    loData.Dispose()
                    loResults.Files.Add(lsFile)
                Next
                loResults.Result = eReportStatus.Success
            Catch loEx As Exception
                loResults.Result = eReportStatus.Failed
                Application.EventLog.AddError(loEx)
            Finally
                If loData IsNot Nothing Then
                    loData.Dispose()
                End If
                ' A StreamWriter's BaseStream becomes Nothing once it is closed, so this check
                ' closes only a writer that an exception left open.
                If loStream IsNot Nothing AndAlso loStream.BaseStream IsNot Nothing Then
                    loStream.Close()
                End If
            End Try
            Return loResults
        End Function

#End Region

#Region "PDF"

        ''' <summary>
        ''' Builds a PDF with a title and an Inputs section (six labelled settings), followed by the
        ''' wheel offsets and selection tables. When the analysis is analyzed, it adds a simulation
        ''' page with chart and table, plus one page per selected profile with a defective chart and
        ''' scallops table. A single grid and a single chart are reused throughout, by swapping
        ''' DataSource and calling Reset.
        ''' </summary>
        Private Shared Function ToPDF(aoAnal As ZaldaTix.Common.Analyses.PG.Analysis, asFolder As String) As ReportResults
            Dim loPdf As PDFDocument = Nothing
            Dim lsFile As String
            Dim loText As New PDFTable
            Dim loChart As New ChartEx
            Dim loResults As New ReportResults
            Try
                ' The shared grid generates columns from each data source, keeps a fixed width of
                ' 7.0, and has one fixed header row and no fixed column.
                loText.GridEx.AutoGenerateColumns = True
                loText.GridEx.SetWidth(7.0!)
                loText.GridEx.AutoResize = False
                loText.GridEx.Rows.Fixed = 1
                loText.GridEx.Cols.Fixed = 0
                loPdf = New PDFDocument(0.5!)

                loPdf.AddPage()
                loPdf.Title = Lang.ReportTitle

                loPdf.AddParagraph(Lang.Analysis & ": " & Lang.AnalysisProfilograph, eStyle.eStyle1, True)
                loPdf.MoveDown()

                ' Add setups:
                loPdf.AddParagraph(Lang.Inputs, eStyle.eStyle2, True)
                loPdf.MoveDown()
                ' Each input line is the label followed by the abbreviated unit and then the
                ' value. For example, the label, then the unit abbreviation, then ": " and the
                ' BlankingBand value.
                loPdf.AddParagraph(Lang.BlankingBand & aoAnal.BlankingBand.Unit.ToString(eUnitFormat.eAbbreviated) & ": " & aoAnal.BlankingBand.ToString, eStyle.eStyle5)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.MinimumScallopWidth & aoAnal.MinScallopWidth.Unit.ToString(eUnitFormat.eAbbreviated) & ": " & aoAnal.MinScallopWidth.ToString, eStyle.eStyle5)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.MinimumScallopHeight & aoAnal.MinScallopHeight.Unit.ToString(eUnitFormat.eAbbreviated) & ": " & aoAnal.MinScallopHeight.ToString, eStyle.eStyle5)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.ScallopRoundingIncrement & aoAnal.ScallopRoundingIncrement.Unit.ToString(eUnitFormat.eAbbreviated) & ": " & aoAnal.ScallopRoundingIncrement.ToString, eStyle.eStyle5)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.SegmentLength & aoAnal.SegmentLength.Unit.ToString(eUnitFormat.eAbbreviated) & ": " & aoAnal.SegmentLength.ToString, eStyle.eStyle5)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.RoundedProfileIndex & ": " & aoAnal.UseRoundedPI.ToString, eStyle.eStyle5)
                loPdf.MoveDown()

                ' Add results:
                loPdf.AddParagraph(Lang.WheelOffsets, eStyle.eStyle2, True)
                With loText.GridEx
                    ' Redraw is suspended while the data source and alignments change, and resumed
                    ' after autosizing, before the grid is rendered into the PDF.
                    .SuspendRedraw()
                    .DataSource = Tables.CreateWheelOffsetsTable(aoAnal)
                    ' Both data and header cells are aligned: the first column to the left and the
                    ' second to the right.
                    .Cols(0).TextAlign = TextAlignEnum.LeftTop
                    .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                    .Cols(1).TextAlign = TextAlignEnum.RightTop
                    .Cols(1).TextAlignFixed = TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loPdf.MoveDown()
                loPdf.AddTable(loText.GridEx)
                loPdf.MoveDown()
                loPdf.AddParagraph(Lang.Selections, eStyle.eStyle2, True)
                With loText.GridEx
                    .SuspendRedraw()
                    .DataSource = Tables.CreateSelectionTable(aoAnal)
                    .Cols(0).TextAlign = TextAlignEnum.LeftTop
                    .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                    ' Only the last column is right-aligned here, and only its data cells; the
                    ' other columns keep their default alignment.
                    .Cols(.LastCol).TextAlign = TextAlignEnum.RightTop
                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With
                loPdf.MoveDown()
                loPdf.AddTable(loText.GridEx)

                ' The simulation and scallop pages are added only for an analyzed analysis;
                ' otherwise the PDF holds just the title, inputs and tables.
                If aoAnal.Analyzed Then
                    loPdf.AddPage()
                    loPdf.AddParagraph(Lang.Simulation & " " & Lang.Results, eStyle.eStyle2, True)

                    ' Add chart:
                    loChart.Reset()
                    ' The chart is reset and sized before each drawing, because the same ChartEx
                    ' instance is used for the overall chart and every profile chart.
                    loChart.SetSize(7.25!, 6.0!)
                    ZaldaTix.Win.Analyses.PG.Charts.DrawChart(loChart, True)
                    loPdf.MoveDown()
                    ' Shifts the position by 12 after MoveDown, leaving a gap before the image.
                    loPdf.Move(0.0!, 12.0!)
                    loPdf.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    With loText.GridEx
                        .SuspendRedraw()
                        .DataSource = Tables.CreateSimulationResultsTable(aoAnal, My.Resources.NumFormat)
                        .UpdateColumnFormats()
                        ' In the simulation table every column is right-aligned, starting at
                        ' column 0; the scallops table below starts at column 1, so its first
                        ' column keeps the default alignment.
                        For l As Integer = 0 To .LastCol
                            .Cols(l).TextAlign = TextAlignEnum.RightTop
                        Next
                        .AutoSizeCols()
                        .ResumeRedraw()
                        ' The simulation table starts on a fresh page, after the chart page.
                        loPdf.AddPage()
                        loPdf.AddTable(loText.GridEx)
                        For Each loProfile As SelectedProfile In aoAnal.SelectedProfiles
                            ' Add scallops:
                            loPdf.AddPage()

                            loPdf.AddParagraph(Lang.Scallops & ": " & loProfile.Expand(aoAnal.FilesReadOnly).Title, eStyle.eStyle3, True)
                            .SuspendRedraw()
                            ' The grid is loaded with this profile's scallops before the chart is
                            ' drawn, but it is added to the PDF only after the chart image.
                            .DataSource = Tables.CreateScallopsResultsTable(aoAnal, loProfile.Key, ScallopViewType.eScallopViewType.All, My.Resources.NumFormat)
                            .UpdateColumnFormats()
                            For l As Integer = 1 To .LastCol
                                .Cols(l).TextAlign = TextAlignEnum.RightTop
                            Next
                            .AutoSizeCols()
                            .ResumeRedraw()
                            loChart.Reset()
                            loChart.SetSize(7.25!, 6.0!)
                            ZaldaTix.Win.Analyses.PG.Charts.DrawDefectiveChart(loChart, loProfile, True)
                            loPdf.MoveDown()
                            loPdf.Move(0.0!, 12.0!)
                            loPdf.AddImage(loChart.GetImage(ImageFormat.Png), True)
                            loPdf.MoveDown()
                            loPdf.Move(0.0!, 12.0!)
                            loPdf.AddTable(loText.GridEx)
                        Next
                    End With
                End If
                ' Add headers and footers:
                loPdf.AddHeader(Application.Project.Title, StringAlignment.Far)
                loPdf.AddFooter(My.Resources.ZaldaTix & " " & Application.ProductVersion(False), StringAlignment.Near)
                ' The generation timestamp uses the DateFormat resource with the current culture.
                loPdf.AddFooter(DateTime.Now.ToString(My.Resources.DateFormat, CultureInfo.CurrentCulture), StringAlignment.Far)
                loPdf.AddFooters()

                ' The file name is created only after the whole document is built, so a failure
                ' while building leaves no PDF saved and none listed.
                lsFile = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PG, Lang.Results, My.Resources.PDFExt)
                loPdf.Save(lsFile)
                loResults.Files.Add(lsFile)
                loResults.Result = eReportStatus.Success
            Catch loEx As Exception
                Application.EventLog.AddError(loEx)
                loResults.Result = eReportStatus.Failed
            Finally
                ' The grid, chart and document are disposed whether or not building succeeded.
                If loText IsNot Nothing Then
                    loText.Dispose()
                End If
                If loChart IsNot Nothing Then
                    loChart.Dispose()
                End If
                If loPdf IsNot Nothing Then
                    loPdf.Dispose()
                End If
            End Try
            Return loResults
        End Function

#End Region

    End Class
End Namespace

' Writes a project's PSD analysis results to disk as an Excel workbook, CSV text files or a PDF
' report. CreateReport reads the PSD analysis from the project and passes it to one of three
' shared writers, chosen by report type. Each writer gets its content from Tables or Charts and
' its file names from Utils.CreateResultFilename. Each writer returns a ReportResults holding the
' saved paths and a status. Exceptions caught inside a writer are logged to the application event
' log and become a failed status instead of reaching the caller.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PSD
Imports ZaldaTix.Reports.My.Resources
Imports ZaldaTix.Win.Analyses.PSD
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win

Namespace Analyses
    Public NotInheritable Class PSDGenerator
        Inherits ReportGenerator

        ''' <summary>
        ''' Registers the five report types this generator accepts, which are the same five that
        ''' CreateReport handles.
        ''' </summary>
        Public Sub New()
            Me.AllowedReports.Add(eReportType.SummaryPDF)
            Me.AllowedReports.Add(eReportType.SummaryXLS)
            Me.AllowedReports.Add(eReportType.SummaryTXT)

            Me.AllowedReports.Add(eReportType.DetailedXLS)
            Me.AllowedReports.Add(eReportType.DetailedTXT)
        End Sub

#Region " Public Methods "

        ''' <summary>
        ''' The Detailed and Summary variants of TXT and XLS go to the same writer, so both produce
        ''' identical output. The analysis is looked up before the type is checked.
        ''' </summary>
        Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
            Dim loAnalysis As Common.Analyses.PSD.Analysis = aoProject.Analyses(AnalysisType.eAnalysisType.PSD)

            Select Case aiType
                Case eReportType.DetailedTXT : Return ToTextFiles(loAnalysis, asFolder)
                Case eReportType.DetailedXLS : Return ToExcel(loAnalysis, asFolder)

                Case eReportType.SummaryPDF : Return ToPDF(loAnalysis, asFolder)
                Case eReportType.SummaryTXT : Return ToTextFiles(loAnalysis, asFolder)
                Case eReportType.SummaryXLS : Return ToExcel(loAnalysis, asFolder)
            End Select

            ' Any report type outside the five cases returns Nothing, not a ReportResults with a
            ' failed status.
            Return Nothing
        End Function

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' The workbook gets four worksheets, one per chart type and named by ChartType.ToString,
        ''' but only when the analysis has been analyzed. The save and the Success status happen in
        ''' either case.
        ''' </summary>
        Private Shared Function ToExcel(ByVal aoAnalysis As Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults
            Dim loResults As New ReportResults
            Dim loExcelPackage As ExcelPackage = Nothing

            Try
                loExcelPackage = New ExcelPackage

                If aoAnalysis.Analyzed Then
                    Utils.ChartTableToExcel(Tables.CreateElevationWaveNumberTable(aoAnalysis), loExcelPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.ElevationWaveNumber)))
                    Utils.ChartTableToExcel(Tables.CreateElevationWaveLengthTable(aoAnalysis), loExcelPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.ElevationWaveLength)))
                    Utils.ChartTableToExcel(Tables.CreateSlopeWaveNumberTable(aoAnalysis), loExcelPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.SlopeWaveNumber)))
                    Utils.ChartTableToExcel(Tables.CreateSlopeWaveLengthTable(aoAnalysis), loExcelPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.SlopeWaveLength)))
                End If

                ' The workbook file name uses Strings.Results as its label, so it comes from the
                ' same label and extension on every call.
                Dim lsFilename As String = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, Strings.Results, ".xlsx")
                Dim loFileInfo As New FileInfo(lsFilename)

                loExcelPackage.SaveAs(loFileInfo)

                loResults.Files.Add(lsFilename)
                loResults.Result = eReportStatus.Success
            Catch ex As Exception
                ' The row-limit case is recognised by the exact exception message text. For
                ' example, a table needing 1,048,577 rows maps to ExcelRowLimitExceeded. Any
                ' change in that wording falls through to Failed.
                If ex.Message = "A maximum of 1048576 rows is supported" Then
                    loResults.Result = eReportStatus.ExcelRowLimitExceeded
                Else
                    loResults.Result = eReportStatus.Failed
                End If

                ' Both failure statuses are logged.
                Application.EventLog.AddError(ex)
            Finally
                ' The null-conditional is needed because the package constructor may throw before
                ' loExcelPackage is assigned.
                loExcelPackage?.Dispose()
            End Try

            Return loResults
        End Function

        ''' <summary>
        ''' Writes four CSV files in a fixed order: elevation/wave number, elevation/wave length,
        ''' slope/wave number, then slope/wave length. Unlike ToExcel, the tables are built without
        ''' checking Analyzed. A path is added to Files only after its file is closed, so after a
        ''' failure Files lists only the files already completed.
        ''' </summary>
        Private Shared Function ToTextFiles(ByVal aoAnalysis As Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults
            Dim loResults As New ReportResults
            Dim loStreamWriter As StreamWriter = Nothing

            Try
                Dim lsFilename As String
                Dim loTable As ChartTable

                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, ChartType.ToString(ChartType.eChartType.ElevationWaveNumber), ".csv")
                loTable = Tables.CreateElevationWaveNumberTable(aoAnalysis)
                ' False overwrites any existing file of the same name instead of appending to it.
                loStreamWriter = New StreamWriter(lsFilename, False)
                loTable.ToTextWriter(loStreamWriter)
                ' Each writer is closed before the variable is reused; otherwise only the last
                ' writer would be reachable for cleanup in Finally.
                loStreamWriter.Close()
                loResults.Files.Add(lsFilename)

                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, ChartType.ToString(ChartType.eChartType.ElevationWaveLength), ".csv")
                loTable = Tables.CreateElevationWaveLengthTable(aoAnalysis)
                loStreamWriter = New StreamWriter(lsFilename, False)
                loTable.ToTextWriter(loStreamWriter)
                loStreamWriter.Close()
                loResults.Files.Add(lsFilename)

                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, ChartType.ToString(ChartType.eChartType.SlopeWaveNumber), ".csv")
                loTable = Tables.CreateSlopeWaveNumberTable(aoAnalysis)
                loStreamWriter = New StreamWriter(lsFilename, False)
                loTable.ToTextWriter(loStreamWriter)
                loStreamWriter.Close()
                loResults.Files.Add(lsFilename)

                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, ChartType.ToString(ChartType.eChartType.SlopeWaveLength), ".csv")
                loTable = Tables.CreateSlopeWaveLengthTable(aoAnalysis)
                loStreamWriter = New StreamWriter(lsFilename, False)
                loTable.ToTextWriter(loStreamWriter)
                loStreamWriter.Close()
                loResults.Files.Add(lsFilename)

                loResults.Result = eReportStatus.Success
            Catch ex As Exception
                loResults.Result = eReportStatus.Failed
                Application.EventLog.AddError(ex)
            Finally
                ' A StreamWriter's BaseStream becomes Nothing once it is closed, so this closes
                ' only a writer left open by an exception.
                If loStreamWriter IsNot Nothing AndAlso loStreamWriter.BaseStream IsNot Nothing Then loStreamWriter.Close()
            End Try

            Return loResults
        End Function

        ''' <summary>
        ''' Page one always carries the inputs and the selection table. A second page with four
        ''' charts is added only when Analyzed is true. The header and footers are added after all
        ''' pages exist, just before the save.
        ''' </summary>
        Private Shared Function ToPDF(ByVal aoAnalysis As Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults
            Dim loChart As New ChartEx
            Dim loResults As New ReportResults

            Dim loGrid As PDFTable = Nothing
            Dim loDocument As PDFDocument = Nothing

            Try
                loGrid = New PDFTable
                loDocument = New PDFDocument(0.5)
                loDocument.AddPage()

                loDocument.Title = Strings.ReportTitle

                loDocument.AddParagraph(Strings.Analysis + ": " + Strings.AnalysisPSD, eStyle.T2, True)
                loDocument.MoveDown()

                loDocument.AddParagraph(Strings.Inputs, eStyle.H1, True)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.PSDOctaveBands + ": " + aoAnalysis.UseOctaveBands.ToString, eStyle.H5)

                ' The octave-band setting decides which single input line follows: the bands per
                ' octave, or the constant frequency interval with its unit's long name.
                If aoAnalysis.UseOctaveBands.GetValue Then
                    loDocument.MoveDown()
                    loDocument.AddParagraph(Strings.PSDBandsPerOctave + ": " + aoAnalysis.BandsPerOctave.ToString, eStyle.H5)
                Else
                    loDocument.MoveDown()
                    ' The cast to IPropertyNumeric is what exposes Unit, which is then formatted
                    ' by its long name.
                    loDocument.AddParagraph(Strings.PSDFreqInterval + CType(aoAnalysis.ConstantFreqInterval, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.LongName) + ": " + aoAnalysis.ConstantFreqInterval.ToString, eStyle.H5)
                End If

                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.Selections, eStyle.H1, True)

                With loGrid.GridEx
                    ' Redraw stays suspended while columns, data and sizes are set, and resumes
                    ' once the grid is complete.
                    .SuspendRedraw()

                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False

                    ' One fixed header row and no fixed column, so column 0 is ordinary data
                    ' aligned left-top.
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    ' Columns are generated from the selection table because AutoGenerateColumns
                    ' is on. For that reason the auto-sizing calls come after the data source is
                    ' set.
                    .DataSource = Tables.CreateSelectionTable(aoAnalysis)

                    .AutoSizeCols()
                    .AutoSizeHeight()

                    .ResumeRedraw()
                End With

                loDocument.MoveDown()
                loDocument.AddTable(loGrid.GridEx)

                If aoAnalysis.Analyzed Then
                    loDocument.AddPage()
                    loDocument.AddParagraph(Strings.Results, eStyle.H1, True)

                    ' One chart object is reused for all four charts. Reset clears the previous
                    ' chart before each redraw. Each image is placed below the last with an extra
                    ' offset of 12. The PDF puts wave length before wave number, the reverse of
                    ' the Excel and CSV order.
                    loChart.Reset()
                    loChart.SetSize(7.25, 4.5)
                    Charts.DrawChart(loChart, ChartType.eChartType.ElevationWaveLength, True)
                    loDocument.MoveDown()
                    loDocument.Move(0, 12)
                    loDocument.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    loChart.Reset()
                    loChart.SetSize(7.25, 4.5)
                    Charts.DrawChart(loChart, ChartType.eChartType.ElevationWaveNumber, True)
                    loDocument.MoveDown()
                    loDocument.Move(0, 12)
                    loDocument.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    loChart.Reset()
                    loChart.SetSize(7.25, 4.5)
                    Charts.DrawChart(loChart, ChartType.eChartType.SlopeWaveLength, True)
                    loDocument.MoveDown()
                    loDocument.Move(0, 12)
                    loDocument.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    loChart.Reset()
                    loChart.SetSize(7.25, 4.5)
                    Charts.DrawChart(loChart, ChartType.eChartType.SlopeWaveNumber, True)
                    loDocument.MoveDown()
                    loDocument.Move(0, 12)
                    loDocument.AddImage(loChart.GetImage(ImageFormat.Png), True)
                End If

                ' The header title comes from Application.Project, not from the project passed to
                ' CreateReport.
                loDocument.AddHeader(Application.Project.Title, StringAlignment.Far)

                loDocument.AddFooter(":" + Application.ProductVersion(False), StringAlignment.Near)
                ' The timestamp uses the general "G" format of the current culture, so its layout
                ' follows the user's regional settings.
                loDocument.AddFooter(DateTime.Now.ToString("G", CultureInfo.CurrentCulture), StringAlignment.Far)
                ' Both footer entries are registered first, and AddFooters is called once
                ' afterwards.
                loDocument.AddFooters()

                Dim lsFilename As String = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.PSD, Strings.Results, ".pdf")
                loDocument.Save(lsFilename)
                loResults.Files.Add(lsFilename)

                loResults.Result = eReportStatus.Success
            Catch ex As Exception
                Application.EventLog.AddError(ex)
                loResults.Result = eReportStatus.Failed
            Finally
                ' loChart is created outside the Try and is always non-null here. The grid and the
                ' document may still be Nothing if their constructors failed.
                loGrid?.Dispose()
                loChart?.Dispose()
                loDocument?.Dispose()
            End Try

            Return loResults
        End Function

#End Region

    End Class
End Namespace

' Turns a project's power spectral density analysis into report files in a folder, returning a
' ReportResults that lists the written files and a status. CreateReport picks one of three writers
' by report type: ToExcel and ToTextFiles both take their data from the four chart tables built by
' Tables, and ToPDF lays out the inputs, a selection grid from Tables.CreateSelectionTable, and
' four drawn charts. Each writer catches its own exceptions, turns them into a status through a
' HandleException helper, and disposes what it opened in its Finally block.
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PSD
Imports ZaldaTix.Common.Workspace
Imports lStrings = ZaldaTix.Languages.Strings
Imports ZaldaTix.Reports.C
Imports LORDATIX.Reports.PDF
Imports LORDATIX.Units
Imports LORDATIX.UI.Win
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO

Namespace Analyses.PSD
Public NotInheritable Class PSDGenerator : Inherits ReportGenerator

    ''' <summary>
    ''' Registers the five report types this generator accepts; each of them is handled by the
    ''' Select Case in CreateReport.
    ''' </summary>
    Public Sub New ()
        MyBase.New()
        MyBase.AllowedReports.Add(eReportType.SummaryPDF)
        MyBase.AllowedReports.Add(eReportType.SummaryXLS)
        MyBase.AllowedReports.Add(eReportType.SummaryTXT)
        MyBase.AllowedReports.Add(eReportType.DetailedXLS)
        MyBase.AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    Overrides Function CreateReport(ByVal aoProject As Common.Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
        ' The PSD analysis is looked up by its analysis type and cast, so every writer receives
        ' the PSD-specific Analysis with its SelectedProfiles and Results.
        Dim loAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis = CType(aoProject.Analyses.Item(eAnalysisType.PowerSpectralDensity), ZaldaTix.Common.Analyses.PSD.Analysis)

        ' The data and report variants of each format give the same output, so DetailedTXT and
        ' SummaryTXT share one writer, and DetailedXLS and SummaryXLS share another.
        Select Case aiType
            Case eReportType.DetailedTXT : Return ToTextFiles(loAnalysis, asFolder)
            Case eReportType.DetailedXLS : Return ToExcel(loAnalysis, asFolder)
            Case eReportType.SummaryPDF : Return ToPDF(loAnalysis, asFolder)
            Case eReportType.SummaryTXT : Return ToTextFiles(loAnalysis, asFolder)
            Case eReportType.SummaryXLS : Return ToExcel(loAnalysis, asFolder)

        End Select

        ' Reached only for a report type outside the five cases above, so callers get Nothing
        ' rather than a ReportResults.
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one xlsx workbook with a worksheet per chart table, each sheet named after its chart
    ''' type, and adds the file to the results only after SaveAs returns.
    ''' </summary>
    Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults

        Dim lsFileName As String
        Dim loPackage As ExcelPackage = Nothing

        Dim loReportResults As New ReportResults

        Try
            loPackage = New ExcelPackage

            ' Sheets are added only when the analysis has results, since the chart tables read
            ' from aoAnalysis.Results for every selected profile.
            If aoAnalysis.Analyzed Then
                ExcelHelpers.ChartTableToExcel(Tables.CreateElevationWaveNumberTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.ElevationWaveNumber)))
                ExcelHelpers.ChartTableToExcel(Tables.CreateElevationWaveLengthTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.ElevationWaveLength)))
                ExcelHelpers.ChartTableToExcel(Tables.CreateSlopeWaveNumberTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.SlopeWaveNumber)))
                ExcelHelpers.ChartTableToExcel(Tables.CreateSlopeWaveLengthTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(ChartType.ToString(ChartType.eChartType.SlopeWaveLength)))
            End If


            ' The workbook name is built from the folder, the analysis type and the localized
            ' Results text.
            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, lStrings.Results, "xlsx")

            Dim loStream As New FileInfo(lsFileName)

            loPackage.SaveAs(loStream)

            loReportResults.Files.Add(lsFileName)
            loReportResults.Result = eReportStatus.Success

        Catch ex As Exception
            ' Excel failures go through ExcelHelpers.HandleException, not the ReportUtils handler
            ' used by the other two writers, and Files stays empty because the add comes after
            ' SaveAs.
            loReportResults.Result = ExcelHelpers.HandleException(ex)
        Finally
            ' The package is disposed whether or not saving succeeded.
            If loPackage IsNot Nothing Then
                loPackage.Dispose()
                loPackage = Nothing
            End If
        End Try

        Return loReportResults

    End Function

    ''' <summary>
    ''' Writes four text files, one per chart table, each named after its chart type; a file is
    ''' added to Files right after its writer is closed, so on an exception Files holds only the
    ''' files completed before it.
    ''' </summary>
    Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults
        Dim loWriter As StreamWriter = Nothing
        Dim lsFileName As String
        Dim loReportResults As New ReportResults

        Try

            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, Common.Analyses.PSD.ChartType.ToString(Common.Analyses.PSD.ChartType.eChartType.ElevationWaveNumber), "txt")
            Dim loChartTable As ChartTable = Tables.CreateElevationWaveNumberTable(aoAnalysis)
            ' Opening with append set to False overwrites any file of the same name.
            loWriter = New StreamWriter(lsFileName, False)
            loChartTable.ToTextWriter(loWriter)
            ' Each writer is closed before the next file is opened, so at most one writer is open
            ' at any time.
            loWriter.Close()
            loReportResults.Files.Add(lsFileName)

            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, Common.Analyses.PSD.ChartType.ToString(Common.Analyses.PSD.ChartType.eChartType.ElevationWaveLength), "txt")
            Dim loChartTable2 As ChartTable = Tables.CreateElevationWaveLengthTable(aoAnalysis)
            loWriter = New StreamWriter(lsFileName, False)
            loChartTable2.ToTextWriter(loWriter)
            loWriter.Close()
            loReportResults.Files.Add(lsFileName)

            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, Common.Analyses.PSD.ChartType.ToString(Common.Analyses.PSD.ChartType.eChartType.SlopeWaveNumber), "txt")
            Dim loChartTable3 As ChartTable = Tables.CreateSlopeWaveNumberTable(aoAnalysis)
            loWriter = New StreamWriter(lsFileName, False)
            loChartTable3.ToTextWriter(loWriter)
            loWriter.Close()
            loReportResults.Files.Add(lsFileName)

            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, Common.Analyses.PSD.ChartType.ToString(Common.Analyses.PSD.ChartType.eChartType.SlopeWaveLength), "txt")
            Dim loChartTable4 As ChartTable = Tables.CreateSlopeWaveLengthTable(aoAnalysis)
            loWriter = New StreamWriter(lsFileName, False)
            loChartTable4.ToTextWriter(loWriter)
            loWriter.Close()
            loReportResults.Files.Add(lsFileName)

            loReportResults.Result = eReportStatus.Success

        Catch ex As Exception
            loReportResults.Result = ReportUtils.HandleException(ex)
        Finally
            ' StreamWriter.BaseStream is Nothing once the writer has been closed, so this only
            ' closes a writer left open when an exception interrupted a file.
            If loWriter IsNot Nothing AndAlso loWriter.BaseStream IsNot Nothing Then loWriter.Close()
        End Try

        Return loReportResults
    End Function

    ''' <summary>
    ''' Builds a PDF with an inputs page (octave-band setting and a selection grid) and, when the
    ''' analysis has results, a page of four chart images, then adds header and footers and saves
    ''' it.
    ''' </summary>
    Private Shared Function ToPDF(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis, ByVal asFolder As String) As ReportResults
        Dim lsFileName As String = Nothing
        '----
        Dim loDocument As PdfDocument = Nothing
        Dim loTable As PdfTable = Nothing
        Dim loChart As New ChartEx

        Dim loReportResults As New ReportResults

        Try

            Dim loImageFormat As ImageFormat = ImageFormat.Png
            loTable = New PdfTable
            loDocument = New PdfDocument(0.5F)

            loDocument.AddPage()
            loDocument.Title = lStrings.ReportTitle
            'Analysis info
            loDocument.AddParagraph(lStrings.Analysis & ": " & lStrings.AnalysisPSD, eStyle.Heading1, True)

            loDocument.MoveDown()
            'Input
            loDocument.AddParagraph(lStrings.Inputs, eStyle.Heading2, True)
            loDocument.MoveDown()
            loDocument.AddParagraph(lStrings.PSDOctaveBands & ": " & aoAnalysis.UseOctaveBands.ToString(), eStyle.Normal)
            ' The input shown depends on the octave-band switch: with it on, the bands-per-octave
            ' value is printed; with it off, the constant frequency interval is printed with its
            ' unit in the label.
            If aoAnalysis.UseOctaveBands.GetValue() = True Then
                loDocument.MoveDown()
                loDocument.AddParagraph(lStrings.PSDBandsPerOctave & ": " & aoAnalysis.BandsPerOctave.ToString(), eStyle.Normal)
            Else
                loDocument.MoveDown()
                loDocument.AddParagraph(lStrings.PSDFreqInterval & aoAnalysis.ConstantFreqInterval.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.ConstantFreqInterval.ToString(), eStyle.Normal)

            End If

            loDocument.MoveDown()
            loDocument.AddParagraph(lStrings.Selections, eStyle.Heading2, True)

            ' The grid is configured between SuspendRedraw and ResumeRedraw so the data binding
            ' and sizing happen before it is drawn.
            With loTable.GridEx
                .SuspendRedraw()
                .AutoGenerateColumns = True
                .SetWidth(7.0F)
                .AutoResize = False

                ' One fixed row holds the column headers generated from the DataTable columns; no
                ' fixed columns, so the File column is an ordinary cell column.
                .Rows.Fixed = 1
                .Cols.Fixed = 0

                ' Binding happens after the fixed rows and columns are set, and the alignment and
                ' autosize calls after binding, because they act on the generated columns.
                .DataSource = Tables.CreateSelectionTable(aoAnalysis)

                .Cols(0).TextAlignFixed = TextAlignEnum.LeftTop
                .Cols(0).TextAlign = TextAlignEnum.LeftTop

                .AutoSizeCols()
                .AutoSizeHeight()

                .ResumeRedraw()
            End With

            'Input table
            loDocument.MoveDown()
            loDocument.AddTable(loTable.GridEx)

            ' The results page is added only for an analyzed project; otherwise the PDF ends after
            ' the selection grid.
            If (aoAnalysis.Analyzed) Then
                'Results
                loDocument.AddPage()
                loDocument.AddParagraph(lStrings.Results, eStyle.Heading2, True)

                ' One ChartEx is reused for all four charts, so Reset and SetSize run before each
                ' DrawChart to keep settings from the previous chart out of the next image.
                loChart.Reset()
                loChart.SetSize(7.25F, 4.5F)
                Charts.DrawChart(loChart, ChartType.eChartType.ElevationWaveLength, True)
                loDocument.MoveDown()
                loDocument.Move(0, 12)
                loDocument.AddImage(loChart.GetImage(loImageFormat), True)

                loChart.Reset()
                loChart.SetSize(7.25F, 4.5F)
                Charts.DrawChart(loChart, ChartType.eChartType.ElevationWaveNumber, True)
                loDocument.MoveDown()
                loDocument.Move(0, 12)
                loDocument.AddImage(loChart.GetImage(loImageFormat), True)

                loChart.Reset()
                loChart.SetSize(7.25F, 4.5F)
                Charts.DrawChart(loChart, ChartType.eChartType.SlopeWaveLength, True)
                loDocument.MoveDown()
                loDocument.Move(0, 12)
                loDocument.AddImage(loChart.GetImage(loImageFormat), True)

                loChart.Reset()
                loChart.SetSize(7.25F, 4.5F)
                Charts.DrawChart(loChart, ChartType.eChartType.SlopeWaveNumber, True)
                loDocument.MoveDown()
                loDocument.Move(0, 12)
                loDocument.AddImage(loChart.GetImage(loImageFormat), True)
            End If

            ' Header and footers are set after all pages are added; the footer carries the program
            ' version on the left and the current time on the right, formatted with the "f"
            ' pattern (full date, short time) of the current culture.
            loDocument.AddHeader(Workspace.Project.Title, StringAlignment.Far)
            loDocument.AddFooter("ZaldaTix " & ReportUtils.VersionText, StringAlignment.Near)
            loDocument.AddFooter(Date.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
            loDocument.AddFooters()

            lsFileName = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.PowerSpectralDensity, lStrings.Results, "pdf")
            loDocument.Save(lsFileName)
            loReportResults.Files.Add(lsFileName)
            loReportResults.Result = eReportStatus.Success

        Catch ex As Exception
            loReportResults.Result = ReportUtils.HandleException(ex)
        Finally
            ' The grid table, chart and document are each disposed here, on success or failure.
            If loTable IsNot Nothing Then loTable.Dispose()
            If loChart IsNot Nothing Then loChart.Dispose()
            If loDocument IsNot Nothing Then loDocument.Dispose()
        End Try

        Return loReportResults
    End Function

End Class
End Namespace

' Produces the summary reports for a project's PB analysis as a PDF, an Excel workbook or a text
' file in a given folder. CreateReport takes the analysis from the project and hands it to one
' writer per format. Each writer builds DataTables through CreateSelectionTable and
' CreateSummaryTable, saves one file named by Utils.CreateResultFilename, and returns a
' ReportResults holding the path and a status. Exceptions are logged to the application event log
' and become a failure status instead of propagating. Summary values are filled in only when the
' analysis has been analyzed.
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PB
Imports ZaldaTix.Reports.My.Resources
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win

Namespace Analyses
Public NotInheritable Class PBGenerator
    Inherits ReportGenerator

    ''' <summary>
    ''' Registers the three summary formats this generator accepts; the detailed report types are
    ''' not added.
    ''' </summary>
    Public Sub New()
        AllowedReports.Add(eReportType.SummaryPDF)
        AllowedReports.Add(eReportType.SummaryXLS)
        AllowedReports.Add(eReportType.SummaryTXT)
    End Sub

    ''' <summary>
    ''' DirectCast throws if the project's PB entry is not an Analysis. Any type outside the three
    ''' summary cases reaches the final Return Nothing, so callers must allow a null result.
    ''' </summary>
    Public Overrides Function CreateReport(aoProject As Project, aiType As eReportType, asFolder As String) As ReportResults
        Dim loAnalysis As Analysis = DirectCast(aoProject.Analyses(AnalysisType.eAnalysisType.PB), Analysis)

        Select Case aiType
            Case eReportType.SummaryPDF
                Return ToPDF(loAnalysis, asFolder)
            Case eReportType.SummaryXLS
                Return ToExcel(loAnalysis, asFolder)
            Case eReportType.SummaryTXT
                Return ToTextFiles(loAnalysis, asFolder)
            Case eReportType.DetailedXLS
            Case eReportType.DetailedTXT
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one row per selected profile with file name, reference flag and sample interval. The
    ''' interval header is SampleInterval joined to the abbreviated unit name.
    ''' </summary>
    Private Shared Function CreateSelectionTable(aoAnalysis As Analysis) As DataTable
        Dim loNewRow As DataRow

        Dim loTable As New DataTable
        loTable.Locale = Globalization.CultureInfo.CurrentCulture
        loTable.Columns.Add(Strings.File, GetType(String))
        loTable.Columns.Add(Strings.Basis, GetType(String))

        ' The metric setting is read here for the header and again for each row, so the unit in
        ' the header matches the unit used to format every value.
        If Application.Project.UsingMetric.GetValue Then
            loTable.Columns.Add(Strings.SampleInterval & LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Meters).ToString(LORDATIX.eUnitFormat.Abbreviated), GetType(String))
        Else
            loTable.Columns.Add(Strings.SampleInterval & LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Inches).ToString(LORDATIX.eUnitFormat.Abbreviated), GetType(String))
        End If

        For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
            ' Expand resolves the selection against the analysis's read-only file list to reach
            ' the file whose name and interval are reported.
            Dim loEx As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
            loNewRow = loTable.Rows.Add()
            loNewRow(0) = loEx.File.Name
            ' The Basis column holds the Boolean IsReference as text.
            loNewRow(1) = loSelection.IsReference.ToString
            If Application.Project.UsingMetric.GetValue Then
                loNewRow(2) = loEx.File.SampleInterval.ToString(LORDATIX.eUnit.Meters)
            Else
                loNewRow(2) = loEx.File.SampleInterval.ToString(LORDATIX.eUnit.Inches)
            End If
        Next

        Return loTable
    End Function

    ''' <summary>
    ''' The four label rows are always created, so an unanalyzed analysis still yields a table of
    ''' labels with blank values. Values are written by fixed row index 0 to 3, so adding or
    ''' reordering a label row means changing these indexes too.
    ''' </summary>
    Public Shared Function CreateSummaryTable(aoAnalysis As Analysis) As DataTable
        Dim loTable As New DataTable
        loTable.Locale = Globalization.CultureInfo.CurrentCulture

        loTable.Columns.Add(Strings.Result, GetType(String))
        loTable.Columns.Add(Strings.Value, GetType(String))

        loTable.Rows.Add()(0) = Strings.Bias
        loTable.Rows.Add()(0) = Strings.Precision
        loTable.Rows.Add()(0) = Strings.BiasClassification
        loTable.Rows.Add()(0) = Strings.PrecisionClassification

        If aoAnalysis.Analyzed Then
            ' "F1" keeps one decimal in the current culture, so a bias of 0.256 becomes "0.3", or
            ' "0,3" in a culture that uses a decimal comma.
            loTable.Rows(0)(1) = aoAnalysis.Results.Bias.GetValue.ToString("F1", Globalization.CultureInfo.CurrentCulture)
            loTable.Rows(1)(1) = aoAnalysis.Results.Precision.GetValue.ToString("F1", Globalization.CultureInfo.CurrentCulture)
            loTable.Rows(2)(1) = aoAnalysis.Results.BiasClassification.ToString
            loTable.Rows(3)(1) = aoAnalysis.Results.PrecisionClassification.ToString

        End If

        Return loTable
    End Function

    ''' <summary>
    ''' The Results worksheet is added only when the analysis is analyzed, but the package is saved
    ''' either way.
    ''' </summary>
    Private Shared Function ToExcel(aoAnalysis As Analysis, asFolder As String) As ReportResults
        Dim loExcel As New ExcelPackage
        Dim loWorkSheet As ExcelWorksheet
        Dim loTable As DataTable = Nothing
        Dim lsFilename As String
        Dim loSaveFile As System.IO.FileInfo

        Dim loResults As New ReportResults

        Try
            If aoAnalysis.Analyzed Then
                loWorkSheet = loExcel.Workbook.Worksheets.Add(Strings.Results)
                loTable = CreateSummaryTable(aoAnalysis)
                SaveDataTableToExcel(loTable, loWorkSheet)

            End If

            lsFilename = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PB, Strings.Results, ".xlsx")

            loSaveFile = New System.IO.FileInfo(lsFilename)
            loExcel.SaveAs(loSaveFile)

            loResults.Files.Add(lsFilename)
            loResults.Result = eReportStatus.Success
        Catch ex As Exception
            Application.EventLog.AddError(ex)
            ' Only an exception whose message is exactly "Row limit exceeded" maps to
            ' ExcelRowLimitExceeded; every other error maps to Failed.
            If ex.Message = "Row limit exceeded" Then loResults.Result = eReportStatus.ExcelRowLimitExceeded Else loResults.Result = eReportStatus.Failed
        Finally
            ' Runs on success and failure alike, so the summary table and the package are released
            ' even when saving throws.
            If loTable IsNot Nothing Then loTable.Dispose()
            If loExcel IsNot Nothing Then loExcel.Dispose()
        End Try

        Return loResults
    End Function

    ''' <summary>
    ''' Writes the summary table whether or not the analysis is analyzed; before analysis it holds
    ''' only the labels.
    ''' </summary>
    Private Shared Function ToTextFiles(aoAnalysis As Analysis, asFolder As String) As ReportResults
        Dim loWriter As System.IO.StreamWriter = Nothing
        Dim lsFilename As String

        Dim loResults As New ReportResults

        Try
            lsFilename = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PB, Strings.Results, ".txt")
            ' Passing False overwrites any existing file of the same name instead of appending to
            ' it.
            loWriter = New System.IO.StreamWriter(lsFilename, False)

            SaveDataTableToStream(CreateSummaryTable(aoAnalysis), loWriter)

            loResults.Files.Add(lsFilename)
            loResults.Result = eReportStatus.Success
        Catch ex As Exception
            loResults.Result = eReportStatus.Failed
            Application.EventLog.AddError(ex)
        Finally
            ' The BaseStream check skips Close when the writer no longer holds its stream.
            If loWriter IsNot Nothing AndAlso loWriter.BaseStream IsNot Nothing Then loWriter.Close()
        End Try

        Return loResults

    End Function

    ''' <summary>
    ''' A single PDFTable serves both grids: the selection grid always, and the summary grid only
    ''' after analysis, with Reset called between them. Header and footers are added after all
    ''' content, and the file is saved last.
    ''' </summary>
    Private Shared Function ToPDF(aoAnalysis As Analysis, asFolder As String) As ReportResults
        Dim loPDF As PDFDocument = Nothing
        Dim loTable As PDFTable = Nothing
        Dim lsFilename As String
        Dim loResults As New ReportResults

        Try
            loTable = New PDFTable
            loPDF = New PDFDocument(0.5F)
            loPDF.AddPage()

            loPDF.Title = Strings.ReportTitle
            loPDF.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisPB, eStyle.Title, True)

            loPDF.MoveDown()

            loPDF.AddParagraph(Strings.Selections, eStyle.SectionTitle, True)

            ' Redraw stays suspended while the layout is set up. AutoGenerateColumns builds
            ' columns from the DataTable, and one fixed row keeps its column names as the header.
            With loTable.GridEx
                .SuspendRedraw()
                .AutoGenerateColumns = True
                .SetWidth(7)
                .AutoResize = False
                .Rows.Fixed = 1
                .Cols.Fixed = 0
                .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                .DataSource = CreateSelectionTable(aoAnalysis)

                ' Set after DataSource because columns exist only once the table is bound; the
                ' last column is the sample interval, which is right-aligned.
                .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                .AutoSizeCols()
                .AutoSizeHeight()

                .ResumeRedraw()
            End With

            loPDF.MoveDown()
            loPDF.AddTable(loTable.GridEx)

            If aoAnalysis.Analyzed Then
                loPDF.MoveDown()

                ' The selection grid has already been added to the PDF, so the grid can be cleared
                ' and rebound to the summary table.
                loTable.Reset()

                With loTable.GridEx
                    .SuspendRedraw()
                    .AutoGenerateColumns = True
                    .SetWidth(3)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    .DataSource = CreateSummaryTable(aoAnalysis)

                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With

                loPDF.Move(0, 12)
                loPDF.AddTable(loTable.GridEx)
            End If

            loPDF.AddHeader(Application.Project.Title, StringAlignment.Far)
            loPDF.AddFooter(Strings.VersionTitle & Application.ProductVersion(False), StringAlignment.Near)
            ' Stamps the generation time as month/day/year, then "@", then hour:minute with AM/PM.
            loPDF.AddFooter(Date.Now.ToString("M/d/yyyy @ h:mmtt", Globalization.CultureInfo.CurrentCulture), StringAlignment.Far)
            ' Called after both footer texts are registered so that both appear.
            loPDF.AddFooters()

            lsFilename = Utils.CreateResultFilename(asFolder, AnalysisType.eAnalysisType.PB, Strings.Results, ".pdf")
            loPDF.Save(lsFilename)

            loResults.Files.Add(lsFilename)
            loResults.Result = eReportStatus.Success
        Catch ex As Exception
            Application.EventLog.AddError(ex)
            loResults.Result = eReportStatus.Failed
        Finally
            ' The grid wrapper and document are released whether the save succeeded or failed.
            If loTable IsNot Nothing Then loTable.Dispose()
            If loPDF IsNot Nothing Then loPDF.Dispose()
        End Try

        Return loResults
    End Function

End Class
End Namespace

' Produces the report files for a project's APS analysis in Excel, plain-text and PDF form.
' CreateReport looks up the APS analysis and sends each allowed report type to one of three shared
' writers, with a flag choosing summary or detailed output. Each writer builds tables from
' Common.Analyses.APS.Tables, saves them as files in the given folder, and lists each saved path
' in a ReportResults. Result is set to Success once all writing finishes; otherwise the exception
' is logged and a failure status is set. Tables, packages, writers and documents are released both
' inline and again in Finally blocks.
Imports OfficeOpenXml

Imports ZaldaTix.Common
Imports LORDATIX
Imports LORDATIX.Reports

Namespace Analyses
Public NotInheritable Class APSGenerator
    Inherits ReportGenerator

    ''' <summary>
    ''' Registers the five report types that CreateReport can serve; each one matches a branch of
    ''' the Select Case below.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.AllowedReports.Add(eReportType.SummaryPDF)
        Me.AllowedReports.Add(eReportType.SummaryXLS)
        Me.AllowedReports.Add(eReportType.SummaryTXT)
        Me.AllowedReports.Add(eReportType.DetailedXLS)
        Me.AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    Public Overrides Function CreateReport(aoProject As Project, aiType As Reports.eReportType, asFolder As String) As Reports.ReportResults
        Dim loResults As Reports.ReportResults
        ' The APS analysis is fetched from the project by its analysis-type key and handed
        ' unchanged to every writer.
        Dim loAnalysis As Common.Analyses.APS.Analysis = aoProject.Analyses(Common.AnalysisType.eAnalysisType.APS)

        ' A type outside the five listed cases matches no branch, so loResults is still Nothing
        ' when it is returned.
        Select Case aiType
            Case eReportType.DetailedTXT
                loResults = ToTextFiles(loAnalysis, asFolder, True)

            Case eReportType.DetailedXLS
                loResults = ToExcel(loAnalysis, asFolder, True)

            Case eReportType.SummaryPDF
                loResults = ToPDF(loAnalysis, asFolder)

            Case eReportType.SummaryTXT
                loResults = ToTextFiles(loAnalysis, asFolder, False)

            Case eReportType.SummaryXLS
                loResults = ToExcel(loAnalysis, asFolder, False)
        End Select

        Return loResults
    End Function

    ''' <summary>
    ''' Writes one summary workbook, plus one workbook per selected non-reference profile when
    ''' abDetailed is True. Nothing is written unless the analysis has been analyzed, yet Result
    ''' still becomes Success, with an empty Files list.
    ''' </summary>
    Private Shared Function ToExcel(aoAnalysis As Common.Analyses.APS.Analysis, asFolder As String, abDetailed As Boolean) As Reports.ReportResults
        Dim loReportResults As New Reports.ReportResults
        Dim loSummaryTable As Data.DataTable = Nothing
        Dim loPackage As ExcelPackage = Nothing

        Try
            If aoAnalysis.Analyzed Then
                loSummaryTable = Common.Analyses.APS.Tables.CreateSummaryTable(aoAnalysis, " ")
                ' The summary table's last column is dropped from the export; ToPDF hides the same
                ' column instead of removing it.
                loSummaryTable.Columns.RemoveAt(loSummaryTable.Columns.Count - 1)

                For Each loColumn As Data.DataColumn In loSummaryTable.Columns
                    ' Captions may hold CRLF line breaks, which become spaces here so each header
                    ' fits on a single line in the output.
                    loColumn.Caption = loColumn.Caption.Replace(ControlChars.CrLf, " ")
                Next

                Dim loWorksheet As OfficeOpenXml.ExcelWorksheet
                Dim lsFilename As String
                Dim loFile As IO.FileInfo

                loPackage = New OfficeOpenXml.ExcelPackage
                loWorksheet = loPackage.Workbook.Worksheets.Add(Languages.My.Resources.Strings.Summary)
                Call Utils.SaveDataTableToExcel(loSummaryTable, loWorksheet)

                'save summary table
                lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, Languages.My.Resources.Strings.Summary, "xlsx")
                loFile = New IO.FileInfo(lsFilename)
                loPackage.SaveAs(loFile)
                ' The summary package and table are released right after saving, before any
                ' per-profile workbooks are built.
                loPackage.Dispose()
                loSummaryTable.Dispose()

                ' A path is listed only after SaveAs has returned, so a failed save never appears
                ' in Files.
                loReportResults.Files.Add(lsFilename)

                'detailed gridviews
                If abDetailed Then

                    ' The three chart tables are created from aoAnalysis alone; the profile only
                    ' determines the file name through CreateResultFilename.
                    For Each loProfile In aoAnalysis.SelectedProfiles
                        If Not loProfile.IsReference.GetValue() Then
                            loPackage = New OfficeOpenXml.ExcelPackage

                            ' Each chart table goes onto its own new worksheet, named after its
                            ' chart type, giving three sheets per workbook.
                            Utils.ChartTableToExcel(Common.Analyses.APS.Tables.CreateCorrelationTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(Common.Analyses.APS.ChartType.ToString(Common.Analyses.APS.ChartType.eChartType.Correlation)))
                            Utils.ChartTableToExcel(Common.Analyses.APS.Tables.CreateElevationTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(Common.Analyses.APS.ChartType.ToString(Common.Analyses.APS.ChartType.eChartType.Elevation)))
                            Utils.ChartTableToExcel(Common.Analyses.APS.Tables.CreateSlopeTable(aoAnalysis), loPackage.Workbook.Worksheets.Add(Common.Analyses.APS.ChartType.ToString(Common.Analyses.APS.ChartType.eChartType.Slope)))

                            'save slope/elevation/correlation results
                            lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, loProfile, True, "xlsx")
                            loFile = New IO.FileInfo(lsFilename)
                            loPackage.SaveAs(loFile)
                            loPackage.Dispose()

                            loReportResults.Files.Add(lsFilename)
                        End If
                    Next
                End If
            End If

            loReportResults.Result = eReportStatus.Success

        Catch ex As Exception
            ' Excel sheets hold at most 1,048,576 rows. The exception text is compared exactly, so
            ' any other wording of this error is reported as Failed instead.
            If ex.Message = "Worksheet has more than 1048576 rows" Then
                loReportResults.Result = eReportStatus.ExcelRowLimitExceeded
            Else
                loReportResults.Result = eReportStatus.Failed
            End If

            ' The exception is logged whichever status was chosen above.
            Common.Application.EventLog.AddError(ex)

        Finally
            ' The Finally block covers exceptions thrown after a table or package was created but
            ' before its inline release.
            If Not loSummaryTable Is Nothing Then
                loSummaryTable.Dispose()
            End If

            If Not loPackage Is Nothing Then
                loPackage.Dispose()
            End If

        End Try

        Return loReportResults
    End Function

    ''' <summary>
    ''' Writes the summary text file, plus three text files per non-reference profile when detailed.
    ''' Unlike ToExcel, the summary is written even when the analysis has not been analyzed.
    ''' </summary>
    Private Shared Function ToTextFiles(ByVal aoAnalysis As Common.Analyses.APS.Analysis, ByVal asFolder As String, ByVal abDetailed As Boolean) As Reports.ReportResults
        Dim loReportResults As New Reports.ReportResults
        Dim loSummaryTable As Data.DataTable = Nothing
        Dim loWriter As IO.StreamWriter = Nothing
        Dim lsFilename As String

        Try
            'summary text file
            lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, Languages.My.Resources.Strings.Summary, "txt")
            ' Append is False, so an existing file at this path is overwritten.
            loWriter = New IO.StreamWriter(lsFilename, False)
            loSummaryTable = Common.Analyses.APS.Tables.CreateSummaryTable(aoAnalysis, " ")
            ' The same last column is removed and captions flattened as in ToExcel, so both
            ' formats export matching summary columns.
            loSummaryTable.Columns.RemoveAt(loSummaryTable.Columns.Count - 1)

            For Each loColumn As Data.DataColumn In loSummaryTable.Columns
                loColumn.Caption = loColumn.Caption.Replace(ControlChars.CrLf, " ")
            Next
            Call Utils.SaveDataTableToStream(loSummaryTable, loWriter)

            ' The writer is closed before the variable is reused for the next file, so only one
            ' file is open at a time.
            loWriter.Close()
            loSummaryTable.Dispose()

            loReportResults.Files.Add(lsFilename)

            ' Three separate passes group the files by kind: all correlation files first, then
            ' elevation, then slope. With two non-reference profiles, a detailed run lists 1 + 3 ×
            ' 2 = 7 files.
            If abDetailed Then
                For Each loProfile In aoAnalysis.SelectedProfiles
                    If Not loProfile.IsReference.GetValue() Then
                        ' The extra caption argument (correlation, elevation or slope) keeps the
                        ' three files for one profile from sharing a name.
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, loProfile, True, Languages.My.Resources.Strings.Correlation, "txt")
                        loWriter = New IO.StreamWriter(lsFilename, False)
                        Common.Analyses.APS.Tables.CreateCorrelationTable(aoAnalysis).ToTextWriter(loWriter)
                        loWriter.Close()

                        loReportResults.Files.Add(lsFilename)
                    End If
                Next

                For Each loProfile In aoAnalysis.SelectedProfiles
                    If Not loProfile.IsReference.GetValue() Then
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, loProfile, True, Languages.My.Resources.Strings.Elevation, "txt")
                        loWriter = New IO.StreamWriter(lsFilename, False)
                        Common.Analyses.APS.Tables.CreateElevationTable(aoAnalysis).ToTextWriter(loWriter)
                        loWriter.Close()

                        loReportResults.Files.Add(lsFilename)
                    End If
                Next

                For Each loProfile In aoAnalysis.SelectedProfiles
                    If Not loProfile.IsReference.GetValue() Then
                        lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, loProfile, True, Languages.My.Resources.Strings.Slope, "txt")
                        loWriter = New IO.StreamWriter(lsFilename, False)
                        Common.Analyses.APS.Tables.CreateSlopeTable(aoAnalysis).ToTextWriter(loWriter)
                        loWriter.Close()

                        loReportResults.Files.Add(lsFilename)
                    End If
                Next
            End If

            loReportResults.Result = eReportStatus.Success

        Catch ex As Exception

            loReportResults.Result = eReportStatus.Failed
            Common.Application.EventLog.AddError(ex)

        Finally
            If Not loSummaryTable Is Nothing Then
                loSummaryTable.Dispose()
            End If

            ' A closed StreamWriter reports Nothing for BaseStream. This check therefore skips
            ' writers already closed on the normal path and closes only one left open by an
            ' exception.
            If Not loWriter Is Nothing Then
                If Not loWriter.BaseStream Is Nothing Then
                    loWriter.Close()
                End If
            End If
        End Try

        Return loReportResults
    End Function

    ''' <summary>
    ''' Builds one PDF with an Inputs section and a Selections table, adding a Results table only
    ''' when the analysis has been analyzed. A single PDFTable grid is set up, bound and added to
    ''' the document for each table in turn.
    ''' </summary>
    Public Shared Function ToPDF(aoAnalysis As Common.Analyses.APS.Analysis, asFolder As String) As Reports.ReportResults
        Dim loResults As New Reports.ReportResults
        Dim loPDFTable As PDF.PDFTable = Nothing
        Dim loSummaryTable As Data.DataTable = Nothing
        Dim loDocument As PDF.PDFDocument = Nothing
        Dim lsFilename As String

        Try
            loPDFTable = New PDF.PDFTable
            loDocument = New PDF.PDFDocument(0.5F)

            ' A page must exist before any paragraph or table is placed, so AddPage comes first.
            loDocument.AddPage()
            loDocument.Title = Languages.My.Resources.Strings.ReportTitle
            loDocument.AddParagraph(Languages.My.Resources.Strings.Analysis & " - " & Languages.My.Resources.Strings.AnalysisAPS, PDF.eStyle.Heading1, True)
            loDocument.MoveDown()

            loDocument.AddParagraph(Languages.My.Resources.Strings.Inputs, PDF.eStyle.Heading2, True)
            loDocument.MoveDown()

            ' The offset line shows the label, the unit's text form, then the offset value.
            loDocument.AddParagraph(Languages.My.Resources.Strings.MaximumOffset & aoAnalysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.Text) & " - " & aoAnalysis.MaximumOffset.ToString, PDF.eStyle.Body)
            loDocument.MoveDown()

            loDocument.AddParagraph(Languages.My.Resources.Strings.ProfileLocation & " - " & aoAnalysis.ProfileLocation.ToString, PDF.eStyle.Body)
            loDocument.MoveDown()

            loDocument.AddParagraph(Languages.My.Resources.Strings.BasisFilter & " - " & aoAnalysis.BasisFilter.ToString, PDF.eStyle.Body)
            loDocument.MoveDown()

            loDocument.AddParagraph(Languages.My.Resources.Strings.ComparisonFilter & " - " & aoAnalysis.CompFilter.ToString, PDF.eStyle.Body)
            loDocument.MoveDown()

            loDocument.AddParagraph(Languages.My.Resources.Strings.Selections, PDF.eStyle.Heading2, True)

            With loPDFTable.GridEx
                ' SuspendRedraw and ResumeRedraw enclose all grid setup so the grid is not redrawn
                ' after every property change.
                .SuspendRedraw()
                .AutoGenerateColumns = True
                .SetWidth(7)
                .AutoResize = False
                ' One fixed row holds the column headers, and no fixed column is used for row
                ' headers.
                .Rows.Fixed = 1
                .Cols.Fixed = 0

                .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                .DataSource = Common.Analyses.APS.Tables.CreateSelectionTable(aoAnalysis)

                ' LastCol is only known once the selection table is bound, so the last column's
                ' alignment is set after DataSource.
                .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                ' Columns and row heights are sized to content after binding and before the grid
                ' is copied into the document.
                .AutoSizeCols()
                .AutoSizeHeight()

                .ResumeRedraw()
            End With

            loDocument.MoveDown()
            loDocument.AddTable(loPDFTable.GridEx)

            If aoAnalysis.Analyzed Then
                loDocument.MoveDown()
                loDocument.AddParagraph(Languages.My.Resources.Strings.Results, PDF.eStyle.Heading2, True)
                loSummaryTable = Common.Analyses.APS.Tables.CreateSummaryTable(aoAnalysis, " ")

                With loPDFTable.GridEx
                    .SuspendRedraw()
                    ' Reset clears the selection grid, which has already been added to the
                    ' document, before the summary table is bound to the same grid.
                    loPDFTable.Reset()
                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0
                    .DataSource = loSummaryTable
                    ' Column formats are refreshed after the new data source is bound and before
                    ' columns are sized.
                    .UpdateColumnFormats()

                    ' The last summary column is hidden here, matching the column removed in the
                    ' Excel and text exports.
                    .Cols(.LastCol).Visible = False

                    .AutoSizeCols()
                    .AutoSizeHeight()
                    .ResumeRedraw()
                End With

                loDocument.MoveDown()
                loDocument.AddTable(loPDFTable.GridEx)
            End If

            ' The project title is right-aligned in the header; the footers show the product
            ' version on the left and the generation time on the right.
            loDocument.AddHeader(Common.Application.Project.Title, Drawing.StringAlignment.Far)

            loDocument.AddFooter("Generated by: " & Common.Application.ProductVersion(False), Drawing.StringAlignment.Near)
            ' The timestamp uses the fixed pattern yyyy-MM-dd HH:mm regardless of the current
            ' culture's own date format.
            loDocument.AddFooter(DateTime.Now.ToString("yyyy-MM-dd HH:mm", System.Globalization.CultureInfo.CurrentCulture), Drawing.StringAlignment.Far)
            ' AddFooters is called only after both footer entries have been registered.
            loDocument.AddFooters()

            lsFilename = Utils.CreateResultFilename(asFolder, Common.AnalysisType.eAnalysisType.APS, Languages.My.Resources.Strings.Results, "pdf")
            ' The file is listed only after Save returns, so a failed save leaves Files empty.
            loDocument.Save(lsFilename)
            loResults.Files.Add(lsFilename)

            loResults.Result = eReportStatus.Success

        Catch ex As Exception
            Common.Application.EventLog.AddError(ex)

            loResults.Result = eReportStatus.Failed

        Finally

            ' All three objects are disposed here whether the PDF was saved or an exception was
            ' logged.
            If Not loSummaryTable Is Nothing Then
                loSummaryTable.Dispose()
            End If

            If Not loPDFTable Is Nothing Then
                loPDFTable.Dispose()
            End If

            If Not loDocument Is Nothing Then
                loDocument.Dispose()
            End If

        End Try

        Return loResults
    End Function
End Class
End Namespace

' Turns a project's profilograph analysis into report files: a PDF summary, an Excel workbook and
' plain text files, with a detailed form for the last two. The constructor registers the report
' types the base generator accepts. CreateReport looks up the analysis and dispatches to one
' private shared writer per format, passing a detailed flag where the format has one. Each writer
' builds content from the shared Tables and Charts builders, names files through
' CreateResultFilename and collects written paths in a ReportResults. Exceptions become a status
' through a HandleException call instead of escaping, and disposables are released in Finally
' blocks.
Imports LORDATIX
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports LORDATIX.Units
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports.ExcelExtension
Imports System.IO
Imports System.Globalization

Namespace Analyses.PG

    ''' <summary>
    ''' Sealed generator with no fields of its own; every writer is shared and works only from the
    ''' analysis and folder it is handed.
    ''' </summary>
    Public NotInheritable Class PGGenerator

        Inherits ReportGenerator

        Public Sub New()

            ' Five types are registered and there is no detailed PDF, so only the Excel and text
            ' outputs honour a detailed flag.
            MyBase.AllowedReports.Add(eReportType.SummaryPDF)
            MyBase.AllowedReports.Add(eReportType.SummaryXLS)
            MyBase.AllowedReports.Add(eReportType.SummaryTXT)
            MyBase.AllowedReports.Add(eReportType.DetailedXLS)
            MyBase.AllowedReports.Add(eReportType.DetailedTXT)

        End Sub

        Public Overrides Function CreateReport(aoProject As Project, aiType As eReportType, asFolder As String) As ReportResults

            ' The profilograph entry of the project's Analyses is assigned to the PG Analysis type
            ' before dispatch.
            Dim loAnalysis As ZaldaTix.Common.Analyses.PG.Analysis = aoProject.Analyses(eAnalysisType.Profilograph)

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

                Case Else
                    ' Any type outside the five handled cases yields Nothing rather than a
                    ' ReportResults, so callers have to test for Nothing.
                    Return Nothing

            End Select

        End Function

        ''' <summary>
        ''' Writes one .xlsx workbook holding a simulation sheet, a response chart sheet in detailed
        ''' mode, and one Scallops sheet that receives a table for every selected profile.
        ''' </summary>
        Private Shared Function ToExcel(aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis,
                                        asFolder As String,
                                        abDetailed As Boolean) As ReportResults
            Dim lsFilename As String = Nothing
            Dim loTable As DataTable = Nothing
            Dim loSheet As OfficeOpenXml.ExcelWorksheet

            Dim loPackage As OfficeOpenXml.ExcelPackage = Nothing
            Dim loReturnValue As New ReportResults

            Try

                ' When the analysis has not been run, no workbook is written, yet the result still
                ' ends as Success with an empty Files list.
                If aoAnalysis.Analyzed Then

                    lsFilename = CreateResultFilename(asFolder, eAnalysisType.Profilograph, Strings.Results, "xlsx")

                    loPackage = New OfficeOpenXml.ExcelPackage

                    ' The same " " argument is passed here as in the text and PDF writers, so all
                    ' three formats build the simulation table the same way.
                    loTable = Tables.CreateSimulationResultsTable(aoAnalysis, " ")
                    ExcelHelpers.SaveDataTableToExcel(loTable, loPackage.Workbook.Worksheets.Add(Strings.Simulation))

                    If abDetailed Then

                        loSheet = loPackage.Workbook.Worksheets.Add(Strings.ProfilographResponse)
                        ExcelHelpers.ChartTableToExcel(Tables.CreateResponsesTable(aoAnalysis), loSheet)

                    End If

                    loSheet = loPackage.Workbook.Worksheets.Add(Strings.Scallops)

                    For Each loProfile In aoAnalysis.SelectedProfiles

                        loTable = Tables.CreateScallopsResultsTable(aoAnalysis, loProfile.Key, ScallopViewType.eScallopViewType.All, " ")
                        ' Each profile's table is named after its expanded profile title before
                        ' being saved into the shared Scallops sheet.
                        loTable.TableName = loProfile.Expand(aoAnalysis.FilesReadOnly).Title

                        ExcelHelpers.SaveDataTableToExcel(loTable, loSheet)

                        loTable.Dispose()

                    Next

                    ' The package lives only in memory until SaveAs, and the path is added to
                    ' Files only after the save returns, so a failed save leaves Files empty.
                    loPackage.SaveAs(New FileInfo(lsFilename))

                    loReturnValue.Files.Add(lsFilename)

                End If

                loReturnValue.Result = eReportStatus.Success

            Catch ex As Exception

                ' Excel failures are mapped by ExcelHelpers.HandleException, while the text and
                ' PDF writers use HandleException without that qualifier.
                loReturnValue.Result = ExcelHelpers.HandleException(ex)

            Finally

                If loTable IsNot Nothing Then

                    loTable.Dispose()

                End If

                If loPackage IsNot Nothing Then

                    loPackage.Dispose()

                End If

            End Try

            Return loReturnValue

        End Function

        ''' <summary>
        ''' Writes separate text files: the simulation table, the response table in detailed mode,
        ''' and one scallop file per selected profile; unlike ToExcel it does not check Analyzed
        ''' first.
        ''' </summary>
        Private Shared Function ToTextFiles(aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis,
                                            asFolder As String,
                                            abDetailed As Boolean) As ReportResults

            Dim lsFilename As String
            Dim loWriter As System.IO.StreamWriter = Nothing
            Dim loTable As DataTable = Nothing
            Dim loReturnValue As New ReportResults

            Try

                '
                ' Simulation Table
                '
                lsFilename = CreateResultFilename(asFolder, eAnalysisType.Profilograph, Strings.Simulation, "txt")

                ' Passing False for append truncates any existing file with the same name.
                loWriter = New System.IO.StreamWriter(lsFilename, False)

                loTable = Tables.CreateSimulationResultsTable(aoAnalysis, " ")
                Utils.SaveDataTableToStream(loTable, loWriter)

                ' Each writer is closed before loWriter is reassigned, and a path is added to
                ' Files only once its file has been closed.
                loWriter.Close()
                loTable.Dispose()

                loReturnValue.Files.Add(lsFilename)

                If abDetailed Then
                    '
                    ' Response row
                    '
                    lsFilename = CreateResultFilename(asFolder, eAnalysisType.Profilograph, Strings.ProfilographResponse, "txt")

                    loWriter = New System.IO.StreamWriter(lsFilename, False)

                    ' The response table is written through its own ToTextWriter instead of
                    ' Utils.SaveDataTableToStream.
                    Tables.CreateResponsesTable(aoAnalysis).ToTextWriter(loWriter)

                    loWriter.Close()
                    loTable.Dispose()

                    loReturnValue.Files.Add(lsFilename)

                End If

                '
                ' Save the Scallop list for each profile
                '
                For Each loProfile In aoAnalysis.SelectedProfiles

                    ' This overload also receives the profile and a True flag, while the
                    ' simulation and response names are built from the section label alone.
                    lsFilename = CreateResultFilename(asFolder, eAnalysisType.Profilograph, loProfile, True, Strings.Scallops, "txt")

                    loWriter = New System.IO.StreamWriter(lsFilename, False)

                    loTable = Tables.CreateScallopsResultsTable(aoAnalysis, loProfile.Key, ScallopViewType.eScallopViewType.All, " ")
                    Utils.SaveDataTableToStream(loTable, loWriter)

                    loWriter.Close()
                    loTable.Dispose()

                    loReturnValue.Files.Add(lsFilename)

                Next

                ' Paths added before an exception remain in Files, so a failed run still reports
                ' the files it had finished.
                loReturnValue.Result = eReportStatus.Success

            Catch ex As Exception

                loReturnValue.Result = HandleException(ex)

            Finally

                If loTable IsNot Nothing Then

                    loTable.Dispose()

                End If

                ' A closed StreamWriter returns Nothing from BaseStream, so this test skips
                ' writers that were already closed inside the Try block.
                If loWriter IsNot Nothing AndAlso loWriter.BaseStream IsNot Nothing Then

                    loWriter.Close()

                End If

            End Try

            Return loReturnValue

        End Function

        ''' <summary>
        ''' Builds a single PDF: inputs, wheel offsets and selections always; when the analysis has
        ''' been run, also a simulation chart and table, then a page per selected profile with its
        ''' scallop table and defect chart.
        ''' </summary>
        Private Shared Function ToPDF(aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, asFolder As String) As ReportResults

            ' One grid and one chart are reused for every table and image; each is passed to
            ' AddTable or AddImage right after being filled, before the next DataSource assignment
            ' replaces its contents.
            Dim loTable As New PdfTable
            Dim lsFilename As String
            Dim loDocument As PdfDocument = Nothing
            Dim loChart As New ChartEx

            Dim loReturnValue As New ReportResults

            Try

                '
                ' Set properties for data grids on document
                '
                With loTable.GridEx

                    .AutoGenerateColumns = True
                    .SetWidth(7)
                    .AutoResize = False
                    ' One fixed row keeps the column headers as a header row, and no columns are
                    ' fixed.
                    .Rows.Fixed = 1
                    .Cols.Fixed = 0

                End With

                loDocument = New PdfDocument(0.5)

                loDocument.AddPage()
                loDocument.Title = Strings.ReportTitle

                loDocument.AddParagraph(Strings.Analysis & ": " & Strings.AnalysisProfilograph, eStyle.Heading1, True)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.Inputs, eStyle.Heading2, True)
                loDocument.MoveDown()
                ' Each input line reads label, unit in short form within parentheses, a colon,
                ' then the value's own ToString text.
                loDocument.AddParagraph(Strings.BlankingBand & aoAnalysis.BlankingBand.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.BlankingBand.ToString, eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.MinimumScallopWidth & aoAnalysis.MinScallopWidth.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MinScallopWidth.ToString, eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.MinimumScallopHeight & aoAnalysis.MinScallopHeight.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.MinScallopHeight.ToString, eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.ScallopRoundingIncrement & aoAnalysis.ScallopRoundingIncrement.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.ScallopRoundingIncrement.ToString, eStyle.Normal)
                loDocument.MoveDown()
                loDocument.AddParagraph(Strings.SegmentLength & aoAnalysis.SegmentLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " & aoAnalysis.SegmentLength.ToString, eStyle.Normal)
                loDocument.MoveDown()
                ' The rounded profile index setting is printed as the Boolean's text rather than
                ' as a measured value.
                loDocument.AddParagraph(Strings.RoundedProfileIndex & ": " & aoAnalysis.UseRoundedPI.ToString, eStyle.Normal)
                loDocument.MoveDown()

                '
                ' Wheel Offsets
                '
                loDocument.AddParagraph((Strings.WheelOffsets), eStyle.Heading2, True)

                ' Set the formatting in the grids on the document
                With loTable.GridEx

                    ' Redraw is suspended while the data source and column styles change and
                    ' resumed only after auto sizing, so each layout is computed once.
                    .SuspendRedraw()

                    .DataSource = Tables.CreateWheelOffsetsTable(aoAnalysis)

                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    .Cols(1).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                    .AutoSizeCols()
                    .AutoSizeHeight()

                    .ResumeRedraw()

                End With

                loDocument.MoveDown()
                loDocument.AddTable(loTable.GridEx)
                loDocument.MoveDown()

                '
                ' Analysis Selections
                '
                loDocument.AddParagraph(Strings.Selections, eStyle.Heading2, True)

                With loTable.GridEx

                    .SuspendRedraw()

                    .DataSource = Tables.CreateSelectionTable(aoAnalysis)
                    .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

                    ' Only the first and last columns of the selection table get an explicit
                    ' alignment; middle columns keep the grid default.
                    .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                    .AutoSizeCols()
                    .AutoSizeHeight()

                    .ResumeRedraw()

                End With

                loDocument.MoveDown()
                loDocument.AddTable(loTable.GridEx)

                If aoAnalysis.Analyzed Then

                    loDocument.AddPage()
                    loDocument.AddParagraph(Strings.Simulation + " " + Strings.Results, eStyle.Heading2, True)

                    '
                    ' Draw simulation results chart
                    ' 
                    loChart.Reset()
                    loChart.SetSize(7.25, 6)

                    ' DrawChart receives only the chart and a flag, not the analysis passed to
                    ' this method.
                    Charts.DrawChart(loChart, True)

                    loDocument.MoveDown()
                    ' After MoveDown, the extra Move(0, 12) adds a fixed vertical gap before each
                    ' chart image.
                    loDocument.Move(0, 12)
                    loDocument.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)

                    '
                    ' Draw simulation results table
                    '
                    With loTable.GridEx

                        .SuspendRedraw()

                        .DataSource = Tables.CreateSimulationResultsTable(aoAnalysis, " ")
                        .UpdateColumnFormats()
                        ' Every simulation column, including column 0, is right-aligned, whereas
                        ' the scallop loop starts at column 1 and leaves the first column at its
                        ' default.
                        For i As Integer = 0 To .LastCol
                            .Cols(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        Next

                        .AutoSizeCols()
                        .ResumeRedraw()

                    End With

                    loDocument.AddPage()
                    loDocument.AddTable(loTable.GridEx)

                    For Each loProfile In aoAnalysis.SelectedProfiles

                        ' Each profile starts on a new page with a heading built from its expanded
                        ' title.
                        loDocument.AddPage()

                        loDocument.AddParagraph(Strings.Scallops + ": " & loProfile.Expand(aoAnalysis.FilesReadOnly).Title, eStyle.Heading3, True)

                        With loTable.GridEx

                            .SuspendRedraw()

                            .DataSource = Tables.CreateScallopsResultsTable(aoAnalysis, loProfile.Key, ScallopViewType.eScallopViewType.All, " ")
                            .UpdateColumnFormats()

                            For i As Integer = 1 To .LastCol
                                .Cols(i).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            Next

                            .AutoSizeCols()
                            .ResumeRedraw()

                        End With

                        '
                        ' Draw profilograph chart
                        ' 
                        loChart.Reset()
                        loChart.SetSize(7.25, 6)

                        ' The grid is filled before this chart is drawn but added to the page
                        ' after the image, so each profile page shows the chart above its scallop
                        ' table.
                        Charts.DrawDefectiveChart(loChart, aoAnalysis, loProfile, True)

                        loDocument.MoveDown()
                        loDocument.Move(0, 12)
                        loDocument.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)

                        loDocument.MoveDown()
                        loDocument.Move(0, 12)
                        loDocument.AddTable(loTable.GridEx)

                    Next

                End If

                ' Header and footers are added after all pages exist, and AddFooters comes last,
                ' once both footer texts are registered; the header title comes from
                ' Workspace.Project, not from the analysis parameter.
                loDocument.AddHeader(Workspace.Project.Title, System.Drawing.StringAlignment.Far)

                loDocument.AddFooter("ZaldaTix " & VersionText, System.Drawing.StringAlignment.Near)
                ' The "f" format gives the current culture's long date with short time.
                loDocument.AddFooter(DateTime.Now.ToString("f", CultureInfo.CurrentCulture), System.Drawing.StringAlignment.Far)
                loDocument.AddFooters()

                ' The file name is created only after the document is complete, so a failure while
                ' building leaves no path in Files.
                lsFilename = CreateResultFilename(asFolder, eAnalysisType.Profilograph, Strings.Results, "pdf")

                loDocument.Save(lsFilename)

                loReturnValue.Files.Add(lsFilename)
                loReturnValue.Result = eReportStatus.Success

            Catch ex As Exception

                loReturnValue.Result = HandleException(ex)

            Finally

                '
                ' The dispose of these objects releases memory being held for the chart.
                '
                If loTable IsNot Nothing Then

                    loTable.Dispose()

                End If

                If loChart IsNot Nothing Then

                    loChart.Dispose()

                End If

                ' loDocument stays Nothing if its constructor throws, hence the check; the grid
                ' and chart are created at declaration, so they are disposed even when the Try
                ' block fails early.
                If loDocument IsNot Nothing Then

                    loDocument.Dispose()

                End If

            End Try

            Return loReturnValue

        End Function

    End Class

End Namespace

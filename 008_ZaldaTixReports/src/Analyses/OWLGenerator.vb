' Produces the output files for an OWL analysis: a summary PDF, and Excel workbooks and CSV files
' in summary or detailed form. The constructor registers the report kinds this generator offers,
' and CreateReport looks up the project's OWL analysis and passes it to ToExcel, ToTextFiles or
' ToPDF according to the requested kind. Each writer saves into the given folder and records every
' written path in a ReportResults together with a status. Exceptions are logged to the application
' event log and turned into a status rather than rethrown. Detailed variants put the
' continuous-profile index ahead of the location results, and after-grinding results are added
' only when the analysis has been ground.
Imports ZaldaTix.Common.Analyses.OWL
Imports ZaldaTix.Common
Imports ZaldaTix.Common.AnalysisType
Imports LORDATIX
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports ZaldaTix.Win.Analyses.OWL

Namespace Analyses

  ''' <summary>
  ''' A sealed generator whose only state is the AllowedReports list filled by the base class and
  ''' the constructor.
  ''' </summary>
  Public NotInheritable Class OWLGenerator
    Inherits ReportGenerator

    Public Sub New()
      MyBase.New()

      ' These five kinds match the five cases in CreateReport one for one, so the PDF exists only
      ' in summary form.
      AllowedReports.Add(eReportType.SummaryPDF)
      AllowedReports.Add(eReportType.SummaryXLS)
      AllowedReports.Add(eReportType.SummaryTXT)
      AllowedReports.Add(eReportType.DetailedXLS)
      AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    Public Overrides Function CreateReport(aoProject As Project, aiType As eReportType, asFolder As String) As ReportResults
      ' DirectCast throws InvalidCastException if the entry stored under eAnalysisType.OWL is not
      ' this Analysis type, rather than silently yielding Nothing.
      Dim oe As Analysis = DirectCast(aoProject.Analyses(eAnalysisType.OWL), Analysis)
      Select Case aiType

        Case eReportType.DetailedTXT
          Return ToTextFiles(oe, asFolder, True)

        Case eReportType.DetailedXLS
          Return ToExcel(oe, asFolder, True)

        Case eReportType.SummaryPDF
          Return ToPDF(oe, asFolder)

        Case eReportType.SummaryTXT
          Return ToTextFiles(oe, asFolder, False)

        Case eReportType.SummaryXLS
          Return ToExcel(oe, asFolder, False)

      End Select
      ' A report kind outside the five cases returns Nothing instead of a ReportResults, so
      ' callers must allow for a null result.
      Return Nothing
    End Function

    ''' <summary>
    ''' Builds one workbook in memory and saves it once. In detailed mode the index sheet is added
    ''' first, so it comes before the locations sheet.
    ''' </summary>
    Private Shared Function ToExcel(ao As Analysis, asFolder As String,
                                    abDetailed As Boolean) As ReportResults
      Dim loChart As ChartTable
      Dim loTable As DataTable = Nothing
      Dim loSheet As OfficeOpenXml.ExcelWorksheet
      Dim loPackage As OfficeOpenXml.ExcelPackage = Nothing
      Dim loResult As ReportResults = New ReportResults
      Dim lsFile As String = Nothing
      Try
        ' An analysis that has not been analyzed yields Failed with no file and no workbook, and
        ' nothing is written to disk.
        If ao.Analyzed Then
          loPackage = New OfficeOpenXml.ExcelPackage()

          If abDetailed Then
            loChart = New ChartTable
            loSheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.WIMIndex)
            Utils.ChartTableToExcel(Tables.CollectContinuousProfiles(ao), loSheet)
          End If

          ' Both the before-grinding and the after-grinding tables are written to this single
          ' locations worksheet.
          loSheet = loPackage.Workbook.Worksheets.Add(My.Resources.Strings.WIMLocations)

          loTable = Tables.CreateResultsTable(ao, ao.BeforeGrindingResults, "no grinding")
          Utils.SaveDataTableToExcel(loTable, loSheet)
          loTable.Dispose()

          If ao.Ground Then
            loTable = Tables.CreateResultsTable(ao, ao.AfterGrindingResults, "no grinding")
            Utils.SaveDataTableToExcel(loTable, loSheet)
            loTable.Dispose()
          End If

          ' The workbook is named after the first selected profile, so at least one profile must
          ' be selected or the call fails and is reported as Failed.
          lsFile = Utils.CreateResultFilename(asFolder, eAnalysisType.OWL, ao.SelectedProfiles.Item(0), True, "xlsx")
          loPackage.SaveAs(New System.IO.FileInfo(lsFile))
          loResult.Files.Add(lsFile)
          loResult.Result = eReportStatus.Success
        Else
          loResult.Result = eReportStatus.Failed
        End If
      Catch ex As Exception
        ' The exception message is matched exactly, so a row-limit overflow gets its own status
        ' and callers can tell it apart from a generic failure.
        If ex.Message = "Too many rows" Then
          loResult.Result = eReportStatus.ExcelRowLimitExceeded
        Else
          loResult.Result = eReportStatus.Failed
        End If
        Application.EventLog.AddError(ex)
      Finally
        ' The null-conditional calls cover an exception raised before the table or package
        ' existed. The package is disposed on every path, success or failure.
        loTable?.Dispose()
        loPackage?.Dispose()
      End Try
      Return loResult
    End Function

    ''' <summary>
    ''' Writes each table to its own CSV file rather than one combined file. A StreamWriter opened
    ''' with append set to False overwrites any existing file of the same name.
    ''' </summary>
    Private Shared Function ToTextFiles(ao As Analysis,
                                        asFolder As String,
                                        abDetailed As Boolean) As ReportResults
      Dim loChart As ChartTable
      Dim loTable As DataTable = Nothing
      Dim loWriter As IO.StreamWriter = Nothing
      Dim loResult As ReportResults = New ReportResults
      Dim lsFile As String
      Try
        If abDetailed Then
          lsFile = Utils.CreateResultFilename(asFolder, eAnalysisType.OWL, ao.SelectedProfiles.Item(0), False, My.Resources.Strings.WIMIndex, ".csv")
          loChart = New ChartTable
          Dim loIndex As ChartTable = Tables.CollectContinuousProfiles(ao)
          loWriter = New IO.StreamWriter(lsFile, False)
          loIndex.ToTextWriter(loWriter)
          ' Each writer is closed before the variable is reused for the next file, so each file is
          ' flushed and released in turn.
          loWriter.Close()
          loResult.Files.Add(lsFile)
        End If

        lsFile = Utils.CreateResultFilename(asFolder, eAnalysisType.OWL, ao.SelectedProfiles.Item(0), False, My.Resources.Strings.WIMLocations & " - " & My.Resources.Strings.NoGrinding & " - ", ".csv")
        loTable = Tables.CreateResultsTable(ao, ao.BeforeGrindingResults, "no grinding")
        loWriter = New IO.StreamWriter(lsFile, False)
        Utils.SaveDataTableToStream(loTable, loWriter)
        loWriter.Close()
        loTable.Dispose()
        ' Paths are added as each file completes. If a later step throws, the earlier paths stay
        ' in Files while the status becomes Failed.
        loResult.Files.Add(lsFile)

        If ao.Ground Then
          lsFile = Utils.CreateResultFilename(asFolder, eAnalysisType.OWL, ao.SelectedProfiles.Item(0), False, My.Resources.Strings.WIMLocations & " - " & My.Resources.Strings.AfterGrinding & " - ", ".csv")
          loTable = Tables.CreateResultsTable(ao, ao.AfterGrindingResults, "no grinding")
          loWriter = New IO.StreamWriter(lsFile, False)
          Utils.SaveDataTableToStream(loTable, loWriter)
          loWriter.Close()
          loTable.Dispose()
          loResult.Files.Add(lsFile)
        End If
        loResult.Result = eReportStatus.Success
      Catch ex As Exception
        loResult.Result = eReportStatus.Failed
        Application.EventLog.AddError(ex)
      Finally
        loTable?.Dispose()
        ' After Close a StreamWriter's BaseStream is Nothing, so this check closes only a writer
        ' left open by an exception and skips one that was already closed normally.
        If loWriter IsNot Nothing Then
          If loWriter.BaseStream IsNot Nothing Then
            loWriter.Close()
          End If
        End If

      End Try
      Return loResult
    End Function

    ''' <summary>
    ''' Lays the document out top to bottom, calling MoveDown between blocks. One PDFTable grid is
    ''' reused for every table by rebinding its DataSource, and one ChartEx is reused for every
    ''' image by calling Reset before each drawing.
    ''' </summary>
    Private Shared Function ToPDF(ao As Analysis, asFolder As String) As ReportResults
      Dim loPDF As PDFTable = Nothing
      Dim loChart As ChartEx = Nothing
      Dim loDoc As PDFDocument = Nothing
      Dim lsName As String
      Dim loResult As ReportResults = New ReportResults
      Try
        loChart = New ChartEx
        loPDF = New PDFTable
        loPDF.GridEx.AutoGenerateColumns = True
        loPDF.GridEx.SetWidth(7)
        loPDF.GridEx.AutoResize = False
        loPDF.GridEx.Rows.Fixed = 1
        loPDF.GridEx.Cols.Fixed = 0
        loDoc = New PDFDocument(0.5)
        loDoc.AddPage()

        loDoc.Title = My.Resources.Strings.ReportTitle

        loDoc.AddParagraph(My.Resources.Strings.Analysis & " - " & My.Resources.Strings.AnalysisOWL, eStyle.PageHeader, True)
        loDoc.MoveDown()

        loDoc.AddParagraph(My.Resources.Strings.Inputs, eStyle.SectionHeader, True)
        loDoc.MoveDown()

        loDoc.AddParagraph(My.Resources.Strings.SiteType & " - " & ao.SiteType.ToString, eStyle.BodyText)
        loDoc.MoveDown()

        loDoc.AddParagraph(My.Resources.Strings.UseBridgingFilter & " - " & ao.UseBridgingFilter.ToString, eStyle.BodyText)
        'section for comparison of two runs
        If ao.ShowComparison.GetValue Then
          loDoc.MoveDown()
          loDoc.AddParagraph(My.Resources.Strings.ComparisonFilter & " - " & ao.ComparisonFilter.ToString, eStyle.BodyText)
        End If

        loDoc.MoveDown()

        loDoc.AddParagraph(My.Resources.Strings.Selections, eStyle.SectionHeader, True)
        With loPDF.GridEx
          .SuspendRedraw()
          .AutoGenerateColumns = True
          .SetWidth(7)
          .Rows.Fixed = 1
          .Cols.Fixed = 0
          .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
          .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
          ' With AutoGenerateColumns on, binding the selection table creates the grid's columns,
          ' so the alignment of the last column is set only after this line.
          .DataSource = Tables.CreateSelectionTable(ao)
          .UpdateColumnFormats()
          .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
          .AutoSizeCols()
          .AutoSizeHeight()
          .ResumeRedraw()
        End With
        loDoc.MoveDown()
        loDoc.AddTable(loPDF.GridEx)

        ' The whole grinding section, with grinder settings, strategy, locations table and chart,
        ' appears only for a ground analysis.
        If ao.Ground Then
          loDoc.MoveDown()
          loDoc.AddParagraph(My.Resources.Strings.Grinding, eStyle.SectionHeader, True)

          loDoc.MoveDown()
          loDoc.AddParagraph(My.Resources.Strings.Grinder, eStyle.SubHeader, True)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.GrinderType & " - " & ao.GrindingSetup.GrinderType.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          ' Each measured setting shows its label, the abbreviation of its own unit, and then the
          ' value.
          loDoc.AddParagraph(My.Resources.Strings.MaxGrindingDepth & ao.GrindingSetup.SelectedGrinder.MaxGrindingDepth.Unit.ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedGrinder.MaxGrindingDepth.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.HeadPosition & " - " & ao.GrindingSetup.SelectedGrinder.HeadPosition.ToString.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.Wheelbase & ao.GrindingSetup.SelectedGrinder.Wheelbase.Unit.ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedGrinder.Wheelbase.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.TandemSpread & ao.GrindingSetup.SelectedGrinder.TandemSpread.Unit.ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedGrinder.TandemSpread.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.ShortCutoffWavelength & ao.GrindingSetup.SelectedGrinder.ShortWavelengthCutoff.Unit.ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedGrinder.ShortWavelengthCutoff.ToString, eStyle.BodyText)
          loDoc.MoveDown()

          loDoc.AddParagraph(My.Resources.Strings.GrindingStrategy & " - " & ao.GrindingSetup.SelectedStrategy.Name.ToString, eStyle.SubHeader, True)
          loDoc.MoveDown()

          ' The total ground length is converted to kilometres or miles according to the project's
          ' metric setting, and the label carries the matching unit abbreviation.
          If Application.Project.UsingMetric.GetValue Then
            loDoc.AddParagraph(My.Resources.Strings.TotalGrinded & UnitConversion.Unit(eUnit.Kilometer).ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedStrategy.TotalGrindingLength.ToString(eUnit.Kilometer), eStyle.BodyText)
          Else
            loDoc.AddParagraph(My.Resources.Strings.TotalGrinded & UnitConversion.Unit(eUnit.Mile).ToString(eUnitFormat.Abbreviation) & " - " & ao.GrindingSetup.SelectedStrategy.TotalGrindingLength.ToString(eUnit.Mile), eStyle.BodyText)
          End If

          With loPDF.GridEx
            .SuspendRedraw()
            ' The grid is reset before it is reconfigured, so the alignment and formats of the
            ' selections table do not carry over to the grinding locations table.
            loPDF.Reset()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            .AutoGenerateColumns = True
            .SetWidth(7.5)
            .AutoResize = False
            .Rows.Fixed = 1
            .Cols.Fixed = 0
            .DataSource = Tables.CreateGrindingLocationsTable(ao, True)
            ' Column 0 is forced to String so it renders as text, center-aligned, rather than in a
            ' numeric format.
            .Cols(0).DataType = GetType(String)
            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
            .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(3).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            .Cols(4).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(5).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            ' Column 6 of the grinding locations table stays bound but is hidden from the PDF.
            .Cols(6).Visible = False
            .Cols(7).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .AutoSizeCols()
            .AutoSizeRow(0)
            .ResumeRedraw()
          End With
          loDoc.MoveDown()
          loDoc.AddTable(loPDF.GridEx)

          loChart.Reset()
          loChart.SetSize(7.25, 6)
          Charts.DrawGrindingLocationsChart(loChart, True)
          loDoc.MoveDown()
          loDoc.Move(0, 12.0F)
          loDoc.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
        End If

        ' The results charts and tables appear only for an analyzed analysis. Otherwise the PDF
        ' still carries the inputs, the selections and any grinding section.
        If ao.Analyzed Then
          loDoc.MoveDown()
          loDoc.AddParagraph(My.Resources.Strings.WIMLocations & " - " & My.Resources.Strings.NoGrinding & " - ", eStyle.SectionHeader, True)
          loChart.Reset()
          loChart.SetSize(7.25, 6)
          Charts.DrawWIMChart(loChart, True)
          loDoc.MoveDown()
          loDoc.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
          With loPDF.GridEx
            .SuspendRedraw()
            ' The grid is rebound here without Reset. Only columns 0 and 1 have their alignment
            ' set explicitly, and the other columns keep whatever earlier setup and
            ' UpdateColumnFormats give them.
            .DataSource = ZaldaTix.Common.Analyses.OWL.Tables.CreateResultsTable(ao, ao.BeforeGrindingResults, "no grinding")

            .UpdateColumnFormats()
            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .AutoSizeCols()
            .AutoSizeRow(0)
            .ResumeRedraw()
          End With
          loDoc.MoveDown()
          loDoc.Move(0, 12.0F)
          loDoc.AddTable(loPDF.GridEx)

          If ao.Ground Then
            loDoc.MoveDown()
            ' The after-grinding table follows the before-grinding one under its own header and
            ' reuses the same grid by rebinding it again.
            loDoc.AddParagraph(My.Resources.Strings.WIMLocations & " - " & My.Resources.Strings.AfterGrinding & " - ", eStyle.SectionHeader, True)
            With loPDF.GridEx
              .SuspendRedraw()
              .DataSource = ZaldaTix.Common.Analyses.OWL.Tables.CreateResultsTable(ao, ao.AfterGrindingResults, "no grinding")
              .UpdateColumnFormats()
              .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .AutoSizeCols()
              .ResumeRedraw()
            End With
            loDoc.MoveDown()
            loDoc.AddTable(loPDF.GridEx)
          End If

          ' The comparison chart is drawn only when analyzed results exist and comparison is
          ' enabled.
          If ao.ShowComparison.GetValue Then
            loDoc.MoveDown()
            loDoc.AddParagraph(My.Resources.Strings.Comparison, eStyle.SectionHeader, True)
            loChart.Reset()
            loChart.SetSize(7.25, 6)
            Charts.DrawComparison(loChart, True, True)
            loDoc.MoveDown()
            loDoc.Move(0, 12.0F)
            loDoc.AddImage(loChart.GetImage(System.Drawing.Imaging.ImageFormat.Png), True)
          End If
        End If


        ' The header and footers are added after all content. The left footer carries the product
        ' version and the right footer the current date, formatted for the current culture.
        loDoc.AddHeader(Application.Project.Title, System.Drawing.StringAlignment.Far)
        loDoc.AddFooter(Utils.msINIMADE & Application.ProductVersion(False), System.Drawing.StringAlignment.Near)
        loDoc.AddFooter(Date.Now.ToString(Utils.msDATE_FORMAT, System.Globalization.CultureInfo.CurrentCulture), System.Drawing.StringAlignment.Far)
        loDoc.AddFooters()

        ' Unlike the Excel and CSV names, the PDF name uses the Results string rather than a
        ' selected profile.
        lsName = Utils.CreateResultFilename(asFolder, eAnalysisType.OWL, My.Resources.Strings.Results, "pdf")
        loDoc.Save(lsName)
        loResult.Files.Add(lsName)
        loResult.Result = eReportStatus.Success
      Catch ex As Exception
        Application.EventLog.AddError(ex)
        loResult.Result = eReportStatus.Failed
      Finally
        ' All three objects are disposed even on failure. The null-conditional calls cover an
        ' exception raised before any of them was created.
        loPDF?.Dispose()
        loChart?.Dispose()
        loDoc?.Dispose()
      End Try
      Return loResult
    End Function
  End Class

End Namespace

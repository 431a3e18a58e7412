' Builds the OWL analysis reports as PDF, Excel and text files. CreateReport takes the OWL
' analysis from the project and hands it to ToPDF, ToExcel or ToTextFiles according to the report
' type. Each writer fills its output from tables made by Tables and CreateGrindingLocationsTable,
' plus charts, and writes its files into the given folder. It records every written path and a
' status in a ReportResults. After-grinding results are added only when the analysis is Ground,
' and detailed variants add the continuous profile data. Failures are caught and turned into a
' status, and every writer disposes its own tables, writers, workbook, grid, chart and document in
' Finally.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports OfficeOpenXml
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles
Imports LORDATIX.Reports.PDF
Imports LORDATIX.Units
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common.Analyses.OWL

Namespace Analyses.OWL
  ''' <summary>
  ''' Report generator for the OWL analysis. Its only state is the AllowedReports list filled by the
  ''' constructor; the writer methods are Shared and keep nothing between calls.
  ''' </summary>
  Public NotInheritable Class OWLGenerator
    Inherits ReportGenerator

    ''' <summary>
    ''' Registers the five report types that CreateReport handles; for any other type CreateReport
    ''' returns Nothing.
    ''' </summary>
    Public Sub New()
      AllowedReports.Add(eReportType.SummaryPDF)
      AllowedReports.Add(eReportType.SummaryXLS)
      AllowedReports.Add(eReportType.SummaryTXT)
      AllowedReports.Add(eReportType.DetailedXLS)
      AllowedReports.Add(eReportType.DetailedTXT)
    End Sub

    Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
      Dim loReport As ReportResults
      ' CType throws here if the analysis stored under eAnalysisType.OWL is not an OWL Analysis,
      ' and no writer's Try block catches that, so it reaches the caller.
      Dim loAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis = CType(aoProject.Analyses(eAnalysisType.OWL), ZaldaTix.Common.Analyses.OWL.Analysis)
      ' Detailed and summary variants share one writer each; the detailed ones pass True so the
      ' continuous profile data is written ahead of the location results.
      Select Case aiType
        Case eReportType.DetailedTXT
          loReport = ToTextFiles(loAnalysis, asFolder, True)
        Case eReportType.DetailedXLS
          loReport = ToExcel(loAnalysis, asFolder, True)
        Case eReportType.SummaryPDF
          loReport = ToPDF(loAnalysis, asFolder)
        Case eReportType.SummaryTXT
          loReport = ToTextFiles(loAnalysis, asFolder, False)
        Case eReportType.SummaryXLS
          loReport = ToExcel(loAnalysis, asFolder, False)
        Case Else
          loReport = Nothing
      End Select
      Return loReport
    End Function

#Region "Excel"

    ''' <summary>
    ''' Writes one .xlsx workbook. If the analysis is not Analyzed, no workbook is created and no
    ''' file is listed, but Result is still set to Success.
    ''' </summary>
    Private Shared Function ToExcel(ByVal aoAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal asFolder As String, abDetailed As Boolean) As ReportResults
      Dim lsReport As String = Nothing
      Dim loTable As DataTable = Nothing
      Dim loSheet As ExcelWorksheet
      Dim loBook As ExcelPackage = Nothing
      Dim loResults As New ReportResults
      Try
        If aoAnalysis.Analyzed Then
          loBook = New ExcelPackage()

          'Build detailed chart table
          If abDetailed Then
            Dim loChartTable As New ChartTable
            ' A detailed workbook gets an extra first sheet, named by Strings.WIMIndex, filled
            ' from the continuous profiles of the analysis.
            loSheet = loBook.Workbook.Worksheets.Add(Strings.WIMIndex)
            ExcelHelpers.ChartTableToExcel(Tables.CollectContinuousProfiles(aoAnalysis), loSheet)
          End If

          ' The before-grinding table and the after-grinding table, when present, are both written
          ' to this one worksheet.
          loSheet = loBook.Workbook.Worksheets.Add(Strings.WIMLocations)
          loTable = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.BeforeGrindingResults, " ")
          ExcelHelpers.SaveDataTableToExcel(loTable, loSheet)
          loTable.Dispose()

          If aoAnalysis.Ground Then
            loTable = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.AfterGrindingResults, " ")
            ExcelHelpers.SaveDataTableToExcel(loTable, loSheet)
            loTable.Dispose()
          End If

          ' The file name comes from the first selected profile, so SelectedProfiles must have at
          ' least one entry or the call throws and the Catch sets the error status.
          lsReport = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.OWL, aoAnalysis.SelectedProfiles(0), True, "xlsx")
          loBook.SaveAs(New FileInfo(lsReport))
          loResults.Files.Add(lsReport)
        End If
        loResults.Result = eReportStatus.Success
      Catch ex As Exception
        loResults.Result = ExcelHelpers.HandleException(ex)
      Finally
        If loTable IsNot Nothing Then loTable.Dispose()
        If loBook IsNot Nothing Then loBook.Dispose()
      End Try
      Return loResults
    End Function

#End Region

#Region "Text"

    ''' <summary>
    ''' Writes up to three text files: the profile index when detailed, the before-grinding
    ''' locations and the after-grinding locations when Ground. Unlike ToExcel it does not check
    ''' Analyzed first.
    ''' </summary>
    Private Shared Function ToTextFiles(ByVal aoAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal asFolder As String, abDetailed As Boolean) As ReportResults
      Dim lsReport As String
      Dim loTable As DataTable = Nothing
      Dim loWriter As StreamWriter = Nothing
      Dim loResults As New ReportResults
      Try
        'Build detailed data
        If abDetailed Then
          ' The WIMIndex suffix keeps the detailed file's name apart from the two location files
          ' built from the same profile and folder.
          lsReport = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.OWL, aoAnalysis.SelectedProfiles(0), False, Strings.WIMIndex, "txt")
          Dim loChartTable As New ChartTable
          loChartTable = Tables.CollectContinuousProfiles(aoAnalysis)
          ' Passing False for append overwrites any existing file with the same name.
          loWriter = New StreamWriter(lsReport, False)
          loChartTable.ToTextWriter(loWriter)
          ' Each writer is closed as soon as its file is written and before the variable is
          ' reused. Only the writer in progress can still be open if an exception occurs.
          loWriter.Close()
          loResults.Files.Add(lsReport)
        End If

        'Build summary data
        lsReport = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.OWL, aoAnalysis.SelectedProfiles(0), False, Strings.WIMLocations + " (" + Strings.NoGrinding + ")", "txt")
        loTable = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.BeforeGrindingResults, " ")
        loWriter = New StreamWriter(lsReport, False)
        Utils.SaveDataTableToStream(loTable, loWriter)
        loWriter.Close()
        loTable.Dispose()
        ' A path is listed only after its file is closed. If a later step fails, the files already
        ' written stay in Files while Result carries the error status.
        loResults.Files.Add(lsReport)

        If aoAnalysis.Ground Then
          lsReport = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.OWL, aoAnalysis.SelectedProfiles(0), False, Strings.WIMLocations + " (" + Strings.AfterGrinding + ")", "txt")
          loTable = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.AfterGrindingResults, " ")
          loWriter = New StreamWriter(lsReport, False)
          Utils.SaveDataTableToStream(loTable, loWriter)
          loWriter.Close()
          loTable.Dispose()
          loResults.Files.Add(lsReport)
        End If

        loResults.Result = eReportStatus.Success
      Catch loEx As Exception
        loResults.Result = ReportUtils.HandleException(loEx)
      Finally
        If loTable IsNot Nothing Then loTable.Dispose()
        If loWriter IsNot Nothing Then
          ' StreamWriter.BaseStream becomes Nothing once the writer is closed, so this check
          ' closes only a writer left open by an exception.
          If loWriter.BaseStream IsNot Nothing Then loWriter.Close()
        End If
      End Try
      Return loResults
    End Function

#End Region

#Region "PDF"

    ''' <summary>
    ''' Write the analysis to a PDF file
    ''' </summary>
    ''' <param name="aoAnalysis">The analysis to write.</param>
    ''' <param name="asFolder">The folder to write to.</param>
    ''' <returns>Returns the report results.</returns>
    Private Shared Function ToPDF(aoAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal asFolder As String) As ReportResults
      Dim lsReport As String
      Dim loDocument As PdfDocument = Nothing
      Dim loGrid As PdfTable = Nothing
      Dim loChart As ChartEx = Nothing
      Dim loResults As New ReportResults
      Try
        'Build a few main parts
        loChart = New ChartEx
        loGrid = New PdfTable
        ' One grid object is reused for every table in the PDF. Each later section sets its own
        ' DataSource and column alignment on it, then redraws it.
        loGrid.GridEx.AutoGenerateColumns = True
        loGrid.GridEx.SetWidth(7)
        loGrid.GridEx.AutoResize = False
        loGrid.GridEx.Rows.Fixed = 1
        loGrid.GridEx.Cols.Fixed = 0

        'Add head information
        loDocument = New PdfDocument(0.5F)
        ' The first page must exist before any paragraph is added.
        loDocument.AddPage()
        loDocument.Title = Strings.ReportTitle
        loDocument.AddParagraph(Strings.Analysis + ": " + Strings.AnalysisOWL, eStyle.Heading1, True)
        loDocument.MoveDown()

        'Inputs
        loDocument.AddParagraph(Strings.Inputs, eStyle.Heading1, True)
        loDocument.MoveDown()
        loDocument.AddParagraph(Strings.SiteType + ": " + aoAnalysis.SiteType.ToString, eStyle.Normal)
        loDocument.MoveDown()
        loDocument.AddParagraph(Strings.UseBridgingFilter + ": " + aoAnalysis.UseBridgingFilter.ToString, eStyle.Normal)

        'ComparisonFilter
        If aoAnalysis.ShowComparison.GetValue Then
          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.ComparisonFilter + ": " + aoAnalysis.ComparisonFilter.ToString, eStyle.Normal)
        End If

        'Build selection table
        loDocument.MoveDown()
        loDocument.AddParagraph(Strings.Selections, eStyle.Heading1, True)
        With loGrid.GridEx
          .SuspendRedraw()
          .AutoGenerateColumns = True
          .SetWidth(7)
          .Rows.Fixed = 1
          .Cols.Fixed = 0
          .Cols(0).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
          .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

          .DataSource = Tables.CreateSelectionTable(aoAnalysis)
          .UpdateColumnFormats()
          ' LastCol is read only after DataSource is set, because the columns are generated from
          ' the selection table.
          .Cols(.LastCol).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
          .AutoSizeCols()
          .AutoSizeHeight()
          .ResumeRedraw()
        End With
        loDocument.MoveDown()
        loDocument.AddTable(loGrid.GridEx)

        'Grinding Strategy
        If aoAnalysis.Ground Then
          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.Grinding, eStyle.Heading1, True)
          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.Grinder, eStyle.Heading2, True)

          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.HeadPosition + ": " + aoAnalysis.SelectedGrindingStrategy.Grinder.HeadPosition.ToString.ToString, eStyle.Normal)
          loDocument.MoveDown()
          ' Each grinder line is the label, the unit in parentheses, then ": " and the value, so
          ' the unit text comes from the quantity itself.
          loDocument.AddParagraph(Strings.Wheelbase + aoAnalysis.SelectedGrindingStrategy.Grinder.Wheelbase.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) + ": " + aoAnalysis.SelectedGrindingStrategy.Grinder.Wheelbase.ToString, eStyle.Normal)
          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.TandemSpread + aoAnalysis.SelectedGrindingStrategy.Grinder.TandemSpread.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) + ": " + aoAnalysis.SelectedGrindingStrategy.Grinder.TandemSpread.ToString, eStyle.Normal)
          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.ShortCutoffWavelength + aoAnalysis.SelectedGrindingStrategy.Grinder.ShortWavelengthCutoff.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) + ": " + aoAnalysis.SelectedGrindingStrategy.Grinder.ShortWavelengthCutoff.ToString, eStyle.Normal)

          loDocument.MoveDown()
          loDocument.AddParagraph(Strings.GrindingStrategy + ": " + aoAnalysis.SelectedGrindingStrategy.Name.ToString, eStyle.Heading2, True)

          loDocument.MoveDown()
          ' The unit for the total ground length follows the project-wide UsingMetric setting,
          ' while the location table below uses the analysis's own UsingMetric.
          If Workspace.Project.UsingMetric.GetValue Then
            loDocument.AddParagraph(Strings.TotalGrinded + UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameSpaceAndParantheses) + ": " + aoAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString(eUnit.Meters), eStyle.Normal)
          Else
            loDocument.AddParagraph(Strings.TotalGrinded + UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameSpaceAndParantheses) + ": " + aoAnalysis.SelectedGrindingStrategy.TotalGrindingLength.ToString(eUnit.Feet), eStyle.Normal)
          End If

          With loGrid.GridEx
            .SuspendRedraw()

            'Build grinding location grid
            loGrid.Reset()
            .Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            .AutoGenerateColumns = True
            .SetWidth(7.5)
            .AutoResize = False
            .Rows.Fixed = 1
            .Cols.Fixed = 0
            ' Passing True makes the captions break onto a second line before the unit. The column
            ' indices below follow that table's fixed order: Enabled, LocationStart, LocationStop,
            ' Direction, HeadHeight, Warning, Key, Length.
            .DataSource = CreateGrindingLocationsTable(aoAnalysis, True)
            ' Column 0 holds the Boolean Enabled flag; its grid data type is set to String for
            ' this printout.
            .Cols(0).DataType = GetType(String)
            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
            .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(3).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
            .Cols(4).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(5).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            ' Column 6 is the Key column, which stays in the table but is hidden in the PDF.
            .Cols(6).Visible = False
            .Cols(7).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .AutoSizeCols()
            .AutoSizeRow(0)
            .ResumeRedraw()
          End With
          loDocument.MoveDown()
          loDocument.AddTable(loGrid.GridEx)

          'Draw the grinding chart
          loDocument.AddPage()
          ' The single chart object is reset and resized before each drawing, so settings from one
          ' chart do not carry into the next.
          loChart.Reset()
          loChart.SetSize(7.25, 4.5)
          Dim loGrindingChart As New GrindingProfileChart
          loGrindingChart.Draw(aoAnalysis, loChart, True)
          loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)

          'Draw the grinding wim chart
          loChart.Reset()
          loChart.SetSize(7.25, 4.5)
          Dim loGrindingWimChart As New GrindingWimChart
          loGrindingWimChart.Draw(aoAnalysis, loChart, True)
          loDocument.MoveDown()
          ' Move(0, 12) adds space beyond MoveDown so the second chart does not sit directly under
          ' the first.
          loDocument.Move(0, 12)
          loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)
        End If


        'Before grinding results
        If aoAnalysis.Analyzed Then
          ' The results section starts on a new page and appears only when the analysis is
          ' Analyzed. Otherwise the PDF holds only the inputs, the selections and any grinding
          ' section.
          loDocument.AddPage()
          loDocument.AddParagraph(Strings.WIMLocations + " (" + Strings.NoGrinding + ")", eStyle.Heading1, True)

          'Build the WIM Chart
          loChart.Reset()
          loChart.SetSize(7.25, 6.0)
          Charts.DrawWIMChart(loChart, aoAnalysis, True)

          loDocument.MoveDown()
          loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)

          'Build the WIM grid
          With loGrid.GridEx
            .SuspendRedraw()
            ' The grid still holds the grinding location settings. Only the data source, the first
            ' two alignments and the sizes are set again here.
            .DataSource = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.BeforeGrindingResults, " ")
            .UpdateColumnFormats()
            .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
            .AutoSizeCols()
            .AutoSizeRow(0)
            .ResumeRedraw()
          End With

          loDocument.MoveDown()
          loDocument.Move(0, 12)
          loDocument.AddTable(loGrid.GridEx)

          'After grinding results
          If aoAnalysis.Ground Then
            loDocument.MoveDown()
            loDocument.AddParagraph(Strings.WIMLocations + " (" + Strings.AfterGrinding + ")", eStyle.Heading1, True)
            With loGrid.GridEx
              .SuspendRedraw()
              .DataSource = Tables.CreateResultsTable(aoAnalysis, aoAnalysis.AfterGrindingResults, " ")
              .UpdateColumnFormats()
              .Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
              .AutoSizeCols()
              .ResumeRedraw()
            End With
            loDocument.MoveDown()
            loDocument.AddTable(loGrid.GridEx)
          End If

          'Add comparisons between grind table
          If aoAnalysis.ShowComparison.GetValue Then

            ' The comparison section is nested in the Analyzed block, so ShowComparison alone does
            ' not add the chart.
            loDocument.MoveDown()
            loDocument.AddParagraph(Strings.Comparison, eStyle.Heading1, True)

            'Build the WIM Chart
            loChart.Reset()
            loChart.SetSize(7.25, 6.0)
            Charts.DrawComparison(loChart, aoAnalysis, True, True)

            loDocument.MoveDown()
            loDocument.Move(0, 12)
            loDocument.AddImage(loChart.GetImage(Imaging.ImageFormat.Png), True)
          End If
        End If

        'Add the header/footers
        loDocument.AddHeader(Workspace.Project.Title, StringAlignment.Far)
        ' Each footer is added with an alignment: the version text on the near side and the
        ' timestamp on the far side.
        loDocument.AddFooter("ZaldaTix " + ReportUtils.VersionText, StringAlignment.Near)
        ' The "f" format gives the full date with a short time in the current culture.
        loDocument.AddFooter(Date.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
        ' This runs after every page has been added.
        loDocument.AddFooters()

        'Save out the report itself
        lsReport = ReportUtils.CreateResultFilename(asFolder, eAnalysisType.OWL, Strings.Results, "pdf")
        ' The PDF name uses Strings.Results rather than a profile, so unlike the other writers it
        ' does not read SelectedProfiles.
        loDocument.Save(lsReport)
        loResults.Files.Add(lsReport)
        loResults.Result = eReportStatus.Success
      Catch loEx As Exception
        loResults.Result = ReportUtils.HandleException(loEx)
      Finally
        ' All three objects are disposed whether or not the save succeeded.
        If loGrid IsNot Nothing Then loGrid.Dispose()
        If loChart IsNot Nothing Then loChart.Dispose()
        If loDocument IsNot Nothing Then loDocument.Dispose()
      End Try
      Return loResults
    End Function

#End Region

#Region "Tables"

    ''' <summary>
    ''' Builds the grinding locations table, with one row per location of the selected strategy. If
    ''' the analysis is not Analyzed or has no selected strategy, the table has all eight columns
    ''' but no rows. Number formats are stored in each column's ExtendedProperties under
    ''' EPND_TYPEFORMAT for grid and export code to apply.
    ''' </summary>
    Public Shared Function CreateGrindingLocationsTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis, ByVal abUseShortColumns As Boolean) As DataTable
      Dim lsHeadSize As String
      Dim loFormat As NumberFormatInfo = Nothing
      Dim loRow As DataRow
      Dim loFile As DataFile
      Dim lsBreak As String
      Dim loTable As DataTable

      ' Short columns put a line break between a caption and its unit so narrow PDF columns wrap
      ' cleanly; otherwise a space is used.
      If abUseShortColumns Then
        lsBreak = ControlChars.NewLine
      Else
        lsBreak = " "
      End If

      'Create table to return
      loTable = New DataTable
      loTable.Locale = CultureInfo.CurrentCulture
      ' MinimumCapacity only reserves room for the expected number of rows; it adds none.
      If aoAnalysis.SelectedGrindingStrategy IsNot Nothing Then
        loTable.MinimumCapacity = aoAnalysis.SelectedGrindingStrategy.GrindingLocations.Count
      End If

      'Locked column
      loTable.Columns.Add("Enabled", GetType(Boolean)).Caption = Strings.Enabled

      'Start and stop columns
      If Workspace.Project.UsingMileposts.GetValue Then
        ' Decimal places depend on the location unit: 5 for mileposts, miles and kilometers, 2 for
        ' feet and 3 for meters. Any other distance unit leaves loFormat as Nothing.
        loFormat = Utils.CreateNumberFormatInfo(5)
      Else
        Select Case Workspace.Project.DistanceUnit
          Case eUnit.Feet
            loFormat = Utils.CreateNumberFormatInfo(2)
          Case eUnit.Meters
            loFormat = Utils.CreateNumberFormatInfo(3)
          Case eUnit.Miles
            loFormat = Utils.CreateNumberFormatInfo(5)
          Case eUnit.Kilometers
            loFormat = Utils.CreateNumberFormatInfo(5)
        End Select
      End If
      ' Start and stop are stored as Single, so the Double distances are narrowed by CSng below.
      With loTable.Columns.Add("LocationStart", GetType(Single))
        .Caption = Strings.LocationStart + lsBreak + Workspace.Project.LocationText
        .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)
      End With
      With loTable.Columns.Add("LocationStop", GetType(Single))
        .Caption = Strings.LocationStop + lsBreak + Workspace.Project.LocationText
        .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)
      End With

      'Direction column
      loTable.Columns.Add("Direction", GetType(ListItem(Of eGrindingDirection))).Caption = Strings.GrindingDirection

      'Head height column
      If aoAnalysis.UsingMetric Then
        ' Head height uses 0 decimals in millimeters and 2 in inches. The unit choice follows the
        ' analysis's UsingMetric, not the project setting.
        lsHeadSize = Strings.HeadHeight + lsBreak + UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameParantheses)
        loFormat = Utils.CreateNumberFormatInfo(0)
      Else
        lsHeadSize = Strings.HeadHeight + lsBreak + UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameParantheses)
        loFormat = Utils.CreateNumberFormatInfo(2)
      End If
      With loTable.Columns.Add("HeadHeight", GetType(Single))
        .Caption = lsHeadSize
        .ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)
      End With

      'Warning column
      loTable.Columns.Add("Warning", GetType(String)).Caption = Strings.Warning

      'Key column
      loTable.Columns.Add("Key", GetType(String))

      'Length column
      If aoAnalysis.UsingMetric Then
        lsHeadSize = Strings.Length + lsBreak + UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameParantheses)
      Else
        lsHeadSize = Strings.Length + lsBreak + UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameParantheses)
      End If
      ' Length is stored as pre-formatted text, so it sorts as a string rather than as a number.
      loTable.Columns.Add("Length", GetType(String)).Caption = lsHeadSize

      'Add the rows of the listbox/grid to the table
      If aoAnalysis.Analyzed AndAlso aoAnalysis.SelectedGrindingStrategy IsNot Nothing Then
        ' Every location's StartIndex and StopIndex are sample indices into the file of the first
        ' selected profile, expanded with the analysis's read-only file setting.
        loFile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File
        For Each loLocation In aoAnalysis.SelectedGrindingStrategy.GrindingLocations
          loRow = loTable.Rows.Add()

          'Locked column
          loRow(0) = loLocation.Enabled.GetValue

          'Start/Stop
          Dim lfStart As Double
          Dim lfStop As Double
          If Workspace.Project.UsingMileposts.GetValue Then
            ' With mileposts on, the start and stop columns show milepost values; otherwise they
            ' show Distance in the project's own unit.
            lfStart = loFile.Mileposts.GetValue(loLocation.StartIndex.GetValue)
            lfStop = loFile.Mileposts.GetValue(loLocation.StopIndex.GetValue)
          Else
            lfStart = loFile.Distance.GetValue(loLocation.StartIndex.GetValue)
            lfStop = loFile.Distance.GetValue(loLocation.StopIndex.GetValue)
          End If
          loRow(1) = CSng(lfStart)
          loRow(2) = CSng(lfStop)

          'Direction
          loRow(3) = New ListItem(Of eGrindingDirection)(loLocation.Direction.ToString, loLocation.Direction.GetValue)

          'Head Height
          loRow(4) = loLocation.HeadHeight.GetValue

          'Warning
          If loLocation.DeepGrindingWarning.GetValue Then
            ' Every row gets text in the Warning column, either the deep grinding warning or
            ' NotApplicable, so the column is never empty.
            loRow(5) = Strings.DeepGrinding
          Else
            loRow(5) = Strings.NotApplicable
          End If

          'Key
          loRow(6) = loLocation.Key

          'Start/stop
          If aoAnalysis.UsingMetric Then
            ' Length is always taken from Distance in meters or feet, even when start and stop
            ' show mileposts. For example, a start of 1500.0 m and a stop of 1523.4 m give
            ' "23.40", shown as "23,40" in a culture that uses a decimal comma.
            lfStart = loFile.Distance.GetValue(loLocation.StartIndex.GetValue, eUnit.Meters)
            lfStop = loFile.Distance.GetValue(loLocation.StopIndex.GetValue, eUnit.Meters)
          Else
            lfStart = loFile.Distance.GetValue(loLocation.StartIndex.GetValue, eUnit.Feet)
            lfStop = loFile.Distance.GetValue(loLocation.StopIndex.GetValue, eUnit.Feet)
          End If
          ' The format "0.00" always keeps two decimals, and the current culture picks the decimal
          ' separator.
          loRow(7) = (lfStop - lfStart).ToString("0.00", CultureInfo.CurrentCulture)
        Next
      End If

      Return loTable
    End Function

#End Region
  End Class
End Namespace

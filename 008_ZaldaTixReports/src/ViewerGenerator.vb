' Turns the viewer's selections and the project's data files into report files: a PDF with an
' optional chart and per-file tables, a plain-text table, an Excel workbook, and a KML document
' written to a caller's stream. CreateReport picks one of the three file exporters by report type.
' Each exporter saves into the given folder under a name from CreateFileName and returns a
' ReportResults holding the saved file and a status. The text and Excel exporters share the
' selections table from ViewerModels, while the PDF pulls per-file tables from ViewerTables,
' Events, Sections and Viewer.
Imports System.IO
Imports System.Linq
Imports System.Globalization
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Xml
Imports LORDATIX
Imports LORDATIX.Units
Imports LORDATIX.Profiles
Imports LORDATIX.Reports.PDF
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Languages

Public NotInheritable Class ViewerGenerator : Inherits ReportGenerator
  ''' <summary>
  ''' Registers the three summary formats this generator accepts; CreateReport handles exactly
  ''' these.
  ''' </summary>
  Sub New
    Me.AllowedReports.Add(eReportType.SummaryPDF)
    Me.AllowedReports.Add(eReportType.SummaryXLS)
    Me.AllowedReports.Add(eReportType.SummaryTXT)
  End Sub
  ''' <summary>
  ''' Unlisted report types yield Nothing rather than a ReportResults, so callers must check for it;
  ''' the PDF branch receives only the viewer, while the other two take the whole project.
  ''' </summary>
  Public Overrides Function CreateReport(ByVal aoProject As Project, ByVal aiType As eReportType, ByVal asFolder As String) As ReportResults
    Select Case aiType
      Case eReportType.SummaryTXT : Return ToTextFiles(aoProject, asFolder)
      Case eReportType.SummaryXLS : Return ToExcel(aoProject, asFolder)
      Case eReportType.SummaryPDF : Return ToPDF(aoProject.Viewer, asFolder)
      Case Else : Return Nothing
    End Select
  End Function
  ''' <summary>
  ''' For a project titled "North" the result is "North - " followed by the localized viewer
  ''' caption; callers append the extension.
  ''' </summary>
  Public Shared Function CreateFileName(ByVal asProjectName As String) As String
    Return asProjectName & " - " & Strings.Viewer
  End Function
  Private Shared Function ToPDF(ByVal aoViewer As Viewer, ByVal asFolder As String) As ReportResults
    Dim liIndex As Integer
    Dim lsFileName As String
    Dim loPdf As PdfDocument = Nothing
    Dim loTable As PdfTable = Nothing
    Dim loChart As ChartEx = Nothing
    Dim loTable2 As DataTable = Nothing
    Dim loResult As New ReportResults
    Try
      ' One chart and one grid-backed table are created once and reused for every file, so each
      ' section below rebinds DataSource between SuspendRedraw and ResumeRedraw.
      loChart = New ChartEx
      loTable = New PdfTable
      loTable.GridEx.AutoGenerateColumns = True
      loTable.GridEx.SetWidth(7)
      loTable.GridEx.AutoResize = False
      ' One fixed header row and no fixed columns, so Cols(0) below is the first data column.
      loTable.GridEx.Rows.Fixed = 1
      loTable.GridEx.Cols.Fixed = 0

      loPdf = New PdfDocument(0.5)
      loPdf.AddPage()

      loPdf.Title = Strings.ReportTitle
      loPdf.AddParagraph(Strings.Viewer, eStyle.Heading1, True)
      ' The chart appears only when at least one profile is selected; Count is tested as a
      ' Boolean, so zero means no chart.
      If aoViewer.SelectedProfiles.Count Then
        loChart.Reset()
        loChart.SetSize(7.25, 6)
        ViewerCharts.DrawChart(loChart, False, True)
        loPdf.MoveDown()
        loPdf.Move(0, 12)
        loPdf.AddImage(loChart.GetImage(ImageFormat.Png), True)
      End If

      For Each loFile In Workspace.Project.Files
        ' Page flow: with a chart, the first file starts on a new page after it; without one, it
        ' continues on the title page; every later file gets its own page.
        If liIndex = 0 Then
          If aoViewer.SelectedProfiles.Count = 0 Then
            loPdf.MoveDown()
          Else
            loPdf.AddPage()
          End If
        Else
          loPdf.AddPage()
        End If

        liIndex += 1

        loPdf.AddParagraph(loFile.Name, eStyle.Heading2, True)
        loPdf.MoveDown()

        loPdf.AddParagraph(Strings.Profiles, eStyle.Heading3, True)
        loTable.GridEx.SuspendRedraw()
        loTable.GridEx.DataSource = ViewerTables.CreateProfilesTable(loFile)
        loTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
        loTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
        ' The third column exists only when the first profile's location has a unit, see
        ' CreateProfilesTable.
        If loTable.GridEx.Cols.Count = 3 Then
          loTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
        End If

        loTable.GridEx.AutoSizeCols()
        loTable.GridEx.ResumeRedraw()
        loPdf.MoveDown()
        loPdf.AddTable(loTable.GridEx)

        loPdf.MoveDown()
        loPdf.AddParagraph(Strings.EditorDataInfo, eStyle.Heading3, True)
        loTable.GridEx.SuspendRedraw()
        loTable.GridEx.DataSource = ViewerTables.CreateDataInfoTable(loFile)
        loTable.GridEx.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
        loTable.GridEx.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
        loTable.GridEx.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop

        loTable.GridEx.AutoSizeCols()
        loTable.GridEx.ResumeRedraw()

        loPdf.MoveDown()
        loPdf.AddTable(loTable.GridEx)
        ' Events are printed only when markers exist and the built table has rows; loTable2 is
        ' kept afterwards for reuse by the properties table.
        If loFile.EventMarkers.Count Then
          loTable2 = Events.CreateEventsTable(loFile)

          If loTable2.Rows.Count Then
            loTable.GridEx.SuspendRedraw()
            loTable.GridEx.DataSource = loTable2
            ' Column 0 of the events and sections tables is hidden from the printed grid.
            loTable.GridEx.Cols(0).Visible = False
            loTable.GridEx.UpdateColumnFormats()
            loTable.GridEx.AutoSizeCols()
            loTable.GridEx.ResumeRedraw()

            loPdf.MoveDown()
            loPdf.AddParagraph(Strings.EventMarkers, eStyle.Heading3, True)
            loPdf.MoveDown()
            loPdf.AddTable(loTable.GridEx)
          End If
        End If

        loTable.GridEx.SuspendRedraw()
        loTable.GridEx.DataSource = Sections.CreateSectionsTable(loFile, True)
        loTable.GridEx.Cols(0).Visible = False
        loTable.GridEx.UpdateColumnFormats()
        loTable.GridEx.AutoSizeCols()
        loTable.GridEx.ResumeRedraw()

        loPdf.MoveDown()
        loPdf.AddParagraph(Strings.Sections, eStyle.Heading3, True)
        loPdf.MoveDown()
        loPdf.AddTable(loTable.GridEx)

        ' The DataTable is reused across files, so its rows, primary key and columns are cleared
        ' and CreatePropertiesDataTable fills an empty schema.
        If loTable2 Is Nothing Then
          loTable2 = New DataTable
          loTable2.Locale = CultureInfo.CurrentCulture
        Else
          loTable2.Clear()
          loTable2.PrimaryKey = Nothing
          loTable2.Columns.Clear()
        End If
        Viewer.CreatePropertiesDataTable(loTable2, loFile)
        ' Drops the fifth column of the properties table before printing; this relies on
        ' CreatePropertiesDataTable producing at least five columns.
        loTable2.Columns.RemoveAt(4)

        loTable.GridEx.SuspendRedraw()
        loTable.GridEx.DataSource = loTable2
        loTable.GridEx.AutoSizeCols()
        loTable.GridEx.ResumeRedraw()

        loPdf.MoveDown()
        loPdf.AddParagraph(Strings.EditorInfo, eStyle.Heading3, True)
        loPdf.MoveDown()

        loPdf.AddTable(loTable.GridEx)
        ' History is printed only when its text is non-empty; Length is tested as a Boolean.
        If loFile.DataHistory.Length Then
          loPdf.MoveDown()
          loPdf.AddParagraph(Strings.History, eStyle.Heading3, True)
          loPdf.MoveDown()
          loPdf.AddParagraph(loFile.DataHistory.GetValue, eStyle.Normal)
        End If

      Next

      ' Header and footers are set after every page has been added; the footers show the version
      ' on the left and the current local date and time in the "f" pattern (full date, short time)
      ' on the right.
      loPdf.AddHeader(Workspace.Project.Title, StringAlignment.Far)
      loPdf.AddFooter("ZaldaTix " & VersionText, StringAlignment.Near)
      loPdf.AddFooter(Date.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
      loPdf.AddFooters()
      lsFileName = Path.Combine(asFolder, CreateFileName(Workspace.Project.Title) & ".pdf")
      loPdf.Save(lsFileName)
      ' The file is recorded only after a successful save; on failure the status comes from
      ' HandleException and Files stays empty.
      loResult.Files.Add(lsFileName)
      loResult.Result = eReportStatus.Success
    Catch loEx As Exception
      loResult.Result = HandleException(loEx)
    Finally
      If Not loTable Is Nothing Then loTable.Dispose()
      If Not loChart Is Nothing Then loChart.Dispose()
      If Not loPdf Is Nothing Then loPdf.Dispose()
    End Try
    Return loResult
  End Function

  Private Shared Function ToTextFiles(ByVal aoProject As Project, ByVal asFolder As String) As ReportResults
    Dim lsFileName As String
    Dim loWriter As StreamWriter = Nothing
    Dim loResults As New ReportResults

    Try
      lsFileName = Path.Combine(asFolder, CreateFileName(Workspace.Project.Title) & ".txt")
      Dim loTable As ChartTable = ViewerModels.CreateSelectionsTable(aoProject)
      loWriter = New StreamWriter(lsFileName, False)
      loTable.ToTextWriter(loWriter)
      loWriter.Close()

      loResults.Files.Add(lsFileName)
      loResults.Result = eReportStatus.Success
    Catch loEx As Exception
      loResults.Result = HandleException(loEx)
    Finally
      ' After the normal Close in the Try block BaseStream is Nothing, so this closes the writer
      ' only when an exception skipped that Close.
      If Not loWriter Is Nothing AndAlso Not loWriter.BaseStream Is Nothing Then loWriter.Close()
    End Try
    Return loResults
  End Function
  Private Shared Function ToExcel(ByVal aoProject As Project, ByVal asFolder As String) As ReportResults
    Dim lsFileName As String
    Dim loExcel As OfficeOpenXml.ExcelPackage = Nothing
    Dim loSheet As OfficeOpenXml.ExcelWorksheet
    Dim loResults As New ReportResults

    Try
      loExcel = New OfficeOpenXml.ExcelPackage
      loSheet = loExcel.Workbook.Worksheets.Add(Strings.Viewer)

      ExcelHelpers.ChartTableToExcel(ViewerModels.CreateSelectionsTable(aoProject), loSheet)

      lsFileName = Path.Combine(asFolder, CreateFileName(aoProject.Title) & ".xlsx")
      loExcel.SaveAs(New FileInfo(lsFileName))

      loResults.Files.Add(lsFileName)
      loResults.Result = eReportStatus.Success
    Catch loEx As Exception
      loResults.Result = ExcelHelpers.HandleException(loEx)
    Finally
      If Not loExcel Is Nothing Then loExcel.Dispose()
    End Try

    Return loResults
  End Function

  ''' <summary>
  ''' Writes one KML Folder per selected file key, each holding the selected section's start and
  ''' stop, the file's route and its events, all sharing the single "route" style.
  ''' </summary>
  Public Shared Sub CreateKML(ByVal aoProject As Project, ByVal aoStream As Stream)
    Dim lsKey As String
    Dim loFile As DataFile
    Dim loKeys As IEnumerable(Of String) = aoProject.Viewer.SelectedProfiles.FileKeys
    Dim loWriter As XmlWriter

    loWriter = KML.CreateXmlWriter(aoStream)
    With loWriter
      .WriteStartElement("Document")
      .WriteElementString("name", aoProject.Title & " - " & Strings.Viewer)
      .WriteElementString("open", "1")
      KML.WriteStyle(loWriter, "route", Color.White, 6)
      For Each lsKey In loKeys
        loFile = aoProject.Files(lsKey)
        .WriteStartElement("Folder")
        .WriteElementString("name", loFile.Name)
        .WriteElementString("open", "0")

        ' The section used is the one recorded for this file in the viewer selection.
        KML.WriteSectionStartStop(loWriter, aoProject.Files(lsKey).Sections(aoProject.Viewer.SelectedProfiles.GetSectionKey(lsKey)))
        KML.WriteRoute(loWriter, loFile)
        KML.WriteEvents(loWriter, loFile)

        .WriteEndElement()
      Next

      ' Only Document was opened here, so the second end tag closes an element already open on the
      ' writer returned by KML.CreateXmlWriter.
      .WriteEndElement()
      .WriteEndElement()
      .Close()
    End With
  End Sub

End Class

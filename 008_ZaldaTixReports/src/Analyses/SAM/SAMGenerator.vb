' Writes the report files for one analysis taken from a project: a PDF summary, Excel workbooks,
' and plain text files. CreateReport picks ToTextFiles, ToExcel or ToPDF from the requested report
' type, and each fills a ReportResults with the paths it wrote and a status. Results are read by
' result type, by item number (Item1 for the left or only profile, Item2 for the right profile)
' and by a before/after grinding flag, then turned into ChartTable or DataTable objects for
' output. The PDF is built in sequence: ToPDF calls ResultsToPdf, which calls ContinuousToPdf,
' FixedIntervalToPdf and ComparisonToPdf, and all of them append to one PdfDocument in call order.
' CreateGrindingLocationsTable is public and also supplies the grinding table inside the PDF.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports LORDATIX.Properties
Imports LORDATIX.Profiles
Imports LORDATIX.Reports
Imports LORDATIX.Reports.PDF
Imports LORDATIX.Units
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Analyses.SAM

Namespace Analyses.SAM
    ''' <summary>
    ''' Exports reports for Short Arc (SA) analyses
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class SAMGenerator
        Inherits ReportGenerator

        ''' <summary>
        ''' CreateReport handles exactly the five types registered here. Any other eReportType
        ''' reaches its Case Else and returns Nothing instead of a ReportResults.
        ''' </summary>
        Public Sub New()
            AllowedReports.Add(eReportType.SummaryPDF)
            AllowedReports.Add(eReportType.SummaryXLS)
            AllowedReports.Add(eReportType.SummaryTXT)
            AllowedReports.Add(eReportType.DetailedXLS)
            AllowedReports.Add(eReportType.DetailedTXT)
        End Sub

#Region " Public Methods "
        ''' <summary>
        ''' Creates a report(s) based on the specifed analysis
        ''' </summary>
        ''' <param name="aoProject">Project containing analysis</param>
        ''' <param name="aiType">type of report to create</param>
        ''' <param name="asFolder">Path to the results folder</param>
        ''' <returns>Results object with success flag and file path</returns>
        ''' <remarks></remarks>
        Public Overrides Function CreateReport(aoProject As Project, aiType As eReportType, asFolder As String) As ReportResults

            'create results
            Dim loResult As ReportResults = New ReportResults

            'get analysis
            Dim loAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis = CType(aoProject.Analyses(eAnalysisType.SmoothnessAssurance), ZaldaTix.Common.Analyses.SAM.Analysis)

            ' DetailedTXT and SummaryTXT differ only in the detailed flag passed to ToTextFiles, and
            ' DetailedXLS and SummaryXLS differ only in the flag passed to ToExcel.
            Select Case aiType
                ' The Item1 pass always runs first. The Item2 pass runs only when the Item1 pass
                ' succeeded, so a failure on the left or only profile stops the right profile from
                ' being written at all.
                Case eReportType.DetailedTXT
                    ' ToTextFiles adds to loResult rather than replacing it, so Files gathers the
                    ' paths of both passes and Result ends as the status of the last pass that
                    ' ran.
                    ToTextFiles(loAnalysis, asFolder, True, eSAMResultItemNumber.Item1, loResult)
                    If loResult.Result = eReportStatus.Success Then
                        ' This checks every result key of any result type for Item2. One
                        ' right-profile entry of any kind is enough to start the second pass, and
                        ' ToTextFiles then checks each section for its own Item2 data.
                        If loAnalysis.Results.Any(Function(item) item.Key.ItemNumber = eSAMResultItemNumber.Item2) Then
                            ToTextFiles(loAnalysis, asFolder, True, eSAMResultItemNumber.Item2, loResult)
                        End If
                    End If
                    ' On a failed Item1 pass the returned object holds only the files written
                    ' before the exception and the status set by HandleException.
                    Return loResult

                ' One ToExcel call covers both profiles, because it writes left and right as
                ' separate worksheets inside each workbook, so no second item pass is needed.
                Case eReportType.DetailedXLS
                    ToExcel(loAnalysis, asFolder, True, loResult)
                    Return loResult

                ' ToPDF builds and returns its own ReportResults, so the loResult created above is
                ' discarded for this report type.
                Case eReportType.SummaryPDF
                    Return ToPDF(loAnalysis, asFolder)

                ' With the detailed flag False, ToTextFiles skips the chart-table, profile and
                ' comparison files and writes only the defect, histogram and fixed-interval files
                ' for each profile.
                Case eReportType.SummaryTXT
                    ToTextFiles(loAnalysis, asFolder, False, eSAMResultItemNumber.Item1, loResult)
                    If loResult.Result = eReportStatus.Success Then
                        If loAnalysis.Results.Any(Function(item) item.Key.ItemNumber = eSAMResultItemNumber.Item2) Then
                            ToTextFiles(loAnalysis, asFolder, False, eSAMResultItemNumber.Item2, loResult)
                        End If
                    End If
                    Return loResult

                ' With abDetailed False, ToExcel still writes the defects and histogram sheets and
                ' the fixed-interval workbook, but skips the charting sheets and the profile,
                ' profilograph and straightedge workbooks.
                Case eReportType.SummaryXLS
                    ToExcel(loAnalysis, asFolder, False, loResult)
                    Return loResult

                ' Callers get Nothing here, not a ReportResults with a failure status, so the
                ' return value must be checked before reading Files or Result.
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Collects before and after profiles for charting
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aiRideQualityIndex">index used for analysis of this data</param>
        ''' <param name="aoBeforeGrinding">traces and defects before grinding</param>
        ''' <param name="aoAfterGrinding">traces and defects after grinding</param>
        ''' <returns>chart table of the data</returns>
        ''' <remarks></remarks>
        Private Shared Function CollectContinuousProfiles(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aiRideQualityIndex As RideQualityIndex,
                                                          aoBeforeGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, aoAfterGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous) As ChartTable
            'get elevation units
            Dim lsElevationUnits As String = ""
            ' The RN index gets no unit suffix in the column titles. Every other index
            ' takes the unit of the before-grinding output.
            If aiRideQualityIndex <> RideQualityIndex.RN Then
                ' The unit is read only from the before-grinding output. The after-grinding column
                ' below reuses the same suffix and never reads its own unit.
                Dim loUnitID As eUnit = aoBeforeGrinding.OutputCropped.Unit.ID
                ' The formatted unit is appended straight after the index name with no separator
                ' added here, so any spacing or brackets come from the UnitFormat option.
                lsElevationUnits = UnitConversion.Units(loUnitID).ToString(UnitFormat.ShortNameSpaceAndParantheses)
            End If

            'create chart table to hold the data
            Dim loChartTable As New ChartTable()

            'get wavelength filtered profiles
            Dim loFilteredProfiles As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)

            'location values
            loChartTable.LeaveOutStatus = aoBeforeGrinding.LeaveOutStatusCropped.GetValues
            ' Column 0 is the location column. Its title comes from the workspace project's
            ' location text, whereas CreateProfilesTable takes it from the analysis unit
            ' information.
            loChartTable.Titles.Add(Workspace.Project.LocationText)
            ' Locations cover the first selected profile's file between the before-grinding
            ' result's uncropped start and stop indices. Both value columns are paired row by row
            ' against this single location column.
            loChartTable.Values.Add(GetLocations(loFilteredProfiles.File, aoBeforeGrinding.UncroppedStartIndex.GetValue, aoBeforeGrinding.UncroppedStopIndex.GetValue))

            'before data
            loChartTable.Titles.Add(Languages.Strings.NoGrinding & " - " & ZaldaTix.Common.RQIndexType.ToString(aiRideQualityIndex) & lsElevationUnits)
            ' Titles and Values are added in matching pairs, so Titles(i) always labels Values(i).
            ' Every added column must follow this pattern or the labels shift.
            loChartTable.Values.Add(aoBeforeGrinding.OutputCropped.GetValues)

            'after data
            If aoAfterGrinding IsNot Nothing Then
                ' The after-grinding column exists only when an after result was passed. Otherwise
                ' the table has two columns (location and before), and exporters must not expect a
                ' third.
                loChartTable.Titles.Add(Languages.Strings.AfterGrinding & " - " & ZaldaTix.Common.RQIndexType.ToString(aiRideQualityIndex) & lsElevationUnits)
                loChartTable.Values.Add(aoAfterGrinding.OutputCropped.GetValues)
            End If

            ' The caller writes this table either to a worksheet through ChartTableToExcel2 or to
            ' a text file through ChartTableToText.
            Return loChartTable

        End Function

        ''' <summary>
        ''' exports the analysis to excel file(s)
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="asFolder">folder to save the file(s) into</param>
        ''' <param name="abDetailed">true = save spreadsheets for charting; false = save keys only</param>
        ''' <param name="aoResult">results object filled with info after execution</param>
        ''' <remarks></remarks>
        Private Shared Sub ToExcel(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, asFolder As String, abDetailed As Boolean, aoResult As ReportResults)

            'origin file
            Dim loFile As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)

            ' One Try covers every workbook. A failure in one section stops the later ones, files
            ' saved before it stay listed in aoResult.Files, and Result comes from HandleException
            ' instead of Success.
            Try

#Region " Short and Long Continuous "

                ' The short-continuous workbook is created whenever short-continuous inputs are
                ' selected. Which sheets it holds depends on which Item1 and Item2 results exist.
                If aoAnalysis.SelectedShortContinuous IsNot Nothing Then

                    'destination file name
                    Dim lsFileName As String

                    'create the worksheet
                    Using loPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet
                        ' These two variables are reused, first for the left or only profile and
                        ' then for the right profile. Each block reassigns both before using them.
                        Dim loBefore As ZaldaTix.Common.Analyses.RQ.ResultsContinuous
                        Dim loAfter As ZaldaTix.Common.Analyses.RQ.ResultsContinuous

                        'create worksheet name
                        Dim lsProfileName As String
                        ' Having any Item2 short result means there are two profiles, so the first
                        ' set of sheets is labelled as the left profile. With one profile the name
                        ' stays empty, and ContinuousToExcel then uses its plain "Defects" and
                        ' histogram sheet names.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = ""
                        End If


                        '************************ LEFT PROFILE OR SINGLE PROFILE ********************************************
                        'get results before grinding
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.ShortContinuous)
                        ' The left or only profile is written only when before-grinding results
                        ' exist. The after result may be Nothing when no grinding was applied, and
                        ' the helpers then leave out the after-grinding data.
                        If loBefore IsNot Nothing Then

                            'get results after grinding
                            loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, True, eContinuousType.ShortContinuous)

                            ' The charting sheet is added before ContinuousToExcel runs, which
                            ' puts it ahead of that profile's defects and histogram sheets in the
                            ' workbook.
                            If abDetailed Then

                                'create worksheet for charting
                                Dim lsSheetName As String
                                ' A single profile has an empty profile name, and a worksheet
                                ' needs a non-empty name, so the generic Profile label is used
                                ' instead.
                                If String.IsNullOrEmpty(lsProfileName) Then
                                    lsSheetName = Languages.Strings.Profile
                                Else
                                    lsSheetName = lsProfileName
                                End If
                                ' Worksheet names must be unique within a package. The left sheet
                                ' names (Profile or LeftProfile plus suffixed variants) differ
                                ' from the right names built below, which keeps them distinct.
                                loWorksheet = loPackage.Workbook.Worksheets.Add(lsSheetName)
                                ' The short-continuous ride quality index is passed in. It decides
                                ' whether CollectContinuousProfiles adds a unit suffix to the
                                ' column titles.
                                ExcelHelpers.ChartTableToExcel2(CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedShortContinuous.RideQualityIndex,
                                                                                          loBefore, loAfter),
                                                                loWorksheet)

                            End If

                            'save other settings to spreadsheet
                            ContinuousToExcel(loPackage.Workbook.Worksheets, aoAnalysis, aoAnalysis.SelectedShortContinuous, loBefore, loAfter, lsProfileName)

                        End If

                        '************************ RIGHT PROFILE ********************************************
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.ShortContinuous)
                        ' This is the right-profile pass. It is skipped whenever RQContinuous
                        ' gives Nothing for Item2, which is the case for single-profile data.
                        If loBefore IsNot Nothing Then

                            'get results after grinding
                            loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, True, eContinuousType.ShortContinuous)

                            ' The right profile is always named explicitly, so its sheets become
                            ' RightProfile, "RightProfile - Defects" and "RightProfile -
                            ' Histogram" (localized).
                            lsProfileName = Languages.Strings.RightProfile

                            'save data for charting
                            If abDetailed Then

                                'create worksheet for charting
                                lsFileName = Languages.Strings.RightProfile
                                ' At this point lsFileName temporarily holds a worksheet name. It
                                ' is overwritten with the real output path before the package is
                                ' saved.
                                loWorksheet = loPackage.Workbook.Worksheets.Add(lsFileName)
                                ExcelHelpers.ChartTableToExcel2(CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedShortContinuous.RideQualityIndex,
                                                                                          loBefore, loAfter),
                                                                loWorksheet)

                            End If

                            'save other settings to spreadsheet
                            ContinuousToExcel(loPackage.Workbook.Worksheets, aoAnalysis, aoAnalysis.SelectedShortContinuous, loBefore, loAfter, lsProfileName)

                        End If


                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, Languages.Strings.ShortContinuous, "xlsx")
                        ' SaveAs writes every worksheet added above into one file. The path is
                        ' built from the folder, the analysis type, the first selected profile and
                        ' the ShortContinuous label, with an xlsx extension.
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        ' The path is recorded only after SaveAs returns. A save that throws
                        ' leaves it out of Files, and control jumps to the Catch.
                        aoResult.Files.Add(lsFileName)

                    End Using
                End If

                ' This block mirrors the short-continuous one, but uses ContinuousLong keys,
                ' LongContinuous results and the long-continuous inputs, and writes a separate
                ' workbook named with the LongContinuous label.
                If aoAnalysis.SelectedLongContinuous IsNot Nothing Then

                    'destination file name
                    Dim lsFileName As String

                    'create the worksheet
                    Using loPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet
                        Dim loBefore As ZaldaTix.Common.Analyses.RQ.ResultsContinuous
                        Dim loAfter As ZaldaTix.Common.Analyses.RQ.ResultsContinuous

                        'create worksheet name
                        Dim lsProfileName As String
                        ' The naming rule is the same as for short continuous, except that the
                        ' presence check uses the ContinuousLong result type.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousLong, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = ""
                        End If

                        '************************ LEFT PROFILE OR SINGLE PROFILE ********************************************
                        'get results before grinding
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.LongContinuous)
                        ' When there are no Item1 long results, the left sheets are skipped and
                        ' only right-profile sheets, if any, are written.
                        If loBefore IsNot Nothing Then

                            'get results after grinding
                            loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, True, eContinuousType.LongContinuous)

                            If abDetailed Then

                                'create worksheet for charting
                                Dim lsSheetName As String
                                If String.IsNullOrEmpty(lsProfileName) Then
                                    lsSheetName = Languages.Strings.Profile
                                Else
                                    lsSheetName = lsProfileName
                                End If
                                loWorksheet = loPackage.Workbook.Worksheets.Add(lsSheetName)
                                ' The long-continuous ride quality index is used here, so the unit
                                ' suffix rule follows the long inputs and not the short ones.
                                ExcelHelpers.ChartTableToExcel2(CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedLongContinuous.RideQualityIndex,
                                                                                          loBefore, loAfter),
                                                                loWorksheet)

                            End If

                            'save other settings to spreadsheet
                            ContinuousToExcel(loPackage.Workbook.Worksheets, aoAnalysis, aoAnalysis.SelectedLongContinuous, loBefore, loAfter, lsProfileName)

                        End If

                        '************************ RIGHT PROFILE ********************************************
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.LongContinuous)
                        ' As in the short block, the right-profile sheets are written only when
                        ' Item2 before-grinding long results exist.
                        If loBefore IsNot Nothing Then

                            'get results after grinding
                            loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, True, eContinuousType.LongContinuous)

                            lsProfileName = Languages.Strings.RightProfile

                            'save data for charting
                            If abDetailed Then

                                'create worksheet for charting
                                lsFileName = Languages.Strings.RightProfile
                                ' lsFileName again stands in for the worksheet name until the real
                                ' path is built below.
                                loWorksheet = loPackage.Workbook.Worksheets.Add(lsFileName)
                                ExcelHelpers.ChartTableToExcel2(CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedLongContinuous.RideQualityIndex,
                                                                                          loBefore, loAfter),
                                                                loWorksheet)

                            End If

                            'save other settings to spreadsheet
                            ContinuousToExcel(loPackage.Workbook.Worksheets, aoAnalysis, aoAnalysis.SelectedLongContinuous, loBefore, loAfter, lsProfileName)

                        End If

                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, Languages.Strings.LongContinuous, "xlsx")
                        ' The long-continuous workbook is saved under its own name, so it never
                        ' overwrites the short-continuous file.
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        aoResult.Files.Add(lsFileName)

                    End Using
                End If

#End Region

#Region " FIXED "

                'only create file if analysis contains Fixed data
                If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item1, False) Then

                    'destination file name
                    Dim lsFileName As String = ""

                    'create worksheet
                    Using loPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet

                        'create worksheet name
                        Dim lsProfileName As String
                        ' With a right profile present, the first fixed-interval sheet is named as
                        ' the left profile; otherwise it carries the FixedInterval label.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = Languages.Strings.FixedInterval
                        End If
                        ' The fixed-interval sheet is always created when Item1 data exists,
                        ' because the enclosing check guarantees that.
                        loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)

                        'generate table and save to spreadsheet
                        Using loTable As DataTable = Tables.CreateResultsFixedTable(aoAnalysis, " ", eSAMResultItemNumber.Item1)
                            ' A single space is passed where FixedIntervalToPdf passes
                            ' ControlChars.NewLine, so column captions stay on one line in the
                            ' spreadsheet. The Using block disposes the table once it has been
                            ' copied to the sheet.
                            ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                        End Using

                        'Repeat for right if necessary
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item2, False) Then

                            'create worksheet name
                            lsProfileName = Languages.Strings.RightProfile
                            ' The right sheet is added only when Item2 fixed data exists. Its
                            ' name, RightProfile, differs from the left sheet's name.
                            loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)

                            'generate table and save to spreadsheet
                            Using loTable As DataTable = Tables.CreateResultsFixedTable(aoAnalysis, " ", eSAMResultItemNumber.Item2)
                                ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                            End Using

                        End If

                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                      True, Languages.Strings.FixedInterval, "xlsx")

                        ' Both fixed-interval sheets, when present, go into one workbook named
                        ' with the FixedInterval label.
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        aoResult.Files.Add(lsFileName)
                    End Using
                End If

#End Region

#Region " Profiles "

                ' Profile, profilograph and straightedge workbooks are written only for detailed
                ' exports, and only when the first profile has results.
                If abDetailed AndAlso aoAnalysis.Results.ContainsKey(eSAMResultType.FilteredProfile, eSAMResultItemNumber.Item1, False) Then

                    'destination file name
                    Dim lsFileName As String = ""

                    'create the worksheet
                    Using loTempPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet

                        ' These variables are reused for the left and then the right profile. The
                        ' chart table is rebuilt for each profile before it is written.
                        Dim loResultBefore As WavelengthFilterResults
                        Dim loResultAfter As WavelengthFilterResults
                        Dim loChartTable As ChartTable

                        'create worksheet name based on right or left profile existing
                        Dim lsProfileName As String
                        ' The sheet is named the left profile when Item2 filtered results exist,
                        ' and Profile otherwise.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.FilteredProfile, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = Languages.Strings.Profile
                        End If

                        ' left profile or only one profile, or left and right filtered together
                        loResultBefore = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item1, False)
                        ' The after-grinding profile may be Nothing. CreateProfilesTable then
                        ' writes only the location and before-grinding elevation columns.
                        loResultAfter = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item1, True)
                        ' loFile is the first selected profile's file. Its locations are used for
                        ' both the left and right tables, each within that result's own index
                        ' range.
                        loChartTable = CreateProfilesTable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                        ' Leave-out status comes from the analysis selection here, unlike
                        ' CollectContinuousProfiles, which takes it from the cropped continuous
                        ' result.
                        loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                        loWorksheet = loTempPackage.Workbook.Worksheets.Add(lsProfileName)
                        ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)

                        ' right profile
                        loResultBefore = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item2, False)
                        ' The right-profile sheet is written only when Item2 filtered results
                        ' exist. Otherwise the workbook holds a single sheet.
                        If loResultBefore IsNot Nothing Then
                            loResultAfter = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item2, True)
                            loChartTable = CreateProfilesTable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                            loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                            lsProfileName = Languages.Strings.RightProfile
                            loWorksheet = loTempPackage.Workbook.Worksheets.Add(lsProfileName)
                            ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)
                        End If

                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, Languages.Strings.Profile, "xlsx")
                        ' The profile workbook is saved under the Profile label, apart from the
                        ' continuous and fixed-interval files.
                        loTempPackage.SaveAs(New FileInfo(lsFileName))
                        aoResult.Files.Add(lsFileName)

                    End Using
                End If

#End Region

#Region " Profilograph "

                ' Profilograph data is written only for detailed exports when Item1 results exist.
                ' CreateProfilographTable reads the before result directly, so this check is what
                ' keeps a Nothing result out of it.
                If abDetailed AndAlso aoAnalysis.Results.ContainsKey(eSAMResultType.Profilograph, eSAMResultItemNumber.Item1, False) Then

                    'destination file name
                    Dim lsFileName As String

                    'create the worksheet
                    Using loPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet

                        'left or single
                        Dim loResultBefore As ZaldaTix.Common.Analyses.PG.Result = aoAnalysis.Results.Profilograph(eSAMResultItemNumber.Item1, False)
                        Dim loResultAfter As ZaldaTix.Common.Analyses.PG.Result = aoAnalysis.Results.Profilograph(eSAMResultItemNumber.Item1, True)
                        ' The left table is built before the sheet name is chosen. The order makes
                        ' no difference, because the table does not depend on the sheet.
                        Dim loChartTable As ChartTable = CreateProfilographTable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                        loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                        Dim lsProfileName As String
                        ' With Item2 present, this sheet is named the left profile; otherwise it
                        ' uses the AnalysisProfilograph label.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.Profilograph, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = Languages.Strings.AnalysisProfilograph
                        End If
                        loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)
                        ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)

                        'right profile
                        loResultBefore = aoAnalysis.Results.Profilograph(eSAMResultItemNumber.Item2, False)
                        ' The right-profile profilograph sheet follows only when Item2
                        ' before-grinding results exist.
                        If loResultBefore IsNot Nothing Then
                            loResultAfter = aoAnalysis.Results.Profilograph(eSAMResultItemNumber.Item2, True)
                            loChartTable = CreateProfilographTable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                            loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                            lsProfileName = Languages.Strings.RightProfile
                            loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)
                            ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)
                        End If

                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, Languages.Strings.AnalysisProfilograph, "xlsx")
                        ' The file is named with the AnalysisProfilograph label, so it sits beside
                        ' the other workbooks of this export.
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        aoResult.Files.Add(lsFileName)

                    End Using
                End If

#End Region

#Region " Straightedge "

                ' The straightedge section follows the same pattern as the profilograph one:
                ' detailed exports only, and only when Item1 results exist, because CreateRSETable
                ' reads the before result directly.
                If abDetailed AndAlso aoAnalysis.Results.ContainsKey(eSAMResultType.RollingStraightedge, eSAMResultItemNumber.Item1, False) Then

                    'destination file name
                    Dim lsFileName As String

                    'create the worksheet
                    Using loPackage As New OfficeOpenXml.ExcelPackage

                        'temp variable
                        Dim loWorksheet As OfficeOpenXml.ExcelWorksheet

                        'left or single
                        Dim loResultBefore As ZaldaTix.Common.Analyses.RSE.Result = aoAnalysis.Results.Straightedge(eSAMResultItemNumber.Item1, False)
                        Dim loResultAfter As ZaldaTix.Common.Analyses.RSE.Result = aoAnalysis.Results.Straightedge(eSAMResultItemNumber.Item1, True)
                        Dim loChartTable As ChartTable = CreateRSETable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                        loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                        Dim lsProfileName As String
                        ' The sheet name is the left profile when Item2 straightedge results
                        ' exist, otherwise the AnalysisStraightedge label.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.RollingStraightedge, eSAMResultItemNumber.Item2, False) Then
                            lsProfileName = Languages.Strings.LeftProfile
                        Else
                            lsProfileName = Languages.Strings.AnalysisStraightedge
                        End If
                        loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)
                        ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)

                        'right profile
                        loResultBefore = aoAnalysis.Results.Straightedge(eSAMResultItemNumber.Item2, False)
                        ' The right straightedge sheet is written only when Item2 before-grinding
                        ' results exist.
                        If loResultBefore IsNot Nothing Then
                            loResultAfter = aoAnalysis.Results.Straightedge(eSAMResultItemNumber.Item2, True)
                            loChartTable = CreateRSETable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                            loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus
                            lsProfileName = Languages.Strings.RightProfile
                            loWorksheet = loPackage.Workbook.Worksheets.Add(lsProfileName)
                            ExcelHelpers.ChartTableToExcel2(loChartTable, loWorksheet)
                        End If

                        'save the file
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, Languages.Strings.AnalysisStraightedge, "xlsx")
                        ' The straightedge workbook is saved under the AnalysisStraightedge label.
                        loPackage.SaveAs(New FileInfo(lsFileName))
                        aoResult.Files.Add(lsFileName)

                    End Using
                End If

#End Region

                ' Success is reached only after every section has finished without throwing.
                aoResult.Result = eReportStatus.Success

            Catch oEx As Exception
                ' The status comes from ExcelHelpers.HandleException here, whereas the text and
                ' PDF paths use the base class HandleException.
                aoResult.Result = ExcelHelpers.HandleException(oEx)
            End Try

        End Sub

        ''' <summary>
        ''' saves the data to the the excel worksheet
        ''' </summary>
        ''' <param name="aWorksheets">excel workbook worksheets collection</param>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aInputs">inputs used for analyzing this data</param>
        ''' <param name="aBeforeGrinding">defects before grinding</param>
        ''' <param name="aAfterGrinding">defects after grinding</param>
        ''' <remarks></remarks>
        Private Shared Sub ContinuousToExcel(aWorksheets As OfficeOpenXml.ExcelWorksheets, aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aInputs As ZaldaTix.Common.Analyses.SAM.RideQualityInputs,
                                             aBeforeGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, aAfterGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, aProfileName As String)

            ' Nothing is written when there are no before-grinding results. The two Add calls
            ' below also need names that are not already used in the workbook.
            If aBeforeGrinding IsNot Nothing Then

                'create defects worksheet name
                Dim lsWorksheetName As String
                ' With no profile name (single profile) the sheet is just "Defects"; otherwise it
                ' is prefixed, for example "LeftProfile - Defects", so left and right sheets don't
                ' clash.
                If String.IsNullOrEmpty(aProfileName) Then
                    lsWorksheetName = "Defects"
                Else
                    lsWorksheetName = aProfileName & " - Defects"
                End If
                ' Both defect tables are written onto this one worksheet, the after-grinding table
                ' following the before-grinding one.
                Dim loWorksheet As OfficeOpenXml.ExcelWorksheet = aWorksheets.Add(lsWorksheetName)

                'add defects before grinding
                Using loTable As DataTable = Tables.CreateResultsContinuousTable(aoAnalysis, aBeforeGrinding, aInputs, " ")
                    ' Each table's name is set to its grinding state before saving, so the before
                    ' and after blocks on the shared sheet carry different names.
                    loTable.TableName = Languages.Strings.NoGrinding
                    ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                End Using

                'if available add defects after grinding
                If aAfterGrinding IsNot Nothing Then
                    ' The after-grinding table is added only when after results were passed.
                    ' Otherwise the sheet holds only the before-grinding defects.
                    Using loTable As DataTable = Tables.CreateResultsContinuousTable(aoAnalysis, aAfterGrinding, aInputs, " ")
                        loTable.TableName = Languages.Strings.AfterGrinding
                        ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                    End Using
                End If

                'create histogram worksheet name
                If String.IsNullOrEmpty(aProfileName) Then
                    ' The histogram sheet name follows the same prefix rule as the defects sheet,
                    ' but uses the localized Histogram label.
                    lsWorksheetName = Languages.Strings.Histogram
                Else
                    lsWorksheetName = aProfileName & " - " & Languages.Strings.Histogram
                End If
                loWorksheet = aWorksheets.Add(lsWorksheetName)

                'add histogram data
                Using loTable As DataTable = Tables.CreateHistogramTable(aInputs, aBeforeGrinding.HistogramResults, aAfterGrinding?.HistogramResults, " ")
                    ' The null-conditional access passes Nothing for the after-grinding histogram
                    ' when there is no after result, instead of throwing, so one table serves both
                    ' cases.
                    ExcelHelpers.SaveDataTableToExcel(loTable, loWorksheet)
                End Using

            End If

        End Sub

        ''' <summary>
        ''' exports the analysis to text file(s)
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="asFolder">folder to save the file(s) into</param>
        ''' <param name="abDetailed">true = save all results; false = save keys only</param>
        ''' <param name="aiItemNumber">which results to export data for (left, right, both)</param>
        ''' <param name="aoResult">results object filled with info after execution</param>
        ''' <remarks></remarks>
        Private Shared Sub ToTextFiles(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, asFolder As String, abDetailed As Boolean,
                                       aiItemNumber As eSAMResultItemNumber, aoResult As ReportResults)

            ' All locals are declared outside the Try so that the Finally block can reach any
            ' table or writer left open by an exception.
            Dim lsFileName As String
            Dim lsProfileName As String = ""
            ' This holds the most recently built table. Each normal path disposes it after
            ' writing, and Finally disposes it again only to cover an exception thrown before that
            ' point.
            Dim loResultTable As DataTable = Nothing
            Dim loChartTable As ChartTable = Nothing
            ' Closing a StreamWriter clears its BaseStream. The Finally check therefore closes
            ' only a writer that an exception left open.
            Dim loStream As StreamWriter = Nothing

            'origin file
            Dim loFile As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)

            Try

#Region " Short Continuous "

                ' One call handles exactly one profile (the requested item number). CreateReport
                ' calls again with Item2 for the right profile.
                Dim loBefore As ZaldaTix.Common.Analyses.RQ.ResultsContinuous = aoAnalysis.Results.RQContinuous(aiItemNumber, False, eContinuousType.ShortContinuous)
                If loBefore IsNot Nothing Then

                    ' This is Nothing when no after-grinding short results exist for the item. The
                    ' histogram call below tolerates that, and the after-grinding defects file is
                    ' written only when the analysis is grinded.
                    Dim loAfter As ZaldaTix.Common.Analyses.RQ.ResultsContinuous = aoAnalysis.Results.RQContinuous(aiItemNumber, True, eContinuousType.ShortContinuous)

                    ' For example, with a right profile present and Item1 requested, the name is
                    ' "ShortContinuous - LeftProfile" (localized). With one profile it is just
                    ' "ShortContinuous". This name becomes the base of every file name in the
                    ' section.
                    If aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item2, False) Then
                        If aiItemNumber = eSAMResultItemNumber.Item1 Then
                            lsProfileName = Languages.Strings.ShortContinuous & " - " & Languages.Strings.LeftProfile
                        ElseIf aiItemNumber = eSAMResultItemNumber.Item2 Then
                            lsProfileName = Languages.Strings.ShortContinuous & " - " & Languages.Strings.RightProfile
                        End If
                    Else
                        lsProfileName = Languages.Strings.ShortContinuous
                    End If

                    ' The chart-table file is written only for detailed exports. Its file name is
                    ' the profile name alone.
                    If abDetailed Then
                        loChartTable = CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedShortContinuous.RideQualityIndex,
                                                                 loBefore, loAfter)
                        ' SelectedProfiles(0) and SelectedProfiles.First refer to the same
                        ' element. Both forms appear in this method for the base profile of the
                        ' file name.
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                          True, lsProfileName, "txt")
                        ' The False argument overwrites any existing file of that name instead of
                        ' appending to it.
                        loStream = New StreamWriter(lsFileName, False)
                        ChartTableToText(loChartTable, loStream)
                        ' The writer is closed before the path is recorded, so Files lists only
                        ' files whose content was flushed.
                        loStream.Close()
                        aoResult.Files.Add(lsFileName)
                    End If

                    'File for non-grinded
                    lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                      True, lsProfileName & " - Defects (" & Languages.Strings.NoGrinding & ")", "txt")
                    ' The defect table for the before-grinding result is written to a file named,
                    ' for example, "ShortContinuous - Defects (NoGrinding)" after localization.
                    loResultTable = Tables.CreateResultsContinuousTable(aoAnalysis, loBefore, aoAnalysis.SelectedShortContinuous, " ")
                    loStream = New StreamWriter(lsFileName, False)
                    SaveDataTableToStream(loResultTable, loStream)
                    loStream.Close()
                    loResultTable.Dispose()
                    aoResult.Files.Add(lsFileName)

                    'file for after grinding
                    If aoAnalysis.Grinded Then
                        ' The after-grinding defects file depends on the analysis Grinded flag,
                        ' not on loAfter itself. It gets the same base name with the AfterGrinding
                        ' label.
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, lsProfileName & " - Defects (" & Languages.Strings.AfterGrinding & ")", "txt")
                        loResultTable = Tables.CreateResultsContinuousTable(aoAnalysis, loAfter, aoAnalysis.SelectedShortContinuous, " ")
                        loStream = New StreamWriter(lsFileName, False)
                        SaveDataTableToStream(loResultTable, loStream)
                        loStream.Close()
                        loResultTable.Dispose()
                        aoResult.Files.Add(lsFileName)
                    End If

                    'file for histograms
                    lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                      True, lsProfileName & " - " & Languages.Strings.Histogram, "txt")
                    ' The histogram file combines before and optional after histograms in one
                    ' table, so there is one histogram file per profile and continuous type.
                    loResultTable = Tables.CreateHistogramTable(aoAnalysis.SelectedShortContinuous, loBefore.HistogramResults, loAfter?.HistogramResults, " ")
                    loStream = New StreamWriter(lsFileName, False)
                    SaveDataTableToStream(loResultTable, loStream)
                    loStream.Close()
                    loResultTable.Dispose()
                    aoResult.Files.Add(lsFileName)

                End If

#End Region

#Region " Long Continuous "

                ' loBefore, declared in the short-continuous region, is reused here because that
                ' Dim sits at Try-block scope.
                loBefore = aoAnalysis.Results.RQContinuous(aiItemNumber, False, eContinuousType.LongContinuous)
                If loBefore IsNot Nothing Then

                    ' A separate loAfter is declared, which is allowed because the earlier one was
                    ' scoped inside the short-continuous If block.
                    Dim loAfter As ZaldaTix.Common.Analyses.RQ.ResultsContinuous = aoAnalysis.Results.RQContinuous(aiItemNumber, True, eContinuousType.LongContinuous)

                    ' The naming rule matches the short section, keyed on ContinuousLong Item2 and
                    ' using the LongContinuous label.
                    If aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousLong, eSAMResultItemNumber.Item2, False) Then
                        If aiItemNumber = eSAMResultItemNumber.Item1 Then
                            lsProfileName = Languages.Strings.LongContinuous & " - " & Languages.Strings.LeftProfile
                        ElseIf aiItemNumber = eSAMResultItemNumber.Item2 Then
                            lsProfileName = Languages.Strings.LongContinuous & " - " & Languages.Strings.RightProfile
                        End If
                    Else
                        lsProfileName = Languages.Strings.LongContinuous
                    End If

                    ' For detailed exports the chart table is built with the long-continuous ride
                    ' quality index, which decides the unit suffix in the titles.
                    If abDetailed Then
                        loChartTable = CollectContinuousProfiles(aoAnalysis, aoAnalysis.SelectedLongContinuous.RideQualityIndex,
                                                                 loBefore, loAfter)
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                          True, lsProfileName, "txt")
                        loStream = New StreamWriter(lsFileName, False)
                        ChartTableToText(loChartTable, loStream)
                        loStream.Close()
                        aoResult.Files.Add(lsFileName)
                    End If

                    'File for non-grinded
                    lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                      True, lsProfileName & " - Defects (" & Languages.Strings.NoGrinding & ")", "txt")
                    ' The long-continuous defect table uses the long inputs, so thresholds and
                    ' segment settings follow the long selection.
                    loResultTable = Tables.CreateResultsContinuousTable(aoAnalysis, loBefore, aoAnalysis.SelectedLongContinuous, " ")
                    loStream = New StreamWriter(lsFileName, False)
                    SaveDataTableToStream(loResultTable, loStream)
                    loStream.Close()
                    loResultTable.Dispose()
                    aoResult.Files.Add(lsFileName)

                    'File for after grinding
                    If aoAnalysis.Grinded Then
                        ' As in the short section, the after-grinding long defects file depends
                        ' only on the Grinded flag.
                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles.First,
                                                          True, lsProfileName & " - Defects (" & Languages.Strings.AfterGrinding & ")", "txt")
                        loResultTable = Tables.CreateResultsContinuousTable(aoAnalysis, loAfter, aoAnalysis.SelectedLongContinuous, " ")
                        loStream = New StreamWriter(lsFileName, False)
                        SaveDataTableToStream(loResultTable, loStream)
                        loStream.Close()
                        loResultTable.Dispose()
                        aoResult.Files.Add(lsFileName)
                    End If

                    'file for histograms
                    lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                      True, lsProfileName & " - " & Languages.Strings.Histogram, "txt")
                    ' The long-continuous histogram uses the long inputs with the before and
                    ' optional after histogram results.
                    loResultTable = Tables.CreateHistogramTable(aoAnalysis.SelectedLongContinuous, loBefore.HistogramResults, loAfter?.HistogramResults, " ")
                    loStream = New StreamWriter(lsFileName, False)
                    SaveDataTableToStream(loResultTable, loStream)
                    loStream.Close()
                    loResultTable.Dispose()
                    aoResult.Files.Add(lsFileName)

                End If

#End Region

#Region " Fixed "

                ' The fixed-interval file is written only when the requested item has fixed data.
                ' The Item2 check below affects only the name.
                If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, aiItemNumber, False) Then

                    If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item2, False) Then
                        If aiItemNumber = eSAMResultItemNumber.Item1 Then
                            lsProfileName = Languages.Strings.FixedInterval & " - " & Languages.Strings.LeftProfile
                        ElseIf aiItemNumber = eSAMResultItemNumber.Item2 Then
                            lsProfileName = Languages.Strings.FixedInterval & " - " & Languages.Strings.RightProfile
                        End If
                    Else
                        lsProfileName = Languages.Strings.FixedInterval
                    End If

                    lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                      True, lsProfileName, "txt")
                    ' The single-space separator keeps captions on one line. The PDF path passes
                    ' ControlChars.NewLine instead.
                    loResultTable = Tables.CreateResultsFixedTable(aoAnalysis, " ", aiItemNumber)
                    loStream = New StreamWriter(lsFileName, False)
                    SaveDataTableToStream(loResultTable, loStream)
                    loStream.Close()
                    loResultTable.Dispose()
                    aoResult.Files.Add(lsFileName)

                End If

#End Region

#Region " Profile and Comparison "

                ' The profile and comparison files are written only for detailed exports. Summary
                ' exports stop after the fixed-interval file.
                If abDetailed Then

#Region " Profile "

                    ' Left and right naming here depends on whether FilteredProfile Item2 results
                    ' exist.
                    If aoAnalysis.Results.ContainsKey(eSAMResultType.FilteredProfile, eSAMResultItemNumber.Item2, False) Then
                        If aiItemNumber = eSAMResultItemNumber.Item1 Then
                            lsProfileName = Languages.Strings.Profile & " - " & Languages.Strings.LeftProfile
                        ElseIf aiItemNumber = eSAMResultItemNumber.Item2 Then
                            lsProfileName = Languages.Strings.Profile & " - " & Languages.Strings.RightProfile
                        End If
                    Else
                        lsProfileName = Languages.Strings.Profile
                    End If

                    Dim loResultBefore As WavelengthFilterResults = aoAnalysis.Results.Profile(aiItemNumber, False)
                    Dim loResultAfter As WavelengthFilterResults = aoAnalysis.Results.Profile(aiItemNumber, True)
                    ' The profile file is written only when a before-grinding filtered result
                    ' exists for the item. The after result may be Nothing, which gives a
                    ' two-column table.
                    If loResultBefore IsNot Nothing Then

                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                          True, lsProfileName, "txt")

                        loChartTable = CreateProfilesTable(loFile.File, loResultBefore, loResultAfter, aoAnalysis.UnitInfo)
                        ' Leave-out status is taken from the analysis selection, as in the Excel
                        ' profile workbook.
                        loChartTable.LeaveOutStatus = aoAnalysis.SelectionLeaveOutStatus

                        loStream = New StreamWriter(lsFileName, False)
                        ChartTableToText(loChartTable, loStream)
                        loStream.Close()
                        aoResult.Files.Add(lsFileName)

                    End If

#End Region

#Region " Comparison "

                    ' None and RawProfile produce no comparison file. A deviation band
                    ' comparison uses the profile results (see ComparisonToPdf), which are written
                    ' above.
                    Dim liComparisonType As ComparisonType.eComparisonType = aoAnalysis.ComparisonInputs.ComparisonType.GetValue
                    If liComparisonType <> ComparisonType.eComparisonType.None AndAlso
                        liComparisonType <> ComparisonType.eComparisonType.RawProfile Then

                        ' Only the profilograph and rolling straightedge types build a table here.
                        ' Each passes the before and after results for the requested item straight
                        ' to its table builder.
                        Select Case liComparisonType
                            Case ComparisonType.eComparisonType.Profilograph
                                loChartTable = CreateProfilographTable(loFile.File, aoAnalysis.Results.Profilograph(aiItemNumber, False),
                                                                            aoAnalysis.Results.Profilograph(aiItemNumber, True), aoAnalysis.UnitInfo)

                            Case ComparisonType.eComparisonType.RollingStraightedge
                                loChartTable = CreateRSETable(loFile.File, aoAnalysis.Results.Straightedge(aiItemNumber, False),
                                                                            aoAnalysis.Results.Straightedge(aiItemNumber, True), aoAnalysis.UnitInfo)
                        End Select

                        ' Comparison file names are built from the comparison type's text plus the
                        ' left or right label. Two-profile detection uses the FilteredProfile
                        ' result type, not the comparison's own type.
                        If aoAnalysis.Results.ContainsKey(eSAMResultType.FilteredProfile, eSAMResultItemNumber.Item2, False) Then
                            If aiItemNumber = eSAMResultItemNumber.Item1 Then
                                lsProfileName = aoAnalysis.ComparisonInputs.ComparisonType.ToString() & " - " & Languages.Strings.LeftProfile
                            ElseIf aiItemNumber = eSAMResultItemNumber.Item2 Then
                                lsProfileName = aoAnalysis.ComparisonInputs.ComparisonType.ToString() & " - " & Languages.Strings.RightProfile
                            End If
                        Else
                            lsProfileName = aoAnalysis.ComparisonInputs.ComparisonType.ToString()
                        End If

                        lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, aoAnalysis.SelectedProfiles(0),
                                                      True, lsProfileName, "txt")

                        ' Using closes the writer even if ChartTableToText throws, unlike the
                        ' manual Close pattern used above.
                        Using loWriter As New StreamWriter(lsFileName, False)
                            ChartTableToText(loChartTable, loWriter)
                        End Using
                        aoResult.Files.Add(lsFileName)

                    End If

#End Region

                End If

#End Region

                ' Success is set only when every section finished. Any exception leaves the
                ' status returned by HandleException.
                aoResult.Result = eReportStatus.Success

            Catch oEx As Exception
                ' The exception is turned into a status by the base handler. Files already written
                ' stay listed in aoResult.Files.
                aoResult.Result = HandleException(oEx)
            Finally
                ' This disposes a table left undisposed by an exception. On the normal path it
                ' disposes the last table a second time, which DataTable allows.
                If loResultTable IsNot Nothing Then
                    loResultTable.Dispose()
                End If
                If loStream IsNot Nothing AndAlso loStream.BaseStream IsNot Nothing Then
                    loStream.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Exports the analysis to pdf file
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="asFolder">folder to save file into</param>
        ''' <returns>results object filled with info after execution</returns>
        ''' <remarks></remarks>
        Private Shared Function ToPDF(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, asFolder As String) As ReportResults

            ' The disposable objects are declared outside the Try so that Finally can dispose
            ' whichever of them were created.
            Dim lsFileName As String
            Dim loPDF As PdfDocument = Nothing
            Dim loTable As PdfTable = Nothing
            Dim loChart As ChartEx = Nothing
            ' A new result object is made here, separate from the one CreateReport builds, and it
            ' is returned even when the export fails.
            Dim loResult As New ReportResults

            Try
                'create chart
                loChart = New ChartEx()

                'create table
                loTable = New PdfTable()
                ' loGrid is the grid owned by loTable. It is reused for the selection, leave-out
                ' and grinding tables, with its data source replaced each time.
                Dim loGrid As GridEx = loTable.GridEx

                'create pdf document, cm margins
                loPDF = New PdfDocument(0.5F)

                'add first page
                loPDF.AddPage()

                'add title to the pdf
                loPDF.Title = Languages.Strings.ReportTitle
                ' The first page opens with the report title and an analysis heading. Later
                ' sections add pages themselves where they need a fresh page.
                loPDF.AddParagraph(Languages.Strings.Analysis & ": " & Languages.Strings.AnalysisSA, eStyle.Heading1, True)
                loPDF.MoveDown()

                'copy selection table to pdf
                loPDF.AddParagraph(Languages.Strings.Selections, eStyle.Normal, True)
                ' SuspendRedraw and ResumeRedraw bracket the setup, so the grid is measured once
                ' after all settings and data are in place.
                loGrid.SuspendRedraw()
                loGrid.AutoGenerateColumns = True
                loGrid.SetWidth(7)
                loGrid.AutoResize = False
                ' One fixed row makes the first row a header. Zero fixed columns keep the first
                ' data column from being treated as a row header.
                loGrid.Rows.Fixed = 1
                loGrid.Cols.Fixed = 0
                ' The data source is set before AutoSizeCols and AutoSizeHeight, so sizes are
                ' measured on the real selection content.
                loGrid.DataSource = Tables.CreateSelectionTable(aoAnalysis)
                loGrid.AutoSizeCols()
                loGrid.AutoSizeHeight()
                loGrid.ResumeRedraw()
                loPDF.MoveDown()
                ' The selection table is added to the PDF here, before the same grid is cleared
                ' and reloaded with leave-out data below.
                loPDF.AddTable(loTable.GridEx)

                'copy leave-outs to pdf
                If aoAnalysis.ExcludeLeaveOuts Then

                    'create leave-outs table
                    Dim loProfile As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
                    ' Leave-outs are read for the first selected profile's file and section. The
                    ' Using block disposes the table after it has been rendered into the PDF.
                    Using loLeaveOuts As DataTable = RQ.RQGenerator.WriteLeaveOutsToTable(loProfile.File, loProfile.Section)

                        ' With no leave-out rows, neither the heading nor the table is added, and
                        ' the grid keeps its selection data.
                        If loLeaveOuts.Rows.Count > 0 Then

                            loGrid.SuspendRedraw()
                            ' Clearing the content removes the selection data before the grid is
                            ' bound to the leave-out table.
                            loGrid.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
                            loGrid.DataSource = loLeaveOuts
                            loGrid.UpdateColumnFormats()
                            loGrid.AutoSizeCols()
                            loGrid.AutoSizeHeight()
                            loGrid.ResumeRedraw()

                            'add leave outs
                            loPDF.MoveDown()
                            loPDF.AddParagraph(Languages.Strings.LeaveOuts, eStyle.Normal, True)

                            loPDF.MoveDown()
                            loPDF.AddTable(loGrid)
                        End If

                    End Using
                End If

                'results
                If aoAnalysis.Analyzed Then
                    ' ResultsToPdf checks Analyzed again itself. The check here only skips the
                    ' call.
                    ResultsToPdf(aoAnalysis, loPDF)
                End If

                'grinding
                If aoAnalysis.Grinded Then

                    ' The grinding section reads everything from the selected strategy. It is
                    ' reached only when the analysis is grinded.
                    Dim loStrategy As GrindingStrategy = aoAnalysis.SelectedGrindingStrategy

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.GrindingStrategy & ": " & loStrategy.Name.ToString(), eStyle.Normal, True)

                    loPDF.MoveDown()
                    ' The caption is the label followed by the depth's formatted unit and then ":
                    ' value", for example "MaxGrindingDepth (in): 0.25" after localization.
                    loPDF.AddParagraph(Languages.Strings.MaxGrindingDepth & loStrategy.MaxGrindingDepth.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                           loStrategy.MaxGrindingDepth.ToString(), eStyle.Normal)

                    loPDF.MoveDown()
                    ' Total grinding length is shown in meters or feet depending on the project
                    ' metric setting, converted by ToString with the chosen unit.
                    If Workspace.Project.UsingMetric.GetValue Then
                        loPDF.AddParagraph(Languages.Strings.TotalGrinded & UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                               loStrategy.TotalGrindingLength.ToString(eUnit.Meters), eStyle.Normal)
                    Else
                        loPDF.AddParagraph(Languages.Strings.TotalGrinded & UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                               loStrategy.TotalGrindingLength.ToString(eUnit.Feet), eStyle.Normal)
                    End If

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.Grinder, eStyle.Normal, True)

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.HeadPosition & ": " & loStrategy.Grinder.HeadPosition.ToString.ToString(), eStyle.Normal)

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.Wheelbase & loStrategy.Grinder.Wheelbase.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                           loStrategy.Grinder.Wheelbase.ToString(), eStyle.Normal)

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.TandemSpread & loStrategy.Grinder.TandemSpread.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                           loStrategy.Grinder.TandemSpread.ToString(), eStyle.Normal)

                    loPDF.MoveDown()
                    loPDF.AddParagraph(Languages.Strings.ShortCutoffWavelength & loStrategy.Grinder.ShortWavelengthCutoff.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) &
                                           ": " & loStrategy.Grinder.ShortWavelengthCutoff.ToString(), eStyle.Normal)

                    'copy grinding locations table to pdf from results screen
                    loGrid.Styles.Fixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    ' Reset clears the table before the grid is loaded with grinding locations.
                    ' The grid's fixed-row style alignment is set just before this.
                    loGrid.SuspendRedraw()
                    loTable.Reset()
                    loGrid.AutoGenerateColumns = True
                    loGrid.SetWidth(7.5F)
                    loGrid.AutoResize = False
                    loGrid.Rows.Fixed = 1
                    loGrid.Cols.Fixed = 0
                    ' Passing True makes the column captions break onto a second line, which suits
                    ' the narrow PDF layout.
                    loGrid.DataSource = CreateGrindingLocationsTable(aoAnalysis, True)

                    'set column data type and text alignment
                    loGrid.Cols(0).DataType = GetType(String)
                    ' Column indexes follow the column order built in
                    ' CreateGrindingLocationsTable: 0 enabled, 1 start, 2 stop, 3 direction, 4
                    ' head height, 5 warning, 6 key, 7 length.
                    loGrid.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterTop
                    loGrid.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    loGrid.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    loGrid.Cols(3).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftTop
                    loGrid.Cols(4).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                    loGrid.Cols(5).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                    'hide the Key Column
                    loGrid.Cols(6).Visible = False
                    ' Column 7 is the segment length. It is right-aligned like the other numeric
                    ' columns.
                    loGrid.Cols(7).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop

                    loGrid.UpdateColumnFormats()
                    loGrid.AutoSizeCols()
                    ' AutoSizeRow(0) sizes the header row, which needs the extra height for the
                    ' two-line captions.
                    loGrid.AutoSizeRow(0)
                    loGrid.ResumeRedraw()
                    loPDF.MoveDown()
                    loPDF.AddTable(loGrid)

                    'add grinding profile chart
                    loChart.Reset()
                    ' The chart is reset and sized before each drawing, because the same ChartEx
                    ' is reused for every image in this method.
                    loChart.SetSize(7.5F, 4.5F)
                    Dim loGrindingChart As New GrindingProfileChart
                    loGrindingChart.Draw(aoAnalysis, loChart, True)
                    loPDF.MoveDown()
                    ' Each image is placed after moving down and then offsetting vertically by 12,
                    ' the same spacing used for the other charts in this class.
                    loPDF.Move(0, 12)
                    ' The chart is turned into a PNG image at this moment, so redrawing the chart
                    ' afterwards does not change the image already in the PDF.
                    loPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    'plot short continuous chart in pdf
                    If aoAnalysis.SelectedShortContinuous IsNot Nothing Then

                        'draw seglines chart
                        loChart.Reset()
                        ' The short-continuous grinding chart is drawn only when short-continuous
                        ' inputs are selected.
                        loChart.SetSize(7.5F, 4.5F)
                        Dim loShortContinuousChart As New GrindingShortContinuousChart
                        loShortContinuousChart.Draw(loChart, True, aoAnalysis, aoAnalysis.UnitInfo)
                        loPDF.MoveDown()
                        loPDF.Move(0, 12)
                        loPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    End If

                    'plot long continuous chart in pdf
                    If aoAnalysis.SelectedLongContinuous IsNot Nothing Then

                        'draw seglines chart
                        loChart.Reset()
                        ' The long-continuous grinding chart follows the same pattern when
                        ' long-continuous inputs are selected.
                        loChart.SetSize(7.5F, 4.5F)
                        Dim loLongContinuousChart As New GrindingLongContinuousChart
                        loLongContinuousChart.Draw(loChart, True, aoAnalysis, aoAnalysis.UnitInfo)
                        loPDF.MoveDown()
                        loPDF.Move(0, 12)
                        loPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    End If

                End If

                ' The header and footers are added after all content. AddFooters is called only
                ' after both footer entries are registered.
                loPDF.AddHeader(Workspace.Project.Title, StringAlignment.Far)
                loPDF.AddFooter("ZaldaTix " & VersionText, StringAlignment.Near)
                ' The footer date uses the "f" format (full date, short time) in the current
                ' culture.
                loPDF.AddFooter(DateTime.Now.ToString("f", CultureInfo.CurrentCulture), StringAlignment.Far)
                loPDF.AddFooters()

                'save the pdf
                lsFileName = CreateResultFilename(asFolder, eAnalysisType.SmoothnessAssurance, Languages.Strings.Results, "pdf")
                ' The result file name has no profile part, unlike the Excel and text outputs, and
                ' ends with the pdf extension.
                loPDF.Save(lsFileName)
                loResult.Files.Add(lsFileName)
                ' Success is set only after Save returns. On failure Files stays empty, because
                ' the path is added after the save.
                loResult.Result = eReportStatus.Success

            Catch oEx As Exception
                ' Any exception from the nested PDF helpers that does not handle its own ends up
                ' here, becomes the returned status, and stops the save.
                loResult.Result = HandleException(oEx)

            Finally
                ' The table, chart and document are disposed on both the success and the failure
                ' path.
                If loTable IsNot Nothing Then
                    loTable.Dispose()
                End If
                If loChart IsNot Nothing Then
                    loChart.Dispose()
                End If
                If loPDF IsNot Nothing Then
                    loPDF.Dispose()
                End If
            End Try

            Return loResult

        End Function

        ''' <summary>
        ''' saves results tables and charts into the pdf
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aoPDF">pdf to add the results to</param>
        ''' <remarks></remarks>
        Private Shared Sub ResultsToPdf(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aoPDF As PdfDocument)


            ' Analyzed is checked here as well as in each nested helper, so each of them can be
            ' called on its own.
            If aoAnalysis.Analyzed Then

                'Add page for results
                aoPDF.AddPage()
                ' The results start on a new page titled Results. Each section below adds its own
                ' heading before its content.
                aoPDF.AddParagraph(Languages.Strings.Results, eStyle.Normal, True)

                Dim loBefore As ZaldaTix.Common.Analyses.RQ.ResultsContinuous
                Dim loAfter As ZaldaTix.Common.Analyses.RQ.ResultsContinuous

                If aoAnalysis.SelectedShortContinuous IsNot Nothing Then

                    ' Any Item2 short result means the short section is split into left and right
                    ' parts, each with its own heading.
                    Dim lbContainsMultipleProfiles As Boolean = aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousShort, eSAMResultItemNumber.Item2, False)
                    aoPDF.MoveDown()

                    If lbContainsMultipleProfiles Then
                        aoPDF.AddParagraph(Languages.Strings.ShortContinuous & " - " & Languages.Strings.LeftProfile, eStyle.Normal, True)
                    Else
                        aoPDF.AddParagraph(Languages.Strings.ShortContinuous, eStyle.Normal, True)
                    End If

                    loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.ShortContinuous)
                    loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, True, eContinuousType.ShortContinuous)
                    ' ContinuousToPdf writes nothing when the before-grinding result is Nothing,
                    ' so a missing Item1 result leaves only the heading.
                    ContinuousToPdf(aoAnalysis, aoPDF, aoAnalysis.SelectedShortContinuous, loBefore, loAfter)

                    If lbContainsMultipleProfiles Then

                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.ShortContinuous & " - " & Languages.Strings.RightProfile, eStyle.Normal, True)
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.ShortContinuous)
                        loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, True, eContinuousType.ShortContinuous)
                        ' The right-profile part reuses the same short inputs, with the Item2
                        ' before and after results.
                        ContinuousToPdf(aoAnalysis, aoPDF, aoAnalysis.SelectedShortContinuous, loBefore, loAfter)

                    End If
                End If

                If aoAnalysis.SelectedLongContinuous IsNot Nothing Then

                    ' The long-continuous section repeats the short pattern, with ContinuousLong
                    ' keys and the long inputs.
                    Dim lbContainsMultipleProfiles As Boolean = aoAnalysis.Results.ContainsKey(eSAMResultType.ContinuousLong, eSAMResultItemNumber.Item2, False)
                    aoPDF.MoveDown()

                    If lbContainsMultipleProfiles Then
                        aoPDF.AddParagraph(Languages.Strings.LongContinuous & " - " & Languages.Strings.LeftProfile, eStyle.Normal, True)
                    Else
                        aoPDF.AddParagraph(Languages.Strings.LongContinuous, eStyle.Normal, True)
                    End If

                    loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.LongContinuous)
                    loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, True, eContinuousType.LongContinuous)
                    ContinuousToPdf(aoAnalysis, aoPDF, aoAnalysis.SelectedLongContinuous, loBefore, loAfter)

                    If lbContainsMultipleProfiles Then

                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.LongContinuous & " - " & Languages.Strings.RightProfile, eStyle.Normal, True)
                        loBefore = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.LongContinuous)
                        loAfter = aoAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, True, eContinuousType.LongContinuous)
                        ContinuousToPdf(aoAnalysis, aoPDF, aoAnalysis.SelectedLongContinuous, loBefore, loAfter)

                    End If
                End If

                If aoAnalysis.SelectedFixedInterval IsNot Nothing Then

                    ' The fixed-interval section depends on SelectedFixedInterval, and its
                    ' left/right split depends on Item2 fixed results.
                    Dim lbContainsMultipleProfiles As Boolean = aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item2, False)
                    aoPDF.MoveDown()

                    If lbContainsMultipleProfiles Then
                        aoPDF.AddParagraph(Languages.Strings.FixedInterval & " - " & Languages.Strings.LeftProfile, eStyle.Normal, True)
                    Else
                        aoPDF.AddParagraph(Languages.Strings.FixedInterval, eStyle.Normal, True)
                    End If

                    ' The left part is written only when Item1 fixed data exists. The right part
                    ' relies on the Item2 flag alone.
                    If aoAnalysis.Results.ContainsKey(eSAMResultType.FixedInterval, eSAMResultItemNumber.Item1, False) Then
                        FixedIntervalToPdf(aoAnalysis, aoPDF, eSAMResultItemNumber.Item1)
                    End If

                    If lbContainsMultipleProfiles Then

                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.FixedInterval & " - " & Languages.Strings.RightProfile, eStyle.Normal, True)
                        ' The right profile's fixed-interval content follows its own heading.
                        FixedIntervalToPdf(aoAnalysis, aoPDF, eSAMResultItemNumber.Item2)

                    End If
                End If

                'add comparison results
                ComparisonToPdf(aoAnalysis, aoPDF)
            End If

        End Sub

        ''' <summary>
        ''' saves comparison results into the pdf
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aoPDF">pdf to add the results to</param>
        ''' <remarks></remarks>
        Private Shared Sub ComparisonToPdf(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aoPDF As PdfDocument)

            'Add comparison table and chart
            If aoAnalysis.Analyzed Then

                Dim loTable As PdfTable = Nothing
                Dim loChart As ChartEx = Nothing

                Try

                    ' The table's grid is set up here for layout, while the comparison content
                    ' added below is charts.
                    loTable = New PdfTable()
                    Dim loGrid As GridEx = loTable.GridEx
                    loGrid.AutoGenerateColumns = True
                    loGrid.Cols.Fixed = 0
                    loGrid.SetWidth(7.5F)

                    ' A comparison type of None adds no page. Every other type starts a new page
                    ' with a Comparison heading.
                    If aoAnalysis.ComparisonInputs.ComparisonType.GetValue <> ComparisonType.eComparisonType.None Then
                        Dim lSAMResultTypeComp As eSAMResultType

                        aoPDF.AddPage()
                        aoPDF.AddParagraph(Languages.Strings.Comparison, eStyle.Normal, True)

                        ' This maps the comparison type to the result type stored in Results:
                        ' Profilograph to Profilograph, RawProfile to FilteredProfile, and
                        ' RollingStraightedge to RollingStraightedge.
                        If aoAnalysis.ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.Profilograph Then
                            lSAMResultTypeComp = eSAMResultType.Profilograph
                        ElseIf aoAnalysis.ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.RawProfile Then
                            lSAMResultTypeComp = eSAMResultType.FilteredProfile
                        ElseIf aoAnalysis.ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.RollingStraightedge Then
                            lSAMResultTypeComp = eSAMResultType.RollingStraightedge
                            aoPDF.MoveDown()
                            ' Only the rolling straightedge comparison gets an extra straightedge
                            ' length line, written as the label, the unit, ":" and the value.
                            aoPDF.AddParagraph(Languages.Strings.StraightEdgeLength & aoAnalysis.ComparisonInputs.StraightedgeWheelbase.Unit.ToString &
                                               ":" & aoAnalysis.ComparisonInputs.StraightedgeWheelbase.ToString, eStyle.Normal)
                        End If

                        aoPDF.MoveDown()
                        ' The wavelength filter line is written for every comparison type other
                        ' than None.
                        aoPDF.AddParagraph(Languages.Strings.Filter & ":" & aoAnalysis.ComparisonInputs.WavelengthFilter.ToString, eStyle.Normal)

                        loChart = New ChartEx
                        loChart.Reset()
                        loChart.SetSize(7.5F, 5)
                        ' GetComparisons returns every comparison entry for the left or only
                        ' profile. DrawComparison puts all of them on one chart.
                        Dim loResults As IReadOnlyDictionary(Of SAMResultKey, TGClass) = aoAnalysis.Results.GetComparisons(lSAMResultTypeComp, eSAMResultItemNumber.Item1)
                        Charts.DrawComparison(loChart, aoAnalysis, loResults, True)
                        aoPDF.MoveDown()
                        aoPDF.Move(0, 12)
                        ' The left chart is turned into an image before the chart is drawn again
                        ' for the right profile.
                        aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                        loResults = aoAnalysis.Results.GetComparisons(lSAMResultTypeComp, eSAMResultItemNumber.Item2)
                        ' The right-profile comparison chart is added only when Item2 entries
                        ' exist. It redraws on the same chart object.
                        If loResults.Count > 0 Then
                            Charts.DrawComparison(loChart, aoAnalysis, loResults, True)
                            aoPDF.MoveDown()
                            aoPDF.Move(0, 12)
                            aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)
                        End If

                    End If

                Catch ex As Exception
                    ' The exception is handled here and not rethrown, so ToPDF still saves the
                    ' document without the comparison content. The status returned by
                    ' HandleException is not used.
                    HandleException(ex)

                Finally
                    ' Both the table and the chart are disposed whether or not drawing succeeded.
                    If loTable IsNot Nothing Then
                        loTable.Dispose()
                    End If
                    If loChart IsNot Nothing Then
                        loChart.Dispose()
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' saves fixed interval results into the pdf
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aoPDF">pdf to save results into</param>
        ''' <param name="aiItemNumber">fixed interval results for left, right, or both</param>
        ''' <remarks></remarks>
        Private Shared Sub FixedIntervalToPdf(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aoPDF As PdfDocument, aiItemNumber As eSAMResultItemNumber)

            ' add step 1 to the pdf
            If aoAnalysis.Analyzed Then

                Dim loTable As PdfTable = Nothing
                Dim loGrid As GridEx
                Dim loChart As ChartEx = Nothing

                Try
                    'create table and grid
                    loTable = New PdfTable()
                    loGrid = loTable.GridEx
                    ' AutoGenerateColumns lets the grid create its columns from the fixed-interval
                    ' DataTable assigned below.
                    loGrid.AutoGenerateColumns = True
                    loGrid.Cols.Fixed = 0
                    loGrid.SetWidth(7.5F)

                    'create a new chart
                    loChart = New ChartEx
                    loChart.Reset()
                    ' The chart is sized before DrawFixed, which receives the chart object to draw
                    ' into.
                    loChart.SetSize(7.5F, 5)

                    'add fixed interval tables
                    'Parameters
                    aoPDF.MoveDown()
                    ' The baselength line is the label, the segment length's formatted unit and
                    ' then ": value".
                    aoPDF.AddParagraph(
                        Languages.Strings.Baselength &
                        aoAnalysis.SelectedFixedInterval.SegmentLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                        aoAnalysis.SelectedFixedInterval.SegmentLength.ToString, eStyle.Normal)

                    aoPDF.MoveDown()
                    ' A threshold without units gets no unit text, only ": value" after the label.
                    If aoAnalysis.SelectedFixedInterval.Threshold.HasUnits Then
                        aoPDF.AddParagraph(Languages.Strings.RQThreshold & aoAnalysis.SelectedFixedInterval.Threshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                            aoAnalysis.SelectedFixedInterval.Threshold.ToString, eStyle.Normal)
                    Else
                        aoPDF.AddParagraph(Languages.Strings.RQThreshold & ": " & aoAnalysis.SelectedFixedInterval.Threshold.ToString, eStyle.Normal)
                    End If

                    'fixed interval chart
                    Charts.DrawFixed(loChart, True, aiItemNumber)

                    aoPDF.MoveDown()
                    aoPDF.Move(0, 12)
                    ' The fixed-interval chart goes in above its table.
                    aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    loGrid.SuspendRedraw()
                    ' Passing ControlChars.NewLine splits the captions over two lines for the
                    ' narrow PDF columns, unlike the single space used for text and Excel output.
                    loGrid.DataSource = Tables.CreateResultsFixedTable(aoAnalysis, ControlChars.NewLine, aiItemNumber)
                    loGrid.UpdateColumnFormats()
                    ' Every column is right- and center-aligned, because the fixed-interval table
                    ' is shown as numbers.
                    For Each loColumn As C1.Win.C1FlexGrid.Column In loGrid.Cols
                        loColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    Next
                    loGrid.AutoSizeCols()
                    ' Only the header row is auto-sized, so the two-line captions fit.
                    loGrid.AutoSizeRow(0)
                    loGrid.ResumeRedraw()

                    'add table to pdf
                    aoPDF.MoveDown()
                    aoPDF.Move(0, 12)
                    aoPDF.AddTable(loGrid)

                Catch ex As Exception
                    ' The error is handled locally, so a failure on one profile's fixed-interval
                    ' content does not stop the rest of the PDF.
                    HandleException(ex)

                Finally
                    If loTable IsNot Nothing Then
                        loTable.Dispose()
                    End If
                    If loChart IsNot Nothing Then
                        loChart.Dispose()
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' saves continuous results into the pdf
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="aoPDF">pdf to save results into</param>
        ''' <param name="aInputs">inputs used in analyzing this data</param>
        ''' <param name="aBeforeGrinding">traces and defects before grinding</param>
        ''' <param name="aAfterGrinding">traces and defects after grinding</param>
        ''' <remarks></remarks>
        Private Shared Sub ContinuousToPdf(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, aoPDF As PdfDocument, aInputs As ZaldaTix.Common.Analyses.SAM.RideQualityInputs,
                                           aBeforeGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous, aAfterGrinding As ZaldaTix.Common.Analyses.RQ.ResultsContinuous)

            ' add step 1 to the pdf
            If aoAnalysis.Analyzed AndAlso
                aBeforeGrinding IsNot Nothing Then

                Dim loChart As ChartEx = Nothing
                Dim loTable As PdfTable = Nothing
                Dim loGrid As GridEx

                ' This Try has no Catch, so an exception here propagates to ToPDF's handler once
                ' Finally has disposed the chart and table.
                Try

                    'create a new chart and table
                    loChart = New ChartEx
                    loTable = New PdfTable()
                    loGrid = loTable.GridEx
                    loGrid.AutoGenerateColumns = True
                    loGrid.Cols.Fixed = 0
                    loGrid.SetWidth(7.5F)

                    'add continuous tables
                    'Parameters
                    aoPDF.MoveDown()
                    ' The baselength and threshold lines follow the same caption format as
                    ' FixedIntervalToPdf, but read from the continuous inputs passed in.
                    aoPDF.AddParagraph(Languages.Strings.Baselength & aInputs.SegmentLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                           aInputs.SegmentLength.ToString, eStyle.Normal)

                    'Threshold
                    aoPDF.MoveDown()
                    If aInputs.Threshold.HasUnits Then
                        aoPDF.AddParagraph(Languages.Strings.RQThreshold & aInputs.Threshold.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses) & ": " &
                                                               aInputs.Threshold.ToString, eStyle.Normal)
                    Else
                        aoPDF.AddParagraph(Languages.Strings.RQThreshold & ": " & aInputs.Threshold.ToString, eStyle.Normal)
                    End If

                    ' "NO GRINDING" HISTOGRAM RESULTS
                    aoPDF.MoveDown()
                    ' The NoGrinding heading introduces the before-grinding summary figures.
                    aoPDF.AddParagraph(Languages.Strings.NoGrinding, eStyle.Heading4)

                    'percent
                    aoPDF.MoveDown()
                    ' The percent figure is written as "label (%): value", for example
                    ' "HistogramPercentFailed (%): 12.5" after localization.
                    aoPDF.AddParagraph(Languages.Strings.HistogramPercentFailed & " (%): " &
                                          aBeforeGrinding.HistogramResults.TotalPercentBad.ToString, eStyle.Normal)

                    'distance
                    aoPDF.MoveDown()
                    ' The distance unit comes from the value's own Unit and is placed in
                    ' parentheses before the number.
                    aoPDF.AddParagraph(Languages.Strings.HistogramDistanceFailed & " (" &
                                        aBeforeGrinding.HistogramResults.TotalDistanceBad.Unit.ToString & "): " &
                                        aBeforeGrinding.HistogramResults.TotalDistanceBad.ToString,
                                        eStyle.Normal)

                    'AFTER GRINDING HISTOGRAM RESULTS
                    If aAfterGrinding IsNot Nothing Then

                        ' The after-grinding summary is added only when an after result exists.
                        ' Otherwise only the before figures appear.
                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.AfterGrinding, eStyle.Heading4)

                        'percent
                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.HistogramPercentFailed & " (%): " &
                                           aAfterGrinding.HistogramResults.TotalPercentBad.ToString, eStyle.Normal)

                        'distance
                        aoPDF.MoveDown()
                        aoPDF.AddParagraph(Languages.Strings.HistogramDistanceFailed & " (" &
                                            aAfterGrinding.HistogramResults.TotalDistanceBad.Unit.ToString & "): " &
                                            aAfterGrinding.HistogramResults.TotalDistanceBad.ToString,
                                            eStyle.Normal)
                    End If

                    'RQ no grinding
                    loGrid.SuspendRedraw()
                    ' The histogram table combines before and optional after results. The
                    ' null-conditional access passes Nothing when there is no after result.
                    loGrid.DataSource = Tables.CreateHistogramTable(aInputs, aBeforeGrinding.HistogramResults, aAfterGrinding?.HistogramResults, ControlChars.NewLine)
                    loGrid.UpdateColumnFormats()
                    For Each loColumn As C1.Win.C1FlexGrid.Column In loGrid.Cols
                        loColumn.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    Next
                    loGrid.AutoSizeCols()
                    loGrid.AutoSizeRow(0)
                    loGrid.ResumeRedraw()

                    'add table to pdf
                    aoPDF.MoveDown()
                    aoPDF.Move(0, 12)
                    ' The histogram table is placed in the PDF before the continuous chart.
                    aoPDF.AddTable(loGrid)

                    'draw continuous chart
                    loChart.Reset()
                    loChart.SetSize(7.5F, 4)
                    ' DrawContinuous receives both results and the inputs. An after result of
                    ' Nothing is passed through as is.
                    Charts.DrawContinuous(loChart, True, aoAnalysis, aInputs, aBeforeGrinding, aAfterGrinding)

                    aoPDF.MoveDown()
                    aoPDF.Move(0, 12)
                    aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    'draw histogram chart
                    loChart.Reset()
                    loChart.SetSize(7.5F, 4.7F)
                    ' The last argument is False here and True for the after-grinding histogram
                    ' below. These are the only two calls in this method.
                    Charts.DrawHistogram(loChart, True, aInputs, aBeforeGrinding.HistogramResults, False)
                    ' A new page is started so that the histogram charts begin on a fresh page.
                    ' The after-grinding histogram follows on the same page.
                    aoPDF.AddPage()
                    aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)

                    If aAfterGrinding IsNot Nothing Then

                        loChart.Reset()
                        loChart.SetSize(7.5F, 4.7F)
                        Charts.DrawHistogram(loChart, True, aInputs, aAfterGrinding.HistogramResults, True)

                        aoPDF.MoveDown()
                        aoPDF.Move(0, 12)
                        aoPDF.AddImage(loChart.GetImage(ImageFormat.Png), True)
                    End If

                    ' ############# DEFECT TABLES ################
                    aoPDF.AddPage()
                    ' The defect tables start on another new page. The heading text is a fixed
                    ' literal and does not come from Languages.Strings.
                    aoPDF.AddParagraph("Defects before grinding", eStyle.Heading4, False)

                    ' Non-Grinded
                    If aBeforeGrinding.DeviationSegments.Count = 0 Then

                        ' An empty deviation segment list produces a "No defects." line instead of
                        ' an empty table.
                        aoPDF.MoveDown()
                        aoPDF.AddParagraph("No defects.", eStyle.Normal)
                    Else

                        loGrid.SuspendRedraw()
                        ' The grid is rebound to the before-grinding defects table, replacing the
                        ' histogram data shown earlier.
                        loGrid.DataSource = Tables.CreateResultsContinuousTable(aoAnalysis, aBeforeGrinding, aInputs, " ")
                        loGrid.UpdateColumnFormats()
                        ' Only the first three columns get explicit alignment. The others keep the
                        ' grid's default.
                        loGrid.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        loGrid.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        loGrid.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                        loGrid.AutoSizeCols()
                        loGrid.AutoSizeRow(0)
                        loGrid.ResumeRedraw()

                        'add table to pdf
                        aoPDF.MoveDown()
                        aoPDF.AddTable(loGrid)
                    End If

                    ' Grinded
                    If aAfterGrinding IsNot Nothing Then

                        aoPDF.MoveDown()
                        aoPDF.AddParagraph("Defects after grinding", eStyle.Heading4, False)

                        ' The after-grinding defects follow the same rule: a "No defects." line
                        ' when there are no deviation segments, otherwise a table.
                        If aAfterGrinding.DeviationSegments.Count = 0 Then

                            aoPDF.MoveDown()
                            aoPDF.AddParagraph("No defects.", eStyle.Normal)
                        Else

                            loGrid.SuspendRedraw()
                            ' The same grid is rebound once more, this time to the after-grinding
                            ' defects table.
                            loGrid.DataSource = Tables.CreateResultsContinuousTable(aoAnalysis, aAfterGrinding, aInputs, " ")
                            loGrid.UpdateColumnFormats()
                            loGrid.Cols(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            loGrid.Cols(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            loGrid.Cols(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightTop
                            loGrid.AutoSizeCols()
                            loGrid.ResumeRedraw()
                            aoPDF.MoveDown()
                            aoPDF.AddTable(loGrid)

                        End If
                    End If

                Finally
                    'dispose objects
                    If loTable IsNot Nothing Then
                        ' The table and chart are disposed in Finally, because this Try has no
                        ' Catch and any exception continues to the caller.
                        loTable.Dispose()
                    End If
                    If loChart IsNot Nothing Then
                        loChart.Dispose()
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Builds a chart table with locations and the before and optional after filtered
        ''' elevations. aoResultBefore is dereferenced without a check, so callers must pass a
        ''' result that is not Nothing.
        ''' </summary>
        Private Shared Function CreateProfilesTable(aoFile As DataFile, aoResultBefore As WavelengthFilterResults,
                                                    aoResultAfter As WavelengthFilterResults, aoUnits As UnitInformation) As ChartTable
            Dim loTable As New ChartTable()

            'get locations
            Dim loLocations() As Double = GetLocations(aoFile, aoResultBefore.UncroppedStartIndex.GetValue,
                                                       aoResultBefore.UncroppedStopIndex.GetValue)
            ' The location column title comes from the analysis unit information passed in.
            loTable.Titles.Add(aoUnits.LocationText)
            loTable.Values.Add(loLocations)

            'get original elevation
            Dim lfElevation() As Single = aoResultBefore.CroppedValues.GetValues(aoUnits.ElevationUnit)
            ' The elevation title is built, for example, as "NoGrinding - Elevation" followed by
            ' the formatted unit.
            loTable.Titles.Add(Languages.Strings.NoGrinding & " - " & Languages.Strings.Elevation &
                               UnitConversion.Units(aoUnits.ElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses))
            loTable.Values.Add(lfElevation)

            'add edited elevation
            If aoResultAfter IsNot Nothing Then
                ' The after values are converted to the same elevation unit as the before values,
                ' so the two columns can be compared row by row.
                lfElevation = aoResultAfter.CroppedValues.GetValues(aoUnits.ElevationUnit)
                loTable.Titles.Add(Languages.Strings.AfterGrinding & " - " & Languages.Strings.Elevation &
                                   UnitConversion.Units(aoUnits.ElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses))
                loTable.Values.Add(lfElevation)
            End If

            ' The table has two columns without an after result and three with one.
            Return loTable

        End Function
        ''' <summary>
        ''' Builds the profilograph chart table. Locations use the before result's distance start
        ''' and stop indices, and the values are the cropped traces in each trace's own unit.
        ''' </summary>
        Private Shared Function CreateProfilographTable(aoFile As DataFile, aoResultBefore As ZaldaTix.Common.Analyses.PG.Result,
                                                    aoResultAfter As ZaldaTix.Common.Analyses.PG.Result, aoUnits As UnitInformation) As ChartTable
            Dim loTable As New ChartTable()

            'get and add locations
            Dim loLocations() As Double = GetLocations(aoFile, aoResultBefore.DistanceStartIndex.GetValue,
                                                       aoResultBefore.DistanceStopIndex.GetValue)
            loTable.Titles.Add(aoUnits.LocationText)
            loTable.Values.Add(loLocations)

            'get original profilograph data
            Dim lfValues() As Single = aoResultBefore.TraceCropped.GetValues
            ' The title uses the before trace's unit, so no conversion is applied to these values.
            loTable.Titles.Add(Languages.Strings.NoGrinding & " - " & Languages.Strings.ProfilographResponse &
                               aoResultBefore.TraceCropped.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
            loTable.Values.Add(lfValues)

            'add edited profilograph data
            If aoResultAfter IsNot Nothing Then
                ' The after trace's unit is taken from the after result itself, so its title can
                ' show a different unit from the before column.
                lfValues = aoResultAfter.TraceCropped.GetValues
                loTable.Titles.Add(Languages.Strings.AfterGrinding & " - " & Languages.Strings.ProfilographResponse &
                                   aoResultAfter.TraceCropped.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
                loTable.Values.Add(lfValues)
            End If

            Return loTable

        End Function
        ''' <summary>
        ''' Builds the rolling straightedge chart table. Locations use the before result's uncropped
        ''' indices, and the values are the cropped deviations in their own units.
        ''' </summary>
        Private Shared Function CreateRSETable(aoFile As DataFile, aoResultBefore As ZaldaTix.Common.Analyses.RSE.Result,
                                                    aoResultAfter As ZaldaTix.Common.Analyses.RSE.Result, aoUnits As UnitInformation) As ChartTable
            Dim loTable As New ChartTable()

            'Get and add locations
            Dim loLocations() As Double = GetLocations(aoFile, aoResultBefore.UncroppedStartIndex.GetValue,
                                                       aoResultBefore.UncroppedStopIndex.GetValue)
            loTable.Titles.Add(aoUnits.LocationText)
            loTable.Values.Add(loLocations)

            'get original straightedge values
            Dim lfValues() As Single = aoResultBefore.DeviationCropped.GetValues
            ' The surface deviation title uses the before deviation's unit. The after column reads
            ' its own unit below.
            loTable.Titles.Add(Languages.Strings.NoGrinding & " - " & Languages.Strings.SurfaceDeviation &
                               aoResultBefore.DeviationCropped.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
            loTable.Values.Add(lfValues)

            'add edited straightedge values
            If aoResultAfter IsNot Nothing Then
                ' The after deviations are added only when an after result exists, giving a third
                ' column.
                lfValues = aoResultAfter.DeviationCropped.GetValues
                loTable.Titles.Add(Languages.Strings.AfterGrinding & " - " & Languages.Strings.SurfaceDeviation &
                                   aoResultAfter.DeviationCropped.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
                loTable.Values.Add(lfValues)
            End If

            Return loTable
        End Function


        ''' <summary>
        ''' Creates the grinding locations table
        ''' </summary>
        ''' <param name="aoAnalysis">analysis</param>
        ''' <param name="abUseShortColumns">true = split column captions over lines</param>
        ''' <returns>data table</returns>
        ''' <remarks>
        ''' The grinding locations table consists of the following columns
        ''' Enabled (Boolean) - Flag indicating if the grinding location is enabled
        ''' LocationStart (double) - The location of start of a grinding location
        ''' LocationStop (Double) - The location of the stop of a grinding location
        ''' Direction (ListItem(Of eGrindingDirection)) - The Grinding Direction listItem cell of a grinding location
        ''' HeadHeight (Single) - The Head Height of a grinding location
        ''' Warning (String) - The deep grinding warning of a grinding location
        ''' Key (String) - The string Key of a grinding location
        ''' Length (Double) - The Length of the segment formed by a grinding location
        ''' </remarks>
        Public Shared Function CreateGrindingLocationsTable(aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis, abUseShortColumns As Boolean) As DataTable

            'column caption seperator
            Dim lsCaptionSeparator As String
            ' The separator joins caption parts. NewLine breaks them over two lines for the PDF,
            ' and a space keeps them on one line.
            If abUseShortColumns Then
                lsCaptionSeparator = ControlChars.NewLine
            Else
                lsCaptionSeparator = " "
            End If

            'determine numeric format for profile data
            Dim oProfile As DataFile
            ' loFormatInfo is reassigned for each numeric column rather than changed in place, so
            ' each column keeps the format object it was given.
            Dim loFormatInfo As NumberFormatInfo = Nothing

            'create table
            Dim loTable As New DataTable()
            ' The current culture is used for the table, matching the culture-based formatting
            ' elsewhere in this method.
            loTable.Locale = CultureInfo.CurrentCulture
            ' MinimumCapacity is set to the number of grinding locations, so rows can be added
            ' without growing the table.
            If aoAnalysis.SelectedGrindingStrategy IsNot Nothing Then
                loTable.MinimumCapacity = aoAnalysis.SelectedGrindingStrategy.GrindingLocations.Count
            End If

            'enabled column
            loTable.Columns.Add("Enabled", GetType(Boolean)).Caption = Languages.Strings.Enabled

            'number format of the location columns
            If Workspace.Project.UsingMileposts.GetValue Then
                ' Milepost locations are shown with 5 decimals whatever the distance unit.
                loFormatInfo = CreateNumberFormatInfo(5)
            Else
                ' Distance units choose the decimals: feet 2, meters 3, miles and kilometers 5.
                ' Any other unit leaves loFormatInfo as Nothing, and the location columns receive
                ' Nothing as their format property.
                Select Case Workspace.Project.DistanceUnit
                    Case eUnit.Feet
                        loFormatInfo = CreateNumberFormatInfo(2)
                    Case eUnit.Meters
                        loFormatInfo = CreateNumberFormatInfo(3)
                    Case eUnit.Miles
                        loFormatInfo = CreateNumberFormatInfo(5)
                    Case eUnit.Kilometers
                        loFormatInfo = CreateNumberFormatInfo(5)
                End Select
            End If

            ' add the start column
            Dim loStartColumn As DataColumn = loTable.Columns.Add("LocationStart", GetType(Double))
            ' With short columns the caption becomes, for example, "LocationStart", a line break,
            ' then the project location text.
            loStartColumn.Caption = Languages.Strings.LocationStart & lsCaptionSeparator & Workspace.Project.LocationText
            loStartColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)

            'add the stop location column
            Dim loStopColumn As DataColumn = loTable.Columns.Add("LocationStop", GetType(Double))
            loStopColumn.Caption = Languages.Strings.LocationStop & lsCaptionSeparator & Workspace.Project.LocationText
            loStopColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)

            'add the direction column
            loTable.Columns.Add("Direction", GetType(ListItem(Of eGrindingDirection))).Caption = Languages.Strings.GrindingDirection

            'add the head height column
            Dim lsHeader As String
            ' Head height is shown in millimeters with 0 decimals for metric analyses, and in
            ' inches with 2 decimals otherwise.
            If aoAnalysis.UsingMetric Then
                ' This unit format has no leading space, because the caption separator already
                ' comes before it.
                lsHeader = Languages.Strings.HeadHeight & lsCaptionSeparator & UnitConversion.Units(eUnit.Millimeters).ToString(UnitFormat.ShortNameParantheses)
                loFormatInfo = CreateNumberFormatInfo(0)
            Else
                lsHeader = Languages.Strings.HeadHeight & lsCaptionSeparator & UnitConversion.Units(eUnit.Inches).ToString(UnitFormat.ShortNameParantheses)
                loFormatInfo = CreateNumberFormatInfo(2)
            End If
            ' The head height column is typed Single, matching the value read from each grinding
            ' location.
            Dim loColumn As DataColumn = loTable.Columns.Add("HeadHeight", GetType(Single))
            loColumn.Caption = lsHeader
            loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)

            'add the warning column
            loTable.Columns.Add("Warning", GetType(String)).Caption = Languages.Strings.Warning

            'add the key column
            loTable.Columns.Add("Key", GetType(String))

            'add the segment length
            If aoAnalysis.UsingMetric Then
                lsHeader = Languages.Strings.Length & lsCaptionSeparator & UnitConversion.Units(eUnit.Meters).ToString(UnitFormat.ShortNameParantheses)
            Else
                lsHeader = Languages.Strings.Length & lsCaptionSeparator & UnitConversion.Units(eUnit.Feet).ToString(UnitFormat.ShortNameParantheses)
            End If
            ' Segment length always uses 2 decimals, in meters or feet depending on the analysis
            ' metric setting.
            loFormatInfo = CreateNumberFormatInfo(2)
            Dim oColumn As DataColumn = loTable.Columns.Add("Length", GetType(Double))
            oColumn.Caption = lsHeader
            oColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormatInfo)

            'only add rows if the analysis has been analyzed
            'and has a grinding strategy
            If aoAnalysis.Analyzed AndAlso
                aoAnalysis.SelectedGrindingStrategy IsNot Nothing Then

                ' Locations and lengths are read from the first selected profile's file, using
                ' each grinding location's start and stop indices.
                oProfile = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File

                ' The row order follows the order of the strategy's grinding locations.
                For Each loLocation As GrindingLocation In aoAnalysis.SelectedGrindingStrategy.GrindingLocations

                    'create new row and set values
                    Dim loRow As DataRow = loTable.Rows.Add()
                    ' Values are set by column index, so indexes 0 to 7 must match the order in
                    ' which the columns were added above, and the PDF alignment code relies on the
                    ' same order.
                    loRow(0) = loLocation.Enabled.GetValue
                    If Workspace.Project.UsingMileposts.GetValue Then
                        ' With mileposts, both location cells show milepost values at the
                        ' location's indices. Otherwise they show distances in the project's
                        ' distance unit.
                        loRow(1) = oProfile.Mileposts.GetValue(loLocation.StartIndex.GetValue)
                        loRow(2) = oProfile.Mileposts.GetValue(loLocation.StopIndex.GetValue)
                    Else
                        loRow(1) = oProfile.Distance.GetValue(loLocation.StartIndex.GetValue)
                        loRow(2) = oProfile.Distance.GetValue(loLocation.StopIndex.GetValue)
                    End If

                    If aoAnalysis.UsingMetric Then
                        ' Length is computed separately in meters or feet from the same indices,
                        ' whatever the milepost setting. For example, a start at 100 ft and a stop
                        ' at 350 ft gives 250.
                        loRow(7) = oProfile.Distance.GetValue(loLocation.StopIndex.GetValue, eUnit.Meters) -
                                    oProfile.Distance.GetValue(loLocation.StartIndex.GetValue, eUnit.Meters)
                    Else
                        loRow(7) = oProfile.Distance.GetValue(loLocation.StopIndex.GetValue, eUnit.Feet) -
                                    oProfile.Distance.GetValue(loLocation.StartIndex.GetValue, eUnit.Feet)
                    End If

                    ' The direction cell holds a ListItem pairing the display text with the enum
                    ' value, so grid editors can show the text and keep the value.
                    loRow(3) = New ListItem(Of eGrindingDirection)(loLocation.Direction.ToString, loLocation.Direction.GetValue)
                    loRow(4) = loLocation.HeadHeight.GetValue

                    ' The deep grinding flag is turned into text: DeepGrinding when set,
                    ' NotApplicable otherwise.
                    If loLocation.DeepGrindingWarning.GetValue Then
                        loRow(5) = Languages.Strings.DeepGrinding
                    Else
                        loRow(5) = Languages.Strings.NotApplicable
                    End If

                    ' The key is stored in column 6, which ToPDF hides in its grid.
                    loRow(6) = loLocation.Key
                Next
            End If

            ' When the analysis is not analyzed or has no grinding strategy, the table still has
            ' all eight columns but no rows.
            Return loTable

        End Function

#End Region

    End Class

End Namespace

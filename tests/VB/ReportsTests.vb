Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports ICSharpCode.SharpZipLib.Zip
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports OfficeOpenXml
Imports Xunit
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Maps.Route
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports

''' <summary>
''' Tests of the reports (008, 020) through the generators that the report dialog creates, on a
''' project the tests make from a two-profile run they write, with results from the analyses.
''' </summary>
<Collection("Workspace")>
Public Class ReportsTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "ReportsTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _workspace As Workspace
    Private ReadOnly _file As DataFile

    ''' <summary>A project titled Road holding one run of 2000 points, 0.25 ft apart, with a 1 in bump.</summary>
    Public Sub New()
        Directory.CreateDirectory(_folder)
        Dim loFactory As New DataFileFactory(New DataFileProcessor())
        _workspace = New Workspace(New ProjectFactory(loFactory, New EditorFactory(loFactory, New IdentityRouteBuilder(), New JointDetection())))
        Assert.True(_workspace.CreateProject())
        Workspace.Project.Title = "Road"
        _file = AddRun("run", 0)
    End Sub

    ''' <summary>Adds a run of the road to the project: <paramref name="aiCount"/> points <paramref name="asInterval"/> ft apart, from <paramref name="aiShift"/> samples further on.</summary>
    Private Function AddRun(asName As String, aiShift As Integer, Optional aiCount As Integer = 2000, Optional asInterval As String = "0.25") As DataFile
        Dim loLines As New List(Of String) From {"ERDFILEV2.00", "2," & aiCount & ",1,1,5," & asInterval, "UNITSNAM IN", "XUNITS   FT", "SHORTNAMLElev   RElev   ", "TITLE    Run", "END"}
        For i As Integer = aiShift To aiCount - 1 + aiShift
            Dim ldBump As Double = If(i >= 800 AndAlso i < 830, 1.0, 0.0)
            loLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.0000} {1:0.0000}", Math.Sin(i / 40.0) * 0.3 + (i Mod 7) * 0.01 + ldBump, Math.Sin(i / 55.0) * 0.25 + ldBump))
        Next
        Dim lsPath As String = Path.Combine(_folder, asName & ".erd")
        File.WriteAllLines(lsPath, loLines)
        Return Workspace.Project.AddFiles({lsPath}).Single().DataFile
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _workspace.CloseProject()
        _workspace.Dispose()
        Directory.Delete(_folder, True)
    End Sub

    Private Function Create(aoGenerator As ReportGenerator, aiType As eReportType) As IList(Of String)
        Dim loResults As ReportResults = aoGenerator.CreateReport(Workspace.Project, aiType, _folder)
        Assert.Equal(eReportStatus.Success, loResults.Result)
        Assert.NotEmpty(loResults.Files)
        Return loResults.Files
    End Function

    ''' <summary>
    ''' Writes every report the generator offers and checks them: the PDF opens with its pages and
    ''' its first bookmark, and the workbooks and text files hold the value, as does the PDF's text
    ''' where its tables show it (abInPdf).
    ''' </summary>
    Private Sub CheckReports(aoGenerator As ReportGenerator, asTitle As String, aiPages As Integer, adValue As Double, Optional abInPdf As Boolean = True)
        For Each leType As eReportType In aoGenerator.AllowedReports
            Dim loFiles As IList(Of String) = Create(aoGenerator, leType)
            Select Case leType
                Case eReportType.SummaryPDF
                    Using loPdf As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(loFiles.Single(), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                        Assert.Equal(aiPages, loPdf.PageCount)
                        Assert.Equal(asTitle, loPdf.Outlines(0).Title)
                    End Using
                    If abInPdf Then Assert.True(Holds(PdfText(loFiles.Single()), adValue))
                Case eReportType.SummaryXLS, eReportType.DetailedXLS
                    Assert.Contains(loFiles, Function(f) Numbers(f).Any(Function(d) Near(d, adValue)))
                Case Else
                    Assert.Contains(loFiles, Function(f) Holds(File.ReadAllText(f), adValue))
            End Select
        Next
    End Sub

    ''' <summary>The text that the PDF's pages show.</summary>
    Private Shared Function PdfText(asPdf As String) As String
        Using loPdf As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(asPdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Return String.Join(" ", From loPage As PdfSharp.Pdf.PdfPage In loPdf.Pages From loShow In PdfSharp.Pdf.Content.ContentReader.ReadContent(loPage).OfType(Of PdfSharp.Pdf.Content.Objects.COperator)() Where loShow.OpCode.Name = "Tj" Select DirectCast(loShow.Operands(0), PdfSharp.Pdf.Content.Objects.CString).Value)
        End Using
    End Function

    ''' <summary>Whether the text shows a number equal to the value.</summary>
    Private Shared Function Holds(asText As String, adValue As Double) As Boolean
        Return Regex.Matches(asText, "-?[0-9]+(\.[0-9]+)?(E-?[0-9]+)?").Cast(Of Match)().Any(Function(m) Near(Double.Parse(m.Value, Globalization.CultureInfo.InvariantCulture), adValue))
    End Function

    ''' <summary>Equal to the precision a report prints.</summary>
    Private Shared Function Near(adRead As Double, adValue As Double) As Boolean
        Return Math.Abs(adRead - adValue) <= Math.Max(Math.Abs(adValue) * 0.005, 0.0005)
    End Function

    Private Shared Function Numbers(asWorkbook As String) As IEnumerable(Of Double)
        Using loPackage As New ExcelPackage(New FileInfo(asWorkbook))
            Dim ldValue As Double
            Return loPackage.Workbook.Worksheets.SelectMany(Function(w) w.Cells.Select(Function(c) c.Value)).Where(Function(v) TypeOf v Is Double OrElse TypeOf v Is Single OrElse Double.TryParse(TryCast(v, String), ldValue)).Select(Function(v) Convert.ToDouble(v)).ToList()
        End Using
    End Function

    Private Shared Function AnalysisTitle(asAnalysis As String) As String
        Return Strings.Analysis & ": " & asAnalysis
    End Function

    <Fact>
    Public Sub ViewerReportHoldsTheSelectedProfile()
        ' A second file's tables are bound to the grid after the first file's sections table hid its first column.
        AddRun("second", 37)
        Workspace.Project.Viewer.AddProfile(_file.Key.GetValue(), _file.Profiles(0).Key)
        CheckReports(New ViewerGenerator(), Strings.Viewer, 3, _file.Length.GetValue())
        ' Both files' profiles tables name the profiles.
        Assert.Equal(2, Regex.Matches(PdfText(Directory.GetFiles(_folder, "*.pdf").Single()), "LElev").Count)
    End Sub

    <Fact>
    Public Sub RouteIsExportedAsKmlAndKmz()
        _file.RouteCoordinateX.SetValues({-93.61, -93.6, -93.59})
        _file.RouteCoordinateY.SetValues({42.03, 42.031, 42.032})
        Dim loWrite As Action(Of Project, Stream) =
            Sub(aoProject, aoStream)
                Using loWriter As Xml.XmlWriter = KML.CreateXmlWriter(aoStream)
                    loWriter.WriteStartElement("Document")
                    KML.WriteStyle(loWriter, "route", System.Drawing.Color.Gainsboro, 6)
                    KML.WriteRoute(loWriter, aoProject.Files(_file.Key.GetValue()))
                    loWriter.WriteEndElement()
                    loWriter.WriteEndElement()
                End Using
            End Sub
        Dim lsKml As String = Path.Combine(_folder, "route.kml"), lsKmz As String = Path.Combine(_folder, "route.kmz")

        KML.ToKML(Workspace.Project, lsKml, loWrite)
        KML.ToKMZ(Workspace.Project, lsKmz, loWrite)

        Dim lsCoordinates As String = "-93.61,42.03,0 -93.6,42.031,0 -93.59,42.032,0"
        Assert.Equal(lsCoordinates, XDocument.Load(lsKml).Descendants().Single(Function(e) e.Name.LocalName = "coordinates").Value.Trim())
        Using loZip As New ZipFile(lsKmz)
            Assert.Equal("doc.kml", loZip(0).Name)
            Assert.Equal(lsCoordinates, XDocument.Load(loZip.GetInputStream(0)).Descendants().Single(Function(e) e.Name.LocalName = "coordinates").Value.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub ReportWithoutResultsGivesTheFailedStatus()
        Dim loResults As ReportResults = New Reports.Analyses.PSD.PSDGenerator().CreateReport(Workspace.Project, eReportType.SummaryXLS, _folder)

        Assert.Equal(eReportStatus.Failed, loResults.Result)
        Assert.Empty(loResults.Files)
    End Sub

    <Fact>
    Public Sub RideQualityReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)
        loAnalysis.AddSelection(_file.Key.GetValue(), _file.Profiles(0).Key)
        Assert.True(loAnalysis.Analyze(Workspace.Project.Files))
        CheckReports(New Reports.Analyses.RQ.RQGenerator(), AnalysisTitle(Strings.AnalysisRideQuality), 1, loAnalysis.CurrentRQIndex.ResultsFull1.Values.Single().Statistic.GetValue())
    End Sub

    <Fact>
    Public Sub RideQualityFixedKmlDescribesEachProfileOfTheFile()
        ' Both profiles of the run in 100 ft intervals, exported as the fixed-interval screen's map does.
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.RideQuality), Common.Analyses.RQ.Analysis)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        loAnalysis.RQInterval.SetValue(Common.Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)
        loAnalysis.CurrentRQIndex.FixedSegmentLength.SetValue(100.0F, LORDATIX.Units.eUnit.Feet)
        Assert.True(loAnalysis.Analyze(Workspace.Project.Files))
        Dim loType As Type = GetType(ZaldaTix.WinForms.ViewFactory).Assembly.GetType("ZaldaTix.WinForms.ucAnalysisRQFixed", True)
        Dim lsKml As String = Path.Combine(_folder, "fixed.kml")
        Using loView = DirectCast(Activator.CreateInstance(loType, True), IDisposable)
            loType.GetProperty("Analysis", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(loView, loAnalysis)
            KML.ToKML(Workspace.Project, lsKml, Sub(p, s) loType.GetMethod("WriteKML", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(loView, {p, s}))
        End Using
        ' The first interval's placemark gives each profile's own value, a line each.
        Dim laLines As String() = XDocument.Load(lsKml).Descendants().First(Function(e) e.Name.LocalName = "description").Value.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim laExpected = loAnalysis.SelectedProfiles.Select(Function(p) ": " & loAnalysis.CurrentRQIndex.ResultsFixed1(p.Key).SegmentStats(0).Value.ToString()).ToArray()
        Assert.Equal(2, laLines.Length)
        Assert.NotEqual(laExpected(0), laExpected(1))
        Assert.EndsWith(laExpected(0), laLines(0))
        Assert.EndsWith(laExpected(1), laLines(1))
    End Sub

    <Fact>
    Public Sub SpectralDensityReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.PowerSpectralDensity), Common.Analyses.PSD.Analysis)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        Assert.True(loAnalysis.Analyze())
        CheckReports(New Reports.Analyses.PSD.PSDGenerator(), AnalysisTitle(Strings.AnalysisPSD), 3, loAnalysis.Results.Values.First().WaveNumber.GetValue(2), False)
    End Sub

    <Fact>
    Public Sub FaultingReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.AutomatedFaulting), Common.Analyses.AFM.Analysis)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        Assert.True(loAnalysis.Analyze())
        Dim loSegment = loAnalysis.Segments.Values.First().First()
        CheckReports(New Reports.Analyses.AFM.AFMGenerator(), AnalysisTitle(Strings.AnalysisFaulting), 5, loSegment.MaximumFaulting.GetValue(LORDATIX.Units.eUnit.Inches))
    End Sub

    <Fact>
    Public Sub StraightedgeReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.RollingStraightedge), Common.Analyses.RSE.Analysis)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        Assert.True(New Common.Analyses.RSE.Analyzer().Analyze(loAnalysis, Workspace.Project.Files))
        Dim loDefect As SegmentStats = loAnalysis.Results.Values.First().DeviationSegments.First()
        CheckReports(New Reports.Analyses.RSE.RSEGenerator(), AnalysisTitle(Strings.AnalysisStraightedge), 3, loDefect.Value.GetValue(LORDATIX.Units.eUnit.Millimeters))
    End Sub
    <Fact>
    Public Sub WimLocationReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.OWL), Common.Analyses.OWL.Analysis)
        loAnalysis.AddSelection(_file.Key.GetValue(), _file.Profiles(0).Key)
        Assert.True(loAnalysis.AnalyzeBeforeGrinding())
        Dim loSite As SegmentStats = loAnalysis.BeforeGrindingResults.AcceptableSegments.First()
        CheckReports(New Reports.Analyses.OWL.OWLGenerator(), AnalysisTitle(Strings.AnalysisOWL), 2, _file.GetDistance(loSite.StartIndex.GetValue(), Workspace.Project.DistanceUnit))
    End Sub

    <Fact>
    Public Sub CurlAndWarpReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.CurlAndWarp), Common.Analyses.CW.Analysis)
        loAnalysis.SelectedProfiles.Add(_file.Key.GetValue(), _file.Profiles(0).Key, _file.DefaultSectionKey.GetValue())
        Call New Common.Analyses.CW.Analyzer().Analyze(loAnalysis, Workspace.Project.Files)
        CheckReports(New Reports.Analyses.CW.Generator(), AnalysisTitle(Strings.AnalysisCW), 2, loAnalysis.ProfileResults.First().RideQuality.Value, False)
    End Sub

    <Fact>
    Public Sub ScreenerReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.Screener), Common.Analyses.Screener.Analysis)
        loAnalysis.SelectedProfiles.Add(_file.Key.GetValue(), _file.Profiles(0).Key, _file.DefaultSectionKey.GetValue())
        Call New Common.Analyses.Screener.Analyzer().Analyze(loAnalysis, Workspace.Project.Files)
        Dim loResult = loAnalysis.ProfileResults.First()
        ' The screen places a spike through its chart builder, from the filter's cropped start; each report shows it there.
        Dim loSpike = New Reports.Analyses.Screener.ChartViewModelBuilder().Build(_file, loResult.ProfileKey, loAnalysis.UnitInfo, loResult.SpikeResult).Defects.First()
        Dim loGenerator As New Reports.Analyses.Screener.Generator()
        CheckReports(loGenerator, AnalysisTitle(Strings.AnalysisScreener), 6, loSpike.StartLocation)
        Assert.Equal(loSpike.StartLocation.ToString() & vbTab & loSpike.StopLocation.ToString(), File.ReadAllLines(Create(loGenerator, eReportType.SummaryTXT).First())(1))
        Assert.Equal({loSpike.StartLocation, loSpike.StopLocation}, Numbers(Create(loGenerator, eReportType.SummaryXLS).First()).Take(2))
        Assert.Contains(loSpike.StartLocation.ToString("n", loAnalysis.UnitInfo.LocationFormat) & " " & loSpike.StopLocation.ToString("n", loAnalysis.UnitInfo.LocationFormat), PdfText(Create(loGenerator, eReportType.SummaryPDF).Single()))
    End Sub

    <Fact>
    Public Sub SmoothnessReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance), Common.Analyses.SAM.Analysis)
        loAnalysis.AddSelection(AddRun("long", 0, 2400).Key.GetValue())
        Assert.True(loAnalysis.Validate())
        Assert.True(loAnalysis.AnalyzeBeforeGrinding(Workspace.Project.Files, Workspace.Project.CreateUnitInfo()))
        Dim loFixed = loAnalysis.Results.RQFixed(Common.Analyses.SAM.eSAMResultItemNumber.Item1, False)
        CheckReports(New Reports.Analyses.SAM.SAMGenerator(), AnalysisTitle(Strings.AnalysisSA), 11, loFixed.SegmentStats.First().Value.GetValue())
    End Sub

    Private Function AnalyzeProfilograph() As Common.Analyses.PG.Analysis
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.Profilograph), Common.Analyses.PG.Analysis)
        Dim loFile As DataFile = AddRun("long", 0, 2400)
        loAnalysis.AddSelection(loFile.Key.GetValue(), loFile.Profiles(0).Key)
        loAnalysis.SelectedProfiles(0).IsReference.SetValue(True)
        Assert.True(loAnalysis.Validate())
        Assert.True(New Common.Analyses.PG.Analyzer().Analyze(loAnalysis, Workspace.Project.Files.AsReadOnlyDictionary(), False))
        Return loAnalysis
    End Function

    <Fact>
    Public Sub ProfilographReports()
        Dim loAnalysis = AnalyzeProfilograph()
        CheckReports(New Reports.Analyses.PG.PGGenerator(), AnalysisTitle(Strings.AnalysisProfilograph), 5, loAnalysis.Results.Values.First().DefectStats.First().Height.GetValue(Workspace.Project.ElevationUnit))
    End Sub

    <Fact>
    Public Sub ProfilographScallopsAreLocatedInMileposts()
        Workspace.Project.UsingMileposts.SetValue(True)
        Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Meters
        Dim loAnalysis = AnalyzeProfilograph()
        Dim loFile As DataFile = Workspace.Project.Files(loAnalysis.SelectedProfiles(0).FileKey.GetValue())

        Dim loTable As Data.DataTable = Reports.Analyses.PG.Tables.CreateScallopsResultsTable(loAnalysis, loAnalysis.SelectedProfiles(0).Key, Common.Analyses.PG.ScallopViewType.eScallopViewType.All, " ")

        ' With distances in metres and mileposts in kilometres, the first scallop still ends on the run.
        Assert.InRange(CDbl(loTable.Rows(0)(2)), loFile.GetMilepost(0), loFile.GetMilepost(loFile.Mileposts.Length - 1))
    End Sub

    <Fact>
    Public Sub ProfilographIndexIsShownInMillimetresPerKilometre()
        Workspace.Project.UsingMetric.SetValue(True)
        Dim loAnalysis = AnalyzeProfilograph()
        Dim loLot As Common.Analyses.PG.LotStat = loAnalysis.Results.Values.First().LotStats.First(Function(l) l.Valid)

        Dim loTable As Data.DataTable = Reports.Analyses.PG.Tables.CreateSimulationResultsTable(loAnalysis, " ")

        Assert.EndsWith("(mm/km)", loTable.Columns(2).Caption)
        Assert.True(Near(Double.Parse(CStr(loTable.Rows(0)(2))), If(loAnalysis.UseRoundedPI.GetValue(), loLot.RoundedPI, loLot.RawPI).GetValue(LORDATIX.Units.eUnit.MillimetersPerKilometer)))
    End Sub

    <Fact>
    Public Sub ProfileComparisonReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), Common.Analyses.APS.Analysis)
        AddRun("shifted", 8)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        loAnalysis.SelectedProfiles(0).IsReference.SetValue(True)
        Assert.True(loAnalysis.Validate())
        Assert.True(loAnalysis.Analyze())
        CheckReports(New Reports.Analyses.APS.APSGenerator(), AnalysisTitle(Strings.AnalysisAPS), 1, loAnalysis.Results.Values.First().MaxCorrelationValue.GetValue())
    End Sub

    <Fact>
    Public Sub ProfileComparisonShowsTheSampleIntervalInMicrons()
        Workspace.Project.UsingMetric.SetValue(True)
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), Common.Analyses.APS.Analysis)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)

        Dim loTable As Data.DataTable = Reports.Analyses.APS.Tables.CreateSelectionTable(loAnalysis)

        ' The run's 0.25 ft (US survey feet, as an ERD file's FT is read) is 76200 microns.
        Assert.EndsWith("(micron)", loTable.Columns(3).Caption)
        Assert.True(Near(Double.Parse(CStr(loTable.Rows(0)(3))), 76200))
    End Sub

    <Fact>
    Public Sub PrecisionAndBiasReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.PrecisionBias), Common.Analyses.PB.Analysis)
        For liRun As Integer = 0 To 10
            Dim loRun As DataFile = AddRun("pb" & liRun, liRun Mod 3, 1057, "1")
            loAnalysis.AddSelection(loRun.Key.GetValue(), loRun.Profiles(0).Key)
        Next
        loAnalysis.SelectedProfiles(0).IsReference.SetValue(True)
        Assert.True(loAnalysis.Validate())
        Assert.True(loAnalysis.Analyze())
        CheckReports(New Reports.Analyses.PB.PBGenerator(), AnalysisTitle(Strings.AnalysisPB), 1, loAnalysis.Results.Precision.GetValue())
    End Sub

    <Fact>
    Public Sub CertificationReports()
        Dim loAnalysis = DirectCast(Workspace.Project.Analyses(eAnalysisType.ProfilerCertification), Common.Analyses.PC.Analysis)
        AddRun("second", 1)
        AddRun("third", 3)
        AddRun("fourth", 6)
        loAnalysis.AddSelectionAll(Workspace.Project.Files)
        loAnalysis.SelectedProfiles(0).IsReference.SetValue(True)
        loAnalysis.SelectedProfiles.SetRunNumbers()
        Assert.True(loAnalysis.Validate())
        Assert.True(loAnalysis.Analyze())
        CheckReports(New Reports.Analyses.PC.PCGenerator(), AnalysisTitle(Strings.AnalysisCertification), 4, loAnalysis.ResultsRepeatLeft.Mean.GetValue())
    End Sub
End Class

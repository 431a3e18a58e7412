Imports System.IO
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Units
Imports Xunit
Imports ZaldaTix.Common

''' <summary>
''' Tests of ZaldaTix.Common (028 on 029) through Workspace, built as the program builds it, on
''' profile files the tests write.
''' </summary>
<Collection("Workspace")>
Public Class CommonTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "CommonTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _factory As New DataFileFactory(New DataFileProcessor())
    Private ReadOnly _workspace As Workspace

    Public Sub New()
        Directory.CreateDirectory(_folder)
        _workspace = New Workspace(New ProjectFactory(_factory, New EditorFactory(_factory, New Maps.Route.IdentityRouteBuilder(), New JointDetection())))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _workspace.CloseProject()
        _workspace.Dispose()
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>Writes a two-channel .ppf run of 400 samples, 0.25 ft apart.</summary>
    Private Function WritePpf(asName As String, afScale As Single) As String
        Dim lsText As String = Path.Combine(_folder, asName & ".txt")
        Dim laLines As New List(Of String) From {"Left,Right"}
        For i As Integer = 0 To 399
            laLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1}", afScale * Math.Sin(i / 7.0), afScale * Math.Cos(i / 9.0)))
        Next
        File.WriteAllLines(lsText, laLines)
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = 0.25F, .SampleIntervalUnit = eUnit.Feet, .ElevationUnit = eUnit.Inches, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.Left)
        loParams.ColumnLocations.Add(eImportColumnType.Right)
        Dim loFile As New DataFile()
        Assert.Equal(1, GenericTextReader.Read(loFile, lsText, loParams, New DataFileProcessor()))
        loFile.Profiles(1).Location.SetValue(1.5F)
        Dim lsPath As String = Path.Combine(_folder, asName & ".ppf")
        Assert.Equal(1, New PPFWriter().Write(loFile, lsPath))
        Return lsPath
    End Function

    Private Function CreateProjectWithTwoFiles() As Project
        Assert.True(_workspace.CreateProject())
        Dim loResults = _workspace.AddFiles({WritePpf("first", 0.1F), WritePpf("second", 0.2F)}).Result
        Assert.True(loResults.All(Function(r) r.Success))
        Return Workspace.Project
    End Function

    <Fact>
    Public Sub OptionsAreSavedAndLoadedAgain()
        Dim lbMetric As Boolean = Workspace.Options.UseMetric
        Workspace.Options.UseMetric = Not lbMetric
        Workspace.Options.Save()
        Assert.Equal(Not lbMetric, Options.LoadOptions().UseMetric)
        Workspace.Options.UseMetric = lbMetric
        Workspace.Options.Save()
    End Sub

    <Fact>
    Public Sub ProjectIsSavedClosedAndOpenedEqual()
        Dim loProject As Project = CreateProjectWithTwoFiles()
        Dim loFile As DataFile = loProject.Files.First()
        Dim loMiddle As Section = loFile.Sections.Add("Middle")
        loMiddle.StartIndex = 100
        loMiddle.StopIndex = 300
        Dim loRse = DirectCast(loProject.Analyses(eAnalysisType.RollingStraightedge), Common.Analyses.RSE.Analysis)
        loRse.StraightedgeLength.SetValue(12.0F, eUnit.Feet)
        Dim lsPath As String = Path.Combine(_folder, "project.pvp")
        Assert.True(_workspace.SaveProject(lsPath))
        _workspace.CloseProject()

        Assert.True(_workspace.CreateProject(lsPath))
        loProject = Workspace.Project
        Assert.Equal(2, loProject.Files.Count)
        Assert.Equal(1.5F, loProject.Files.First().Profiles(1).Location.GetValue())
        Assert.True(loProject.Files.First().Sections.Any(Function(s) s.Name = "Middle"))
        loRse = DirectCast(loProject.Analyses(eAnalysisType.RollingStraightedge), Common.Analyses.RSE.Analysis)
        Assert.Equal(12.0F, loRse.StraightedgeLength.GetValue(eUnit.Feet), 3)
    End Sub

    <Fact>
    Public Sub AutoRecoveryFileIsWrittenAndRecovered()
        Dim loProject As Project = CreateProjectWithTwoFiles()
        Dim laBefore As String() = Directory.GetFiles(Workspace.AutoRecoveryPath)
        Assert.True(loProject.UpdateRecoveryFile())
        Dim lsFile As String = Directory.GetFiles(Workspace.AutoRecoveryPath, "*.pvpar").Except(laBefore).Single()
        _workspace.CloseProject()

        Assert.True(_workspace.RecoverProject(lsFile))
        Assert.Equal(2, Workspace.Project.Files.Count)
        Assert.False(File.Exists(lsFile))
    End Sub

    <Fact>
    Public Sub AnalysisTemplateIsSavedToAndReadFromThePvat()
        Dim loProject As Project = CreateProjectWithTwoFiles()
        Dim loRse = DirectCast(loProject.Analyses(eAnalysisType.RollingStraightedge), Common.Analyses.RSE.Analysis)
        loRse.StraightedgeLength.SetValue(7.0F, eUnit.Feet)
        Dim loTemplate As AnalysisTemplate = loRse.SaveToNewTemplate("Seven feet")
        Workspace.AnalysisTemplates.Add(loTemplate, True)
        Workspace.AnalysisTemplates.Save()

        Dim loRead As New AnalysisTemplateCollection(Path.Combine(Workspace.LocalAppDataPath, "Analysis Templates.pvat"))
        Dim loCopy As AnalysisTemplate = loRead(loTemplate.Key.GetValue())
        Assert.Equal("Seven feet", loCopy.Name.GetValue())
        loRse.LoadFromTemplate(loCopy, loProject.CreateUnitInfo())
        Assert.Equal(7.0F, loRse.StraightedgeLength.GetValue(eUnit.Feet), 3)
        Workspace.AnalysisTemplates.Remove(loTemplate.Key.GetValue())
    End Sub

    ''' <summary>A templates file holding a default template is imported again: the template is replaced, its type keeps one default and a new project still opens.</summary>
    <Fact>
    Public Sub DefaultTemplateImportedAgainKeepsOneDefault()
        Assert.True(_workspace.CreateProject())
        Dim loTemplate As AnalysisTemplate = Workspace.Project.Analyses(eAnalysisType.RollingStraightedge).SaveToNewTemplate("Default straightedge")
        Workspace.AnalysisTemplates.Add(loTemplate, True)
        Workspace.AnalysisTemplates.MakeDefault(eAnalysisType.RollingStraightedge, loTemplate.Key.GetValue())
        Dim lsFile As String = Path.Combine(_folder, "templates.zip")
        Workspace.AnalysisTemplates.Write(lsFile)
        Try
            Assert.Equal(AnalysisTemplateCollection.eImportResult.Success, Workspace.AnalysisTemplates.AddFromFile(lsFile).Result)
            Assert.Single(Workspace.AnalysisTemplates.Values, Function(t) t.AnalysisType.GetValue() = eAnalysisType.RollingStraightedge AndAlso t.IsDefault.GetValue())
            _workspace.CloseProject()
            Assert.True(_workspace.CreateProject())
        Finally
            Workspace.AnalysisTemplates.Remove(loTemplate.Key.GetValue())
        End Try
    End Sub

    <Fact>
    Public Sub ProjectIsExportedToPpfFilesAndToANewProjectWithOneSection()
        Dim loProject As Project = CreateProjectWithTwoFiles()
        Dim lsFolder As String = Directory.CreateDirectory(Path.Combine(_folder, "export")).FullName
        Assert.True(loProject.ExportToFiles(lsFolder, loProject.Files.Select(Function(f) f.Key.GetValue())))
        Assert.Equal(2, Directory.GetFiles(lsFolder, "*.ppf").Length)

        ' A new project of every file removes none and succeeds.
        Dim loExporter As New ProjectExporter(New ProjectFactory(_factory, New EditorFactory(_factory, New Maps.Route.IdentityRouteBuilder(), New JointDetection())))
        Assert.True(loExporter.ExportFilesToProject(loProject, Path.Combine(_folder, "all.pvp"), loProject.Files.Select(Function(f) f.Key.GetValue()).ToList().AsReadOnly()))

        Dim loFile As DataFile = loProject.Files.First()
        Dim loSection As Section = loFile.Sections.Add("Part")
        loSection.StartIndex = 50
        loSection.StopIndex = 250
        Dim lsPath As String = Path.Combine(_folder, "part.pvp")
        ' A metric project holding files in feet: the copied section starts where the editor shows it.
        Dim lbMetric As Boolean = Workspace.Options.UseMetric
        Workspace.Options.UseMetric = True
        Dim ldStart As Double = loFile.Distance.GetValue(50, eUnit.Meters)
        Assert.True(loExporter.ExportSectionsToProject(loProject, lsPath, loFile, {loSection.Key}))
        Workspace.Options.UseMetric = lbMetric
        _workspace.CloseProject()
        Assert.True(_workspace.CreateProject(lsPath))
        Assert.Equal(1, Workspace.Project.Files.Count)
        Assert.Equal(ldStart, Workspace.Project.Files.Single().GetDistance(0, eUnit.Meters), 3)
    End Sub

    <Fact>
    Public Sub EditorFilterRunsOnAProfile()
        Dim loProject As Project = CreateProjectWithTwoFiles()
        loProject.Editor.FilterInputs.FilterType.SetValue(eWavelengthFilterType.Butterworth3Highpass)
        Dim loFile As DataFile = loProject.Files.First()
        Assert.True(loProject.Editor.RunFilter(loFile))
        Dim loFiltered As DataFile = loProject.Editor.SaveFilteredProfiles(loFile)
        Assert.Equal(loFile.Profiles.Count, loFiltered.Profiles.Count)
        Assert.NotEqual(loFile.Profiles(0).Elevation.GetValue(200), loFiltered.Profiles(0).Elevation.GetValue(200))
    End Sub

    ''' <summary>Each analysis the project creates takes its inputs from its default template and refuses an empty selection.</summary>
    <Theory>
    <InlineData(eAnalysisType.AutomatedFaulting)>
    <InlineData(eAnalysisType.APS)>
    <InlineData(eAnalysisType.OWL)>
    <InlineData(eAnalysisType.ProfilerCertification)>
    <InlineData(eAnalysisType.RideQuality)>
    <InlineData(eAnalysisType.PrecisionBias)>
    <InlineData(eAnalysisType.PowerSpectralDensity)>
    <InlineData(eAnalysisType.SmoothnessAssurance)>
    Public Sub AnalysisLoadsItsTemplateAndRefusesAnEmptySelection(aeType As eAnalysisType)
        Assert.True(_workspace.CreateProject())
        Dim loAnalysis As IAnalysis = Workspace.Project.Analyses(aeType)
        Dim loTemplate As AnalysisTemplate = Workspace.AnalysisTemplates.Values.Single(Function(t) t.AnalysisType.GetValue() = aeType AndAlso t.IsOriginal.GetValue())
        loAnalysis.LoadFromTemplate(loTemplate, Workspace.Project.CreateUnitInfo())
        If loAnalysis.TemplateKey IsNot Nothing Then Assert.Equal(loTemplate.Key.GetValue(), loAnalysis.TemplateKey.GetValue())
        Assert.False(loAnalysis.Validate())
    End Sub
End Class

Imports System.Globalization
Imports System.IO
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Units
Imports Xunit
Imports ZaldaTix.Common

''' <summary>
''' Tests of the 028 analyses that compute through the native engine (stubs/TGF_PV), run as the
''' program runs them: profiles made by the test come in through the text importer into the
''' workspace's project, and each analysis is the project's own.
''' </summary>
<Collection("Workspace")>
Public Class EngineTests
    Implements IDisposable

    Private ReadOnly _factory As New DataFileFactory(New DataFileProcessor())
    Private ReadOnly _workspace As Workspace

    Public Sub New()
        _workspace = New Workspace(New ProjectFactory(_factory, New EditorFactory(_factory, New Maps.Route.IdentityRouteBuilder(), New JointDetection())))
        Assert.True(_workspace.CreateProject())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _workspace.CloseProject()
        _workspace.Dispose()
    End Sub

    ''' <summary>Imports a left and right profile (mm, <paramref name="afInterval"/> m apart) into the project, as the import wizard does.</summary>
    Private Shared Function AddFile(afInterval As Single, aLeft As Func(Of Integer, Double), aRight As Func(Of Integer, Double), aiCount As Integer) As DataFile
        Dim lsPath As String = Path.Combine(Path.GetTempPath(), "EngineTests" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(lsPath, {"Left,Right"}.Concat(Enumerable.Range(0, aiCount).Select(Function(i) String.Format(CultureInfo.InvariantCulture, "{0:R},{1:R}", aLeft(i), aRight(i)))))
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = afInterval, .SampleIntervalUnit = eUnit.Meters, .ElevationUnit = eUnit.Millimeters, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.Left)
        loParams.ColumnLocations.Add(eImportColumnType.Right)
        Dim loFile As New DataFile()
        Assert.Equal(1, GenericTextReader.Read(loFile, lsPath, loParams, New DataFileProcessor()))
        File.Delete(lsPath)
        Workspace.Project.AddFile(loFile)
        Return loFile
    End Function

    ''' <summary>A random-walk profile (mm): its slope spectrum is flat, as a road's roughly is.</summary>
    Private Shared Function RandomWalk(aiCount As Integer, aiSeed As Integer, afStep As Double) As Double()
        Dim loRandom As New Random(aiSeed)
        Dim laZ(aiCount - 1) As Double
        For i As Integer = 1 To aiCount - 1
            laZ(i) = laZ(i - 1) + afStep * (loRandom.NextDouble() - 0.5)
        Next
        Return laZ
    End Function

    ''' <summary>The project's analysis of the type, on its original template, as its screen opens it.</summary>
    Private Shared Function Analysis(Of T As IAnalysis)(aeType As eAnalysisType) As T
        Dim loAnalysis As IAnalysis = Workspace.Project.Analyses(aeType)
        loAnalysis.LoadFromTemplate(Workspace.AnalysisTemplates.Values.Single(Function(x) x.AnalysisType.GetValue() = aeType AndAlso x.IsOriginal.GetValue()), Workspace.Project.CreateUnitInfo())
        Return DirectCast(loAnalysis, T)
    End Function

    Private Shared Function SelectionOf(aoAnalysis As IAnalysis, aoFile As DataFile) As String
        Return aoAnalysis.SelectedProfiles.First(Function(s) s.FileKey.GetValue() = aoFile.Key.GetValue()).Key
    End Function

    <Fact>
    Public Sub RideQualityDoublesWithTheProfileAndIsZeroWhenFlat()
        Dim laLeft As Double() = RandomWalk(4001, 1, 0.6), laRight As Double() = RandomWalk(4001, 2, 0.6)
        Dim loRough As DataFile = AddFile(0.05F, Function(i) laLeft(i), Function(i) laRight(i), 4001)
        Dim loDouble As DataFile = AddFile(0.05F, Function(i) 2 * laLeft(i), Function(i) 2 * laRight(i), 4001)
        Dim loFlat As DataFile = AddFile(0.05F, Function(i) 0, Function(i) 0, 4001)
        Dim loFiles As DataFileCollection = Workspace.Project.Files
        Dim loRQ = Analysis(Of Analyses.RQ.Analysis)(eAnalysisType.RideQuality)

        ' IRI of each left wheel path over the whole profile; a base length longer than the profile fails
        loRQ.AddSelection(eChannelType.Left, loFiles)
        loRQ.AddSelection(eChannelType.Right, {loRough})
        Assert.True(loRQ.Analyze(loFiles))
        Dim IRI = Function(f As DataFile) loRQ.CurrentRQIndex.ResultsFull1(SelectionOf(loRQ, f)).Statistic.GetValue(eUnit.MetersPerKM)
        Dim lfIRI As Single = IRI(loRough)
        Dim lfRightIRI As Single = loRQ.CurrentRQIndex.ResultsFull1(loRough.Key.GetValue() & "|" & loRough.Profiles.ItemByType(eChannelType.Right).Key).Statistic.GetValue(eUnit.MetersPerKM)
        Assert.InRange(lfIRI, 0.5F, 10.0F)
        Assert.Equal(2 * lfIRI, IRI(loDouble), 2)
        Assert.Equal(0.0F, IRI(loFlat))

        loRQ.RQInterval.SetValue(Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous)
        loRQ.CurrentRQIndex.ContinuousSegmentLength.SetValue(500.0F, eUnit.Meters)
        Assert.False(loRQ.Analyze(loFiles))

        ' Half-car and mean of both wheel paths
        loRQ.RQInterval.SetValue(Analyses.RQ.RQIntervalType.eRQIntervalType.Full)
        Dim Index = Function(aeIndex As RideQualityIndex, f As DataFile) FullIndex(loRQ, aeIndex, f)
        Dim lfMRI As Single = Index(RideQualityIndex.MRI, loRough)
        Assert.Equal((lfIRI + lfRightIRI) / 2, lfMRI, 2)
        Assert.InRange(Index(RideQualityIndex.HRI, loRough), 0.2F * lfMRI, lfMRI)
        Assert.Equal(0.0F, Index(RideQualityIndex.HRI, loFlat))
    End Sub

    Private Shared Function FullIndex(loRQ As Analyses.RQ.Analysis, aeIndex As RideQualityIndex, f As DataFile) As Single
        loRQ.RQIndex.SetValue(aeIndex)
        loRQ.SelectedProfiles.Clear()
        loRQ.AddSelectionAll(Workspace.Project.Files)
        Assert.True(loRQ.Analyze(Workspace.Project.Files))
        Return loRQ.CurrentRQIndex.ResultsFull1(SelectionOf(loRQ, f)).Statistic.GetValue()
    End Function

    <Fact>
    Public Sub RideNumberIsFiveWhenFlatAndFallsWithRoughness()
        Dim laLeft As Double() = RandomWalk(4001, 1, 0.6)
        Dim loRough As DataFile = AddFile(0.05F, Function(i) laLeft(i), Function(i) laLeft(i), 4001)
        Dim loDouble As DataFile = AddFile(0.05F, Function(i) 2 * laLeft(i), Function(i) 2 * laLeft(i), 4001)
        Dim loFlat As DataFile = AddFile(0.05F, Function(i) 0, Function(i) 0, 4001)
        Dim loRQ = Analysis(Of Analyses.RQ.Analysis)(eAnalysisType.RideQuality)
        Dim lfRN As Single = FullIndex(loRQ, RideQualityIndex.RN, loRough)
        Assert.InRange(lfRN, 0.5F, 4.9F)
        Assert.InRange(FullIndex(loRQ, RideQualityIndex.RN, loDouble), 0.0F, lfRN)
        Assert.Equal(5.0F, FullIndex(loRQ, RideQualityIndex.RN, loFlat))
    End Sub

    <Fact>
    Public Sub RideQualityOfBothWheelPathsKeepsEachPathUnderTheProfileSelection()
        Dim laLeft As Double() = RandomWalk(4001, 1, 0.6), laRight As Double() = RandomWalk(4001, 2, 0.6)
        Dim loFile As DataFile = AddFile(0.05F, Function(i) laLeft(i), Function(i) laRight(i), 4001)
        Dim loRQ = Analysis(Of Analyses.RQ.Analysis)(eAnalysisType.RideQuality)
        ' The left profiles chosen from the ribbon; the results view and reports read each wheel path back under that selection
        loRQ.RQIndex.SetValue(RideQualityIndex.MRIandIRI)
        loRQ.AddSelection(eChannelType.Left, Workspace.Project.Files)
        Assert.True(loRQ.Analyze(Workspace.Project.Files))
        Dim lsKey As String = SelectionOf(loRQ, loFile)
        With loRQ.CurrentRQIndex
            Assert.Equal((.ResultsFull2(lsKey).Statistic.GetValue() + .ResultsFull3(lsKey).Statistic.GetValue()) / 2, .ResultsFull1(lsKey).Statistic.GetValue(), 2)
        End With
        loRQ.RQIndex.SetValue(RideQualityIndex.HRIandIRI)
        loRQ.RQInterval.SetValue(Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)
        loRQ.CurrentRQIndex.FixedSegmentLength.SetValue(50.0F, eUnit.Meters)
        Assert.True(loRQ.Analyze(Workspace.Project.Files))
        Assert.Equal(4, loRQ.CurrentRQIndex.ResultsFixed2(lsKey).SegmentStats.Count)
    End Sub

    <Theory>
    <InlineData(Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)>
    <InlineData(Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous)>
    Public Sub RideQualityInIntervalsAveragesToTheWholeProfile(aeInterval As Analyses.RQ.RQIntervalType.eRQIntervalType)
        Dim laLeft As Double() = RandomWalk(4001, 1, 0.6)
        Dim loRough As DataFile = AddFile(0.05F, Function(i) laLeft(i), Function(i) laLeft(i), 4001)
        Dim loRQ = Analysis(Of Analyses.RQ.Analysis)(eAnalysisType.RideQuality)
        loRQ.AddSelection(eChannelType.Left, Workspace.Project.Files)
        Assert.True(loRQ.Analyze(Workspace.Project.Files))
        Dim lfIRI As Single = loRQ.CurrentRQIndex.ResultsFull1(SelectionOf(loRQ, loRough)).Statistic.GetValue(eUnit.MetersPerKM)
        loRQ.CurrentRQIndex.FixedSegmentLength.SetValue(50.0F, eUnit.Meters)
        loRQ.CurrentRQIndex.ContinuousSegmentLength.SetValue(20.0F, eUnit.Meters)
        loRQ.RQInterval.SetValue(aeInterval)
        Assert.True(loRQ.Analyze(Workspace.Project.Files))
        If aeInterval = Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed Then
            Dim loSegments = loRQ.CurrentRQIndex.ResultsFixed1(SelectionOf(loRQ, loRough)).SegmentStats
            Assert.Equal(4, loSegments.Count)
            Assert.Equal(lfIRI, loSegments.Average(Function(s) s.Value.GetValue(eUnit.MetersPerKM)), 1)
        Else
            Dim laContinuous As Single() = loRQ.CurrentRQIndex.ResultsContinuous(SelectionOf(loRQ, loRough)).OutputCropped.GetValues(eUnit.MetersPerKM)
            Assert.Equal(4001, laContinuous.Length)
            Assert.InRange(laContinuous.Average(), 0.9F * lfIRI, 1.1F * lfIRI)
        End If
    End Sub
    <Fact>
    Public Sub PowerSpectralDensityOfASinePeaksAtItsWavenumber()
        ' A 4 mm sine of 5 m wavelength on a random walk, 200 m long
        Dim laNoise As Double() = RandomWalk(4001, 3, 0.05)
        AddFile(0.05F, Function(i) 4 * Math.Sin(2 * Math.PI * i * 0.05 / 5) + laNoise(i), Function(i) 0, 4001)
        Dim loPSD = Analysis(Of Analyses.PSD.Analysis)(eAnalysisType.PowerSpectralDensity)
        loPSD.AddSelection(eChannelType.Left, Workspace.Project.Files)
        Assert.True(loPSD.Analyze())
        Dim loResult As Analyses.PSD.Result = loPSD.Results.Values.Single()
        Dim laWaveNumbers As Single() = loResult.WaveNumber.GetValues(eUnit.CyclePerMeter)
        Dim laElevation As Single() = loResult.Elevation.GetValues()
        Dim laSlope As Single() = loResult.Slope.GetValues()
        Assert.InRange(laWaveNumbers(Array.IndexOf(laElevation, laElevation.Max())), 0.19F, 0.21F)
        Assert.InRange(laWaveNumbers(Array.IndexOf(laSlope, laSlope.Max())), 0.19F, 0.21F)
    End Sub

    <Fact>
    Public Sub PowerSpectralDensityFailsOnTooFewPoints()
        AddFile(0.05F, Function(i) i Mod 3, Function(i) 0, 10)
        Dim loPSD = Analysis(Of Analyses.PSD.Analysis)(eAnalysisType.PowerSpectralDensity)
        loPSD.AddSelection(eChannelType.Left, Workspace.Project.Files)
        Assert.False(loPSD.Analyze())
    End Sub
    ''' <summary>300 m of smooth road with 20 m of 6 mm bumps every 2 m from 140 m on, imported and selected for smoothness assurance.</summary>
    Private Shared Function SmoothnessOfARoughPatch() As Analyses.SAM.Analysis
        Dim laNoise As Double() = RandomWalk(6001, 4, 0.2)
        Dim Road = Function(i As Integer) laNoise(i) + If(i >= 2800 AndAlso i < 3200, 6 * Math.Max(0, Math.Sin(2 * Math.PI * i * 0.05 / 2)), 0)
        Dim loFile As DataFile = AddFile(0.05F, Road, Road, 6001)
        Dim loSAM = Analysis(Of Analyses.SAM.Analysis)(eAnalysisType.SmoothnessAssurance)
        loSAM.AddSelection(loFile.Key.GetValue())
        Assert.True(loSAM.AnalyzeBeforeGrinding(Workspace.Project.Files, Workspace.Project.CreateUnitInfo()))
        Return loSAM
    End Function

    ''' <summary>Adds a location ground half an inch deep over the first 100 samples and one that is off, with a depth limit that the first exceeds.</summary>
    Private Shared Function DeepAndOffLocations(aStrategy As Analyses.Grinding.GrindingStrategy) As Analyses.Grinding.GrindingLocation()
        aStrategy.MaxGrindingDepth.SetValue(0.01F)
        Dim laLocations = {aStrategy.GrindingLocations.Add(), aStrategy.GrindingLocations.Add()}
        For Each loLocation In laLocations
            loLocation.StartIndex.SetValue(0)
            loLocation.StopIndex.SetValue(100)
            loLocation.Direction.SetValue(Analyses.Grinding.eGrindingDirection.Forward)
            loLocation.HeadHeight.SetValue(0.5F)
        Next
        laLocations(0).Enabled.SetValue(True)
        Return laLocations
    End Function

    <Fact>
    Public Sub SmoothnessGrindsTheRoughPatchAndGrindingLowersItsRoughness()
        Dim loSAM As Analyses.SAM.Analysis = SmoothnessOfARoughPatch()
        ' Fixed intervals of 528 ft: the first holds the patch
        Dim Segments = Function(abAfter As Boolean) loSAM.Results.RQFixed(Analyses.SAM.eSAMResultItemNumber.Item1, abAfter).SegmentStats.Select(Function(x) x.Value.GetValue(eUnit.MetersPerKM)).ToArray()
        Dim laBefore As Single() = Segments(False)
        Assert.Equal(2, laBefore.Length)
        Assert.True(laBefore(0) > 3 * laBefore(1))
        ' At 60 in/mi only the interval with the patch is over the threshold
        loSAM.SelectedFixedInterval.Threshold.SetValue(60, eUnit.InchesPerMile)
        Assert.True(loSAM.AnalyzeBeforeGrinding(Workspace.Project.Files, Workspace.Project.CreateUnitInfo()))
        Assert.Equal({True, False}, loSAM.Results.RQFixed(Analyses.SAM.eSAMResultItemNumber.Item1, False).SegmentStats.Select(Function(x) x.ExceedsThreshold).ToArray())

        Assert.True(loSAM.CreateRecommendedStrategy(Workspace.Project.Files.AsReadOnlyDictionary(), Workspace.Project.CreateUnitInfo()))
        Assert.Contains(loSAM.SelectedGrindingStrategy.GrindingLocations, Function(l) l.StartIndex.GetValue() <= 3000 AndAlso l.StopIndex.GetValue() >= 3000)
        Assert.True(loSAM.Grind(Workspace.Project.Files, Workspace.Project.CreateUnitInfo()))
        Assert.True(Segments(True)(0) < 0.6F * laBefore(0))
        ' A location that is off is not ground: ground too deep at the section's first sample, only the location there is warned
        Dim laLocations = DeepAndOffLocations(loSAM.SelectedGrindingStrategy)
        loSAM.RefreshLocationWarnings()
        Assert.Equal({True, False}, laLocations.Select(Function(l) l.DeepGrindingWarning.GetValue()).ToArray())

        ' A profile shorter than the long continuous base length (528 ft) has no must-grind windows
        Dim loShort As DataFile = AddFile(0.05F, Function(i) i Mod 7, Function(i) i Mod 5, 2000)
        loSAM.SelectedProfiles.Clear()
        loSAM.AddSelection(loShort.Key.GetValue())
        Assert.False(loSAM.CreateRecommendedStrategy(Workspace.Project.Files.AsReadOnlyDictionary(), Workspace.Project.CreateUnitInfo()))
    End Sub

    <Fact>
    Public Sub SmoothnessHistogramCountsTheRoughPatchOverTheUpperBound()
        Dim loSAM As Analyses.SAM.Analysis = SmoothnessOfARoughPatch()
        Dim loShort As Analyses.RQ.ResultsContinuous = loSAM.Results.RQContinuous(Analyses.SAM.eSAMResultItemNumber.Item1, False, eContinuousType.ShortContinuous)
        Assert.Equal(6001, loShort.OutputCropped.Length)
        Assert.InRange(loShort.HistogramResults.Statistic.GetValues().Last(), 5.0F, 15.0F)
        Assert.InRange(loShort.HistogramResults.Statistic.GetValues().Sum(), 99.0F, 101.0F)
    End Sub

    <Fact>
    Public Sub SmoothnessFixedChartScalesBarsAndThresholdAlike()
        SmoothnessOfARoughPatch().SelectedFixedInterval.Threshold.SetValue(60, eUnit.InchesPerMile)
        ' Drawn while the chart is still small, then laid out larger by its window
        Dim loChart As New LORDATIX.UI.Win.ChartEx() With {.Size = New Drawing.Size(400, 120)}
        Reports.Analyses.SAM.Charts.DrawFixed(loChart, False, Analyses.SAM.eSAMResultItemNumber.Item1)
        Dim lfSmallUnit As Double = loChart.ChartArea.AxisX.UnitMajor
        loChart.Size = New Drawing.Size(800, 500)
        Using loImage As New Drawing.Bitmap(loChart.GetImage(Drawing.Imaging.ImageFormat.Png, New Drawing.Size(800, 500)))
            ' The threshold's axis reaches the highest "No Grinding" bar, as the bars' axis does
            Dim lfHighest As Double = loChart.ChartGroups.Group1.ChartData.MaxY
            Assert.InRange(loChart.ChartArea.AxisY.Max, lfHighest, 2 * lfHighest)
            Assert.Equal(loChart.ChartArea.AxisY2.Max, loChart.ChartArea.AxisY.Max)
            ' and the bars are filled in their legend's colour
            Assert.Equal(Drawing.Color.SandyBrown.ToArgb(), loImage.GetPixel(100, 150).ToArgb())
        End Using
        ' Its axes are labelled in the steps they are drawn in, in the format that DrawFixed chose
        For Each loAxis As C1.Win.C1Chart.Axis In {loChart.ChartArea.AxisX, loChart.ChartArea.AxisY}
            Dim laLabels As String() = Enumerable.Range(0, CInt((loAxis.Max - loAxis.Min) / loAxis.UnitMajor) + 1).Select(Function(i) (loAxis.Min + i * loAxis.UnitMajor).ToString(loAxis.AnnoFormatString)).ToArray()
            Assert.Equal(laLabels.Length, laLabels.Distinct().Count())
        Next
        ' with more ticks at the larger size
        Assert.True(loChart.ChartArea.AxisX.UnitMajor < lfSmallUnit)
        ' Drawn again at that size, as after Grind, the bars' axis still ends where the threshold's does
        Reports.Analyses.SAM.Charts.DrawFixed(loChart, False, Analyses.SAM.eSAMResultItemNumber.Item1)
        Assert.Equal(loChart.ChartArea.AxisY.UnitMajor, loChart.ChartArea.AxisY2.UnitMajor)
        Assert.Equal(loChart.ChartArea.AxisY.Max, loChart.ChartArea.AxisY2.Max)
    End Sub

    <Fact>
    Public Sub SmoothnessRideNumberIsUnitlessAndFillsItsHistogram()
        Dim loSAM As Analyses.SAM.Analysis = SmoothnessOfARoughPatch()
        loSAM.SelectedShortContinuousKey.SetValue(loSAM.RideQualityInputs.Values.Single(Function(x) x.AnalysisType = Analyses.SAM.RideQualityAnalysisType.ShortContinuous AndAlso x.RideQualityIndex = RideQualityIndex.RN).Key)
        Assert.True(loSAM.AnalyzeBeforeGrinding(Workspace.Project.Files, Workspace.Project.CreateUnitInfo()))
        Dim loShort As Analyses.RQ.ResultsContinuous = loSAM.Results.RQContinuous(Analyses.SAM.eSAMResultItemNumber.Item1, False, eContinuousType.ShortContinuous)
        Assert.False(loShort.OutputCropped.HasUnits)
        Assert.InRange(loShort.OutputCropped.GetValues().Min(), 0.0F, 4.0F)
        Assert.InRange(loShort.OutputCropped.GetValues().Max(), 4.0F, 5.0F)
        Assert.InRange(loShort.HistogramResults.Statistic.GetValues().Sum(), 99.0F, 101.0F)
    End Sub
    ''' <summary>200 m of smooth road with 20 m of 6 mm bumps every 2 m from 90 m on, analysed for a type I weigh-in-motion site.</summary>
    Private Shared Function WeighInMotionSiteWithBumps() As Analyses.OWL.Analysis
        Dim laNoise As Double() = RandomWalk(4001, 5, 0.2)
        Dim Road = Function(i As Integer) laNoise(i) + If(i >= 1800 AndAlso i < 2200, 6 * Math.Max(0, Math.Sin(2 * Math.PI * i * 0.05 / 2)), 0)
        Dim loFile As DataFile = AddFile(0.05F, Road, Road, 4001)
        Dim loOWL = Analysis(Of Analyses.OWL.Analysis)(eAnalysisType.OWL)
        loOWL.AddSelection(loFile.Key.GetValue(), loFile.Profiles.ItemByType(eChannelType.Left).Key)
        loOWL.SiteType.SetValue(Analyses.OWL.OwlSiteType.Type1)
        Assert.True(loOWL.AnalyzeBeforeGrinding())
        Return loOWL
    End Function

    <Fact>
    Public Sub WeighInMotionIndexRisesOverTheBumps()
        Dim loOWL As Analyses.OWL.Analysis = WeighInMotionSiteWithBumps()
        Dim laIndex As Single() = loOWL.BeforeGrindingResults.WIMIndexCropped.GetValues(eUnit.MetersPerKM)
        Dim liStart As Integer = loOWL.BeforeGrindingResults.UncroppedStartIndex.GetValue()
        Dim lfUpper As Single = loOWL.SiteThresholds.Upper(Analyses.OWL.OwlSiteType.Type1).GetValue(eUnit.MetersPerKM)
        Dim lfLower As Single = loOWL.SiteThresholds.Lower(Analyses.OWL.OwlSiteType.Type1).GetValue(eUnit.MetersPerKM)
        ' Over the upper threshold once the bumps are in the 60 m approach, under the lower before and after
        Assert.True(laIndex.Take(1800 - liStart).Max() < lfLower)
        Assert.True(laIndex.Skip(2200 - liStart).Take(800).Min() > lfUpper)
        Assert.True(laIndex.Skip(3400 - liStart).Max() < lfLower)
        Assert.Contains(loOWL.BeforeGrindingResults.AcceptableSegments, Function(x) x.StartIndex.GetValue() <= 2000 AndAlso x.StopIndex.GetValue() >= 2000)

        ' Two points give no index
        Dim loShort As DataFile = AddFile(0.05F, Function(i) i, Function(i) i, 2)
        loOWL.SelectedProfiles.Clear()
        loOWL.AddSelection(loShort.Key.GetValue(), loShort.Profiles.ItemByType(eChannelType.Left).Key)
        Assert.False(loOWL.AnalyzeBeforeGrinding())
    End Sub

    <Fact>
    Public Sub WeighInMotionIndexFallsUnderTheThresholdAfterGrinding()
        Dim loOWL As Analyses.OWL.Analysis = WeighInMotionSiteWithBumps()
        Assert.True(loOWL.CreateRecommendedStrategy(Workspace.Project.Files.AsReadOnlyDictionary(), Workspace.Project.CreateUnitInfo()))
        Assert.Contains(loOWL.SelectedGrindingStrategy.GrindingLocations, Function(l) l.StartIndex.GetValue() <= 2000 AndAlso l.StopIndex.GetValue() >= 2000)
        Assert.True(loOWL.Grind(Workspace.Project.Files))
        Dim laLocations = DeepAndOffLocations(loOWL.SelectedGrindingStrategy)
        loOWL.RefreshLocationWarnings(Workspace.Project.Files.AsReadOnlyDictionary())
        Assert.Equal({True, False}, laLocations.Select(Function(l) l.DeepGrindingWarning.GetValue()).ToArray())
        ' The detailed report titles each of its columns, the after-grinding locations among them
        Dim loTable = ZaldaTix.Reports.Analyses.OWL.Tables.CollectContinuousProfiles(loOWL)
        Assert.Equal(loTable.Values.Count, loTable.Titles.Count)
        Assert.True(loOWL.AfterGrindingResults.WIMIndexCropped.GetValues(eUnit.MetersPerKM).Max() < loOWL.SiteThresholds.Upper(Analyses.OWL.OwlSiteType.Type1).GetValue(eUnit.MetersPerKM))
    End Sub
    <Fact>
    Public Sub PrecisionAndBiasOfRepeatRunsIsTheirScatter()
        ' A reference and ten repeat runs, 1057 points a foot apart, each run off by up to 0.5 mm at random
        Dim laReference As Double() = RandomWalk(1057, 6, 2)
        Dim loRandom As New Random(7)
        Dim loPB = Analysis(Of Analyses.PB.Analysis)(eAnalysisType.PrecisionBias)
        For liRun As Integer = 0 To 10
            Dim laRun As Double() = laReference.Select(Function(z) If(liRun = 0, z, z + loRandom.NextDouble() - 0.5)).ToArray()
            Dim loRun As DataFile = AddFile(0.3048F, Function(i) laRun(i), Function(i) laRun(i), 1057)
            loPB.AddSelection(loRun.Key.GetValue(), loRun.Profiles.ItemByType(eChannelType.Left).Key)
        Next
        loPB.SelectedProfiles(0).IsReference.SetValue(True)
        Assert.True(loPB.Validate())
        Assert.True(loPB.Analyze())
        ' The scatter of a uniform 1 mm spread is 0.29 mm; the average of ten runs lies close to the reference
        Assert.InRange(loPB.Results.Precision.GetValue(eUnit.Millimeters), 0.25F, 0.33F)
        Assert.Equal(1, loPB.Results.PrecisionClassification.GetValue())
        Assert.InRange(loPB.Results.Bias.GetValue(eUnit.Millimeters), 0.02F, 0.15F)

        ' The reference and one run give no precision
        While loPB.SelectedProfiles.Count > 2
            loPB.SelectedProfiles.RemoveAt(2)
        End While
        Assert.False(loPB.Validate())
        Assert.False(loPB.Analyze())
    End Sub
    <Fact>
    Public Sub CertificationAgreesFullyWithItselfAndLessWithAShiftedRun()
        ' A reference and three runs of 150 m, compared through the IRI filter: the same profile, the same 0.5 m further on, and the same 3 m further on
        Dim laRoad As Double() = RandomWalk(3200, 8, 0.6)
        Dim Run = Function(aiShift As Integer) AddFile(0.05F, Function(i) laRoad(i + aiShift), Function(i) laRoad(i + aiShift), 3000)
        Dim loReference As DataFile = Run(0), loSame As DataFile = Run(0), loNear As DataFile = Run(10), loFar As DataFile = Run(60)
        Dim loPC = Analysis(Of Analyses.PC.Analysis)(eAnalysisType.ProfilerCertification)
        loPC.BasisFilter.FilterType.SetValue(eWavelengthFilterType.IRI)
        loPC.CompFilter.FilterType.SetValue(eWavelengthFilterType.IRI)
        loPC.AddSelectionAll(Workspace.Project.Files)
        loPC.SelectedProfiles.First(Function(x) x.FileKey.GetValue() = loReference.Key.GetValue()).IsReference.SetValue(True)
        loPC.SelectedProfiles.SetRunNumbers()
        Assert.True(loPC.Validate())
        Assert.True(loPC.Analyze())
        Dim Accuracy = Function(f As DataFile) loPC.ResultsAccuracyLeft.ComparisonStats(loReference.Key.GetValue() & "|" & f.Key.GetValue())
        Assert.InRange(Accuracy(loSame).Correlation.GetValue(), 99.0F, 100.0F)
        Assert.Equal(0.0F, Accuracy(loSame).OptimalDistanceOffset.GetValue(eUnit.Meters))
        ' Within the 5 ft scanned the shift is found; beyond it the runs agree less
        Assert.InRange(Accuracy(loNear).Correlation.GetValue(), 95.0F, 100.0F)
        Assert.InRange(Math.Abs(Accuracy(loNear).OptimalDistanceOffset.GetValue(eUnit.Meters)), 0.45F, 0.55F)
        Assert.True(Accuracy(loFar).Correlation.GetValue() < 80.0F)

        ' A run too short to compare fails the analysis
        Dim loShort As DataFile = AddFile(0.05F, Function(i) laRoad(i), Function(i) laRoad(i), 8)
        loPC.AddSelection(loShort)
        loPC.SelectedProfiles.SetRunNumbers()
        Assert.False(loPC.Analyze())
    End Sub
    <Fact>
    Public Sub SynchronizationFindsTheOffsetOfARunThatStartedLater()
        ' Two runs of 150 m over the same road, the second started 1 m further on
        Dim laRoad As Double() = RandomWalk(3100, 9, 0.6)
        Dim loBasis As DataFile = AddFile(0.05F, Function(i) laRoad(i), Function(i) laRoad(i), 3000)
        Dim loLater As DataFile = AddFile(0.05F, Function(i) laRoad(i + 20), Function(i) laRoad(i + 20), 3000)
        Dim loAPS = Analysis(Of Analyses.APS.Analysis)(eAnalysisType.APS)
        loAPS.BasisFilter.FilterType.SetValue(eWavelengthFilterType.IRI)
        loAPS.CompFilter.FilterType.SetValue(eWavelengthFilterType.IRI)
        loAPS.AddSelectionAll(Workspace.Project.Files)
        loAPS.SelectedProfiles.First(Function(x) x.FileKey.GetValue() = loBasis.Key.GetValue()).IsReference.SetValue(True)
        Assert.True(loAPS.Validate())
        Assert.True(loAPS.Analyze())
        Dim loResult As Analyses.APS.Results = loAPS.Results(loLater.Key.GetValue())
        Assert.InRange(loResult.MaxCorrelationValue.GetValue(), 95.0F, 100.0F)
        ' Its first point lies 1 m along the basis, the distance offset that applying the result gives it
        Assert.InRange(loResult.RelativeOffset.GetValue(eUnit.Meters), 0.95F, 1.05F)
        Assert.InRange(loResult.AbsoluteOffset.GetValue(eUnit.Meters), 0.95, 1.05)

        ' Synchronized again to a shorter basis, the basis window lies within it
        Dim loShorter As DataFile = AddFile(0.05F, Function(i) laRoad(i), Function(i) laRoad(i), 2000)
        loAPS.SelectedProfiles.RemoveByFile(loBasis.Key.GetValue())
        loAPS.AddSelection(loShorter.Key.GetValue())
        loAPS.SelectedProfiles.First(Function(x) x.FileKey.GetValue() = loShorter.Key.GetValue()).IsReference.SetValue(True)
        Assert.True(loAPS.Analyze())
        Assert.InRange(loAPS.BasisMaxStopIndex, loAPS.BasisMinStartIndex, 1999)

        ' A comparison too short to synchronize fails the analysis
        Dim loShort As DataFile = AddFile(0.05F, Function(i) laRoad(i), Function(i) laRoad(i), 8)
        loAPS.AddSelection(loShort.Key.GetValue())
        Assert.False(loAPS.Analyze())
    End Sub
    ''' <summary>Concrete slabs 4.5 m long (0.025 m samples), each 2 mm lower than the one before, with a 3 mm saw-cut dip at each joint; the editor finds its joints.</summary>
    Private Shared Function FaultedSlabs() As DataFile
        Dim laTexture As Double() = RandomWalk(3601, 10, 0.05)
        Dim Slab = Function(i As Integer) laTexture(i) - 2 * (i \ 180) - If(i Mod 180 = 0 AndAlso i > 0, 3, 0)
        Dim loFile As DataFile = AddFile(0.025F, Slab, Slab, 3601)
        Workspace.Project.Editor.NominalJointSpacing.SetValue(4.5F, eUnit.Meters)
        Workspace.Project.Editor.FindJoints(loFile)
        Return loFile
    End Function

    <Fact>
    Public Sub EditorFindsTheJointsBetweenTheSlabs()
        Dim loFile As DataFile = FaultedSlabs()
        Dim loJoints = loFile.Profiles.ItemByType(eChannelType.Left).Joints
        Assert.Equal(Enumerable.Range(1, 19).Select(Function(j) 180.0 * j), loJoints.Select(Function(x) Math.Round(x.LocationIndex.GetValue())))
        Assert.All(loJoints, Sub(x) Assert.Equal(eJointNote.Joint, x.JointNote.GetValue()))

        ' Too few points to look for joints: the profile keeps none
        Dim loShort As DataFile = AddFile(0.025F, Function(i) i, Function(i) i, 3)
        Workspace.Project.Editor.FindJoints(loShort)
        Assert.Empty(loShort.Profiles.ItemByType(eChannelType.Left).Joints)
    End Sub

    <Fact>
    Public Sub FaultingIsTheStepAtEachJoint()
        Dim loFile As DataFile = FaultedSlabs()
        Dim loAFM = Analysis(Of Analyses.AFM.Analysis)(eAnalysisType.AutomatedFaulting)
        loAFM.AddSelection(loFile)
        Assert.True(loAFM.Validate())
        Assert.True(loAFM.Analyze())
        Dim laFaulting = loAFM.Segments.Values.SelectMany(Function(c) c).SelectMany(Function(x) x.Joints).Select(Function(j) DirectCast(j, Analyses.AFM.AfmJoint).Faulting.GetValue(eUnit.Millimeters)).ToArray()
        Assert.Equal(2 * 19, laFaulting.Length)
        Assert.All(laFaulting, Sub(f) Assert.InRange(f, 1.8F, 2.2F))

        ' A joint on the section's last point lies in the last segment
        Dim loLast As New Joint()
        loLast.JointNote.SetValue(eJointNote.Joint)
        loLast.LocationIndex.SetValue(3600)
        loFile.Profiles.ItemByType(eChannelType.Left).Joints.Add(loLast)
        Assert.True(loAFM.Analyze())
        Assert.Contains(loAFM.Segments.Values.SelectMany(Function(c) c.Last().Joints), Function(j) j.LocationIndex.GetValue() = 3600)

        ' Three points are too few to fault a joint
        Dim loShort As DataFile = AddFile(0.025F, Function(i) i, Function(i) i, 3)
        Dim loJoint As New Joint()
        loJoint.JointNote.SetValue(eJointNote.Joint)
        loJoint.LocationIndex.SetValue(1)
        loShort.Profiles.ItemByType(eChannelType.Left).Joints.Add(loJoint)
        loAFM.SelectedProfiles.Clear()
        loAFM.AddSelection(loShort)
        Assert.False(loAFM.Analyze())
    End Sub
    <Fact>
    Public Sub EditorHighPassFilterKeepsTheShortWaveOnly()
        ' A 20 mm wave 50 m long under a 2 mm wave 1 m long, 100 m
        Dim loFile As DataFile = AddFile(0.05F, Function(i) 20 * Math.Sin(2 * Math.PI * i * 0.05 / 50) + 2 * Math.Sin(2 * Math.PI * i * 0.05), Function(i) 0, 2001)
        Dim loEditor As Editor = Workspace.Project.Editor
        loEditor.FilterInputs.FilterType.SetValue(eWavelengthFilterType.Butterworth3Highpass)
        loEditor.FilterInputs.HPLongCutoff.SetValue(10.0F, eUnit.Meters)
        Assert.True(loEditor.RunFilter(loFile))
        Dim laFiltered As Single() = loEditor.FilteredProfiles(0).CroppedValues.GetValues(eUnit.Millimeters)
        Assert.InRange(laFiltered.Skip(400).Take(1200).Max(), 1.8F, 2.3F)
        Assert.InRange(laFiltered.Skip(400).Take(1200).Min(), -2.3F, -1.8F)

        ' A moving average 200 m long does not fit the profile
        loEditor.FilterInputs.FilterType.SetValue(eWavelengthFilterType.MovingAverageHighpass)
        loEditor.FilterInputs.MALongCutoff.SetValue(200.0F, eUnit.Meters)
        Assert.False(loEditor.RunFilter(loFile))
    End Sub
    <Fact>
    Public Sub RideQualityInIntervalsRefusesTwoSectionsOfOneFileBeforeAFileThatPasses()
        Dim loMixed As DataFile = AddFile(0.05F, Function(i) 0, Function(i) 0, 2001)
        Dim loOther As DataFile = AddFile(0.05F, Function(i) 0, Function(i) 0, 2001)
        Dim loPart As Section = loMixed.Sections.Add("Part")
        loPart.StopIndex = 2000
        Dim loRQ = Analysis(Of Analyses.RQ.Analysis)(eAnalysisType.RideQuality)
        loRQ.RQInterval.SetValue(Analyses.RQ.RQIntervalType.eRQIntervalType.Fixed)
        loRQ.CurrentRQIndex.FixedSegmentLength.SetValue(10.0F, eUnit.Meters)
        Dim AddSelection = Sub(aoFile As DataFile, aeType As eChannelType, asSectionKey As String)
                               Dim loSelection As New SelectedProfile(aoFile.Key.GetValue(), aoFile.Profiles.ItemByType(aeType).Key)
                               loSelection.SectionKey.SetValue(asSectionKey)
                               loRQ.SelectedProfiles.Add(loSelection)
                           End Sub
        AddSelection(loMixed, eChannelType.Left, loMixed.DefaultSectionKey.GetValue())
        AddSelection(loMixed, eChannelType.Right, loPart.Key)
        AddSelection(loOther, eChannelType.Left, loOther.DefaultSectionKey.GetValue())
        Assert.False(loRQ.Validate())
    End Sub
End Class

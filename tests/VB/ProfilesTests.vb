Imports System.IO
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Units
Imports Xunit

''' <summary>
''' Tests of the profile model (033, 034's joints) and the profile file readers and writers (035,
''' 011's helpers), through DataFileFactory as the program calls it, on files the tests write.
''' </summary>
Public Class ProfilesTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "ProfilesTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _factory As New DataFileFactory(New DataFileProcessor())

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    Private Function WriteText(asName As String, ParamArray asLines() As String) As String
        Dim lsPath As String = Path.Combine(_folder, asName)
        File.WriteAllLines(lsPath, asLines)
        Return lsPath
    End Function

    ''' <summary>Two profile columns and an event column, 0.5 ft apart, elevations in inches.</summary>
    Private Function ImportText() As DataFile
        Dim lsPath As String = WriteText("run.txt", "Left,Right,Event", "0.10,0.20,", "0.15,0.25,", "0.20,0.30,Bridge", "0.25,0.35,", "0.30,0.40,", "0.35,0.45,")
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = 0.5F, .SampleIntervalUnit = eUnit.Feet, .ElevationUnit = eUnit.Inches, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.Left)
        loParams.ColumnLocations.Add(eImportColumnType.Right)
        loParams.ColumnLocations.Add(eImportColumnType.EventMarker)
        Assert.True(loParams.IsValid())
        Dim loFile As New DataFile()
        Assert.Equal(1, GenericTextReader.Read(loFile, lsPath, loParams, New DataFileProcessor()))
        Return loFile
    End Function

    <Fact>
    Public Sub DelimitedTextIsImportedWithItsColumnRoles()
        Dim loFile As DataFile = ImportText()
        Assert.Equal(6, loFile.NumPoints.GetValue())
        Assert.Equal(2, loFile.Profiles.Count)
        Assert.Equal(0.25F, loFile.Profiles.First(Function(p) p.Type.GetValue() = eChannelType.Right).Elevation.GetValue(1), 5)
        Assert.Equal("Bridge", loFile.EventMarkers.Single().Text.GetValue())
        Assert.Equal(2, loFile.EventMarkers.Single().PointIndex.GetValue())
    End Sub

    <Fact>
    Public Sub DelimitedTextWithoutAProfileColumnIsRefused()
        Dim lsPath As String = WriteText("events.txt", "Event", "Bridge")
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = 0.5F, .SampleIntervalUnit = eUnit.Feet, .ElevationUnit = eUnit.Inches, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.EventMarker)
        Assert.False(loParams.IsValid())
        Assert.Equal(0, GenericTextReader.Read(New DataFile(), lsPath, loParams, New DataFileProcessor()))
    End Sub

    <Fact>
    Public Sub PpfOfBothVersionsIsRead()
        Dim loFile As DataFile = ImportText()
        For Each leVersion As PpfVersion In {PpfVersion.Version105, PpfVersion.Version106}
            Dim lsPath As String = Path.Combine(_folder, leVersion.ToString() & ".ppf")
            Assert.Equal(1, New PPFWriter() With {.Version = leVersion}.Write(loFile, lsPath))

            Dim loRead As DataFile = _factory.Create(lsPath)

            Assert.Equal(leVersion.ToString(), loRead.Name)
            Assert.Equal(loFile.Profiles(0).Elevation.GetValues(), loRead.Profiles(0).Elevation.GetValues())
            Assert.Equal(0.5F, loRead.SampleInterval.GetValue())
            Assert.Equal(eUnit.Feet, loRead.SampleInterval.Unit.ID)
        Next
    End Sub

    <Fact>
    Public Sub ErdTextFileIsRead()
        Dim lsPath As String = WriteText("road.erd", "ERDFILEV2.00", "2,3,1,1,5,-0.25", "UNITSNAM IN", "XUNITS   FT", "SHORTNAMLElev   RElev   ", "TITLE    Test road", "END", "0.10 0.20", "0.15 0.25", "0.20 0.30")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(3, loFile.NumPoints.GetValue())
        Assert.Equal(eDirectionOfTravel.Reverse, loFile.ProfilerDirection)
        Assert.Equal(0.25F, loFile.SampleInterval.GetValue())
        Assert.Equal("Test road", loFile.SectionTitle.GetValue())
        Assert.Equal(eChannelType.Right, loFile.Profiles(1).Type.GetValue())
        Assert.Equal(eUnit.Inches, loFile.Profiles(1).Elevation.Unit.ID)
        Assert.Equal(New Single() {0.2F, 0.25F, 0.3F}, loFile.Profiles(1).Elevation.GetValues())
    End Sub

    <Fact>
    Public Sub ErdTextWithSignedExponentsIsRead()
        Dim lsPath As String = WriteText("exp.erd", "ERDFILEV2.00", "2,2,1,1,5,0.25", "UNITSNAM IN", "XUNITS   FT", "END", "1.0E+01 2.0E-01", "1.5e+01 2.5e-01")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(New Single() {10.0F, 15.0F}, loFile.Profiles(0).Elevation.GetValues())
        Assert.Equal(New Single() {0.2F, 0.25F}, loFile.Profiles(1).Elevation.GetValues())
    End Sub

    <Fact>
    Public Sub OneChannelFilesWithABlankLineAreRead()
        Dim lsErd As String = WriteText("one.erd", "ERDFILEV2.00", "1,2,1,1,5,0.25", "UNITSNAM IN", "XUNITS   FT", "END", "0.10", "", "0.20", "")
        Dim lsElv As String = WriteText("one.elv", """Dipstick""", "0.010", "", "0.020", "")

        Assert.Equal(New Single() {0.1F, 0.2F}, _factory.Create(lsErd).Profiles(0).Elevation.GetValues())
        Assert.Equal(New Single() {0.01F, 0.02F}, _factory.Create(lsElv).Profiles(0).Elevation.GetValues())
    End Sub

    <Fact>
    Public Sub DipstickElvFileIsRead()
        Dim lsPath As String = WriteText("walk.elv", """Dipstick""", """Run 1""", "0.010", "0.020", "-0.005")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal("walk", loFile.Name)
        Assert.Equal(3, loFile.NumPoints.GetValue())
        Assert.Equal(1.0F, loFile.SampleInterval.GetValue())
        Assert.Equal(eUnit.Feet, loFile.SampleInterval.Unit.ID)
        Assert.Equal(New Single() {0.01F, 0.02F, -0.005F}, loFile.Profiles(0).Elevation.GetValues())
    End Sub

    <Fact>
    Public Sub TexasProFileIsReadWithItsExclusion()
        Dim lsPath As String = WriteText("texas.pro", "HEAD3,07152005,5,07,BRV080,0012+0.5,NB", "CMET3,N1 151", "Van,0,LR,6,i", "First comment", "Second comment",
                                         "1.0,2.0,0", "1.1,2.1,9", "1.2,2.2,9", "1.3,2.3,9", "1.4,2.4,0", "1.5,2.5,0")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(6, loFile.NumPoints.GetValue())
        Assert.Equal("20050715", loFile.DateDataCollected.GetValue())
        Assert.Equal(12.5F, loFile.StartMilepost.GetValue())
        Assert.Equal("Van - N1 151", loFile.ProfilingInstrumentID.GetValue())
        Assert.Equal(New Single() {2.0F, 2.1F, 2.2F, 2.3F, 2.4F, 2.5F}, loFile.Profiles(1).Elevation.GetValues())
        Dim loExclusion As Section = loFile.Sections.Single(Function(s) s.Type.GetValue() = eSectionType.Ignore)
        Assert.Equal(1, loExclusion.StartIndex)
        Assert.Equal(3, loExclusion.StopIndex)
    End Sub

    <Fact>
    Public Sub DynatestRspFileIsRead()
        Dim lsPath As String = WriteText("run.rsp", "5001,0,0,3", "5010,1,0,0,0,0,1,0,2", "5031,""US 52""",
                                         "5405,100.00,100.25,0.10,0.20,0.30", "5405,100.25,100.50,0.11,0.21,0.31", "5405,100.50,100.75,0.12,0.22,0.32", "5405,100.75,101.00,0.13,0.23,0.33")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(4, loFile.NumPoints.GetValue())
        Assert.Equal("US 52", loFile.Roadway.GetValue())
        Assert.Equal(eUnit.Inches, loFile.Profiles(2).Elevation.Unit.ID)
        Assert.Equal(New Single() {0.3F, 0.31F, 0.32F, 0.33F}, loFile.Profiles(2).Elevation.GetValues())
        ' The lead-in and lead-out markers become the full section.
        Dim loFull As Section = loFile.Sections(loFile.Sections.TotalSectionKey)
        Assert.Equal(0, loFull.StartIndex)
        Assert.Equal(3, loFull.StopIndex)
    End Sub

    <Fact>
    Public Sub DynatestRspFileWithOneElevationRowKeepsItsEvent()
        Dim lsPath As String = WriteText("one.rsp", "5001,0,0,2", "5010,1,0,0,0,0,1,0,2", "5405,100.00,100.25,0.10,0.20,0.30", "5416,100.00,""Bridge""")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(1, loFile.NumPoints.GetValue())
        Assert.Equal(0, loFile.EventMarkers.Cast(Of EventMarker)().Single(Function(m) m.Text.GetValue() = "Bridge").PointIndex.GetValue())
    End Sub

    <Fact>
    Public Sub DynatestRspGpsOfDecreasingStationsLiesAlongTheRun()
        Dim lsPath As String = WriteText("back.rsp", "5001,0,0,2", "5010,1,0,0,0,0,1,0,2",
                                         "5405,101.00,100.75,0.10,0.20,0.30", "5405,100.75,100.50,0.11,0.21,0.31", "5280,100.50,100.50,0,0,30.5,-97.5")

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(New Double() {0.5}, loFile.LoggedCoordinateDistance.GetValues())
    End Sub

    ''' <summary>
    ''' An .ard archive as the profiler writes it: a run header, a marker at 5 ft and 41 profile
    ''' records at 4 to the foot whose elevation is 0.01 in times the record; the run lies between
    ''' triggers 8 and 32.
    ''' </summary>
    <Fact>
    Public Sub AmesArdRunIsRead()
        Dim lsMeta As String = WriteText("run.meta", "<MetadataHeader><Parameter><Key>$AssemblyVersion</Key><Value>6.2.0.0</Value></Parameter><SamplesPerFoot>4</SamplesPerFoot><BeginningTrigger>8</BeginningTrigger><EndingTrigger>32</EndingTrigger><District/><Job/><County/><Division/><Lane/><WheelPath/><Pass/><Route/><Comments/><CertificationDate/><SerialNumber/><Resident/><Pavement/><Company/></MetadataHeader>")
        Dim loEvents As New FenveDor.Events()
        loEvents.AddMarker(New FenveDor.Marker(5, FenveDor.EventType.Event, "Bridge"))
        Dim lsEvents As String = Path.Combine(_folder, "run.evt")
        loEvents.Serialize(lsEvents, False)
        Dim loHeader As New MemoryStream()
        Dim loProfileHeader As New FileFormatsStorage.ARD.Header.ProfileHeader() With {.Label = "Left", .TriggersPerFoot = 4, .SamplesPerFoot = 4}
        Call New System.Xml.Serialization.XmlSerializer(GetType(FileFormatsStorage.ARD.Header.ProfileHeader)).Serialize(loHeader, loProfileHeader)
        Dim lsProfile As String = Path.Combine(_folder, "run.pro1")
        Using loWriter As New BinaryWriter(File.Create(lsProfile))
            loWriter.Write(CUShort(loHeader.Length))
            loWriter.Write(loHeader.ToArray())
            For liRecord As Integer = 0 To 40
                loWriter.Write(CByte(0))
                loWriter.Write(liRecord * 20)
                loWriter.Write(0L)
            Next
        End Using
        Dim lsPath As String = Path.Combine(_folder, "run.ard")
        Dim loArchive = FileFormatsStorage.Tar.TarArchive.CreateOutputTarArchive(New FileStream(lsPath, FileMode.Create))
        For Each lsEntry As String In {lsMeta, lsEvents, lsProfile}
            loArchive.WriteEntry(FileFormatsStorage.Tar.TarEntry.CreateEntryFromFile(lsEntry), True)
        Next
        loArchive.Close()

        Dim loFile As DataFile = _factory.Create(lsPath)

        Dim loProfile As Profile = loFile.Profiles.Single()
        Assert.Equal("Left", loProfile.Name.GetValue())
        Assert.Equal(eUnit.Inches, loProfile.Elevation.Unit.ID)
        Dim loFull As Section = loFile.Sections(loFile.Sections.TotalSectionKey)
        Assert.Equal(0.08F, loProfile.Elevation.GetValue(loFull.StartIndex), 5)
        Assert.Equal(0.32F, loProfile.Elevation.GetValue(loFull.StopIndex), 5)
        Assert.Equal("Bridge", loFile.EventMarkers.Single().Text.GetValue())
        Assert.Equal(loFull.StartIndex + 20, loFile.EventMarkers.Single().PointIndex.GetValue())
    End Sub

    ''' <summary>
    ''' An .adf package of two profiles, 2 samples each before the run and 3 in it, 0.25 ft apart,
    ''' where only the second has a sample after the run, and a stretch from 0.25 to 0.5 ft left
    ''' out: the run keeps the length that both profiles hold, and the stretch its place.
    ''' </summary>
    <Fact>
    Public Sub AmesAdfRunIsReadWithItsLeftOutStretch()
        Dim loHeader As New FenveDor.RaltalinData() With {.Version = "5.0"}
        loHeader.Profiles.Add(New FenveDor.Profile(FenveDor.eODS.ODS_1))
        loHeader.Profiles.Add(New FenveDor.Profile(FenveDor.eODS.ODS_2))
        Dim lsHeader As String = Path.Combine(_folder, "run.hdr")
        Using loStream As FileStream = File.Create(lsHeader)
            Call New System.Xml.Serialization.XmlSerializer(GetType(FenveDor.RaltalinData)).Serialize(loStream, loHeader)
        End Using
        Dim loLeft = FenveDor.DefaultSamples.Profile_1.Profile, loRight = FenveDor.DefaultSamples.Profile_2.Profile
        Dim loFrame = Function(aoChannel As FenveDor.SampleDescript, adValue As Double) New FenveDor.Sample(aoChannel, adValue).FiveByteFormat
        Dim lsData As String = Path.Combine(_folder, "run.dat")
        File.WriteAllBytes(lsData, {loFrame(loLeft, 9), loFrame(loRight, 9), loFrame(loLeft, 9), loFrame(loRight, 9), New Byte() {10, 0, 0, 0, 0},
                                    loFrame(loLeft, 0.5), loFrame(loRight, 0.5), loFrame(loLeft, 1), loFrame(loRight, 1), loFrame(loLeft, 1.5), loFrame(loRight, 1.5),
                                    New Byte() {15, 0, 0, 0, 0}, loFrame(loRight, 7)}.SelectMany(Function(x) x).ToArray())
        Dim loEvents As New FenveDor.Events()
        loEvents.AddIgnore(New FenveDor.Ignore(0.25, 0.5), False)
        Dim lsEvents As String = Path.Combine(_folder, "run.evt")
        loEvents.Serialize(lsEvents, False)
        Dim loCrc = Function(asFile As String) FileFormatsStorage.Checksum.Crc32.GetChecksum(New MemoryStream(File.ReadAllBytes(asFile)))
        Dim lsCheck As String = Path.Combine(_folder, "run.chk")
        Using loStream As FileStream = File.Create(lsCheck)
            Call New System.Xml.Serialization.XmlSerializer(GetType(FileFormatsStorage.Checksum.IntegrityCheck)).Serialize(loStream,
                New FileFormatsStorage.Checksum.IntegrityCheck() With {.Header = loCrc(lsHeader), .Data = loCrc(lsData), .Events = loCrc(lsEvents)})
        End Using
        Dim lsPath As String = Path.Combine(_folder, "run.adf")
        Dim loArchive = FileFormatsStorage.Tar.TarArchive.CreateOutputTarArchive(New FileStream(lsPath, FileMode.Create))
        For Each lsEntry As String In {lsHeader, lsData, lsEvents, lsCheck}
            loArchive.WriteEntry(FileFormatsStorage.Tar.TarEntry.CreateEntryFromFile(lsEntry), True)
        Next
        loArchive.Close()

        Dim loFile As DataFile = _factory.Create(lsPath)

        Assert.Equal(5, loFile.NumPoints.GetValue())
        Assert.Equal(New Single() {9, 9, 0.5F, 1, 1.5F}, loFile.Profiles(1).Elevation.GetValues())
        Dim loLeftOut As Section = loFile.Sections.Single(Function(x) x.Type.GetValue() = eSectionType.Ignore)
        Assert.Equal({3, 4}, {loLeftOut.StartIndex, loLeftOut.StopIndex})
    End Sub

    ''' <summary>A laser data file: its version tag, an empty header, then 2410 samples.</summary>
    <Fact>
    Public Sub LaserLdfRunIsRead()
        Dim loHeader(415) As Byte
        loHeader(337) = &H38
        loHeader(339) = &H8
        Dim lsPath As String = Path.Combine(_folder, "run.ldf")
        Using loWriter As New BinaryWriter(File.Create(lsPath))
            loWriter.Write(New Byte() {&H58, &H36, &H2D, &H3E})
            loWriter.Write(loHeader)
            For liSample As Integer = 0 To 2409
                loWriter.Write(CUShort(4096 + If(liSample >= 1200 AndAlso liSample < 1210, (liSample - 1200) * 256, 0)))
            Next
        End Using

        ' Added to a project as the Add Files command adds it.
        Dim loProject = New ZaldaTix.Common.ProjectFactory(_factory, New ZaldaTix.Common.EditorFactory(_factory, New ZaldaTix.Common.Maps.Route.IdentityRouteBuilder(), New ZaldaTix.Common.JointDetection())).Create(True)
        Dim loFile As DataFile = loProject.AddFiles({lsPath}).Single().DataFile

        Assert.Equal(New Single() {0, 1.25F, 2.5F}, loFile.Profiles.Single().Elevation.GetValues().Skip(1200).Take(3))
    End Sub

    <Fact>
    Public Sub PpfWithSectionsEventsAndJointsIsReadBackEqual()
        Dim loFile As DataFile = ImportText()
        Dim loSection As New Section() With {.Name = "Approach", .StartIndex = 1, .StopIndex = 4}
        loSection.Key = Guid.NewGuid().ToString("D")
        loSection.Type.SetValue(eSectionType.Generic)
        loFile.AddSection(loSection)
        Dim loJoint As New Joint()
        loJoint.JointNote.SetValue(eJointNote.Crack)
        loJoint.LocationIndex.SetValue(3.5)
        loFile.Profiles(0).Joints.Add(loJoint)
        Dim lsPath As String = Path.Combine(_folder, "run.ppf")
        Assert.Equal(1, New PPFWriter().Write(loFile, lsPath))

        Dim loRead As DataFile = _factory.Create(lsPath)

        Assert.NotNull(loRead)
        Assert.Equal(6, loRead.NumPoints.GetValue())
        Dim loReadSection As Section = loRead.Sections(loSection.Key)
        Assert.Equal("Approach", loReadSection.Name)
        Assert.Equal(eSectionType.Generic, loReadSection.Type.GetValue())
        Assert.Equal(1, loReadSection.StartIndex)
        Assert.Equal(4, loReadSection.StopIndex)
        Assert.Equal("Bridge", loRead.EventMarkers.Single().Text.GetValue())
        Dim loReadJoint As Joint = loRead.Profiles(0).Joints.Single()
        Assert.Equal(eJointNote.Crack, loReadJoint.JointNote.GetValue())
        Assert.Equal(3.5, loReadJoint.LocationIndex.GetValue())
        Assert.Equal(loFile.Profiles(1).Elevation.GetValues(), loRead.Profiles(1).Elevation.GetValues())
    End Sub

    <Fact>
    Public Sub AddingAFileRaisesFileAdded()
        Dim loFiles As New DataFileCollection()
        Dim lsAdded As String = Nothing
        AddHandler loFiles.FileAdded, Sub(asKey) lsAdded = asKey
        Dim loFile As New DataFile()

        loFiles.Add(loFile)

        Assert.Equal(loFile.Key.GetValue(), lsAdded)
    End Sub

    <Fact>
    Public Sub AKeyedMarkerAddedAsItIsReportsItsChanges()
        Dim loMarkers As New EventMarkerCollection()
        Dim loMarker As New EventMarker()
        loMarker.Key.SetValue("read")
        loMarkers.Add(loMarker)
        Dim lsChanged As String = Nothing
        AddHandler loMarkers.ItemChanged, Sub(asKey) lsChanged = asKey

        loMarker.Text.SetValue("Bridge")

        Assert.Equal("read", lsChanged)
    End Sub

    Private Shared Sub AddRoadOpening(aoFile As DataFile, aiStart As Integer, aiStop As Integer)
        Dim loSection As New Section() With {.Name = "Opening", .StartIndex = aiStart, .StopIndex = aiStop}
        loSection.Key = Guid.NewGuid().ToString("D")
        loSection.Type.SetValue(eSectionType.Ignore)
        aoFile.AddSection(loSection)
    End Sub

    <Fact>
    Public Sub RoadOpeningsAreSubtractedOnceFromTheEffectiveLength()
        ' Nested openings 1..4 and 2..3 leave 2 of the total section's 5 intervals.
        Dim loNested As DataFile = ImportText()
        AddRoadOpening(loNested, 1, 4)
        AddRoadOpening(loNested, 2, 3)
        Assert.Equal(0.4, loNested.EffectiveLength.GetValue() / loNested.Length.GetValue(), 5)

        ' Openings wholly before the total section 3..5 take nothing from it.
        Dim loBefore As DataFile = ImportText()
        loBefore.Sections.TotalSection.StartIndex = 3
        AddRoadOpening(loBefore, 0, 0)
        AddRoadOpening(loBefore, 1, 2)
        Assert.Equal(1.0, loBefore.EffectiveLength.GetValue() / loBefore.Length.GetValue(), 5)
    End Sub

    <Fact>
    Public Sub OneSectionIsExportedAsItsOwnPpf()
        Dim loFile As DataFile = ImportText()
        Dim loSection As New Section() With {.Name = "Deck", .StartIndex = 2, .StopIndex = 4}
        loSection.Key = Guid.NewGuid().ToString("D")
        loSection.Type.SetValue(eSectionType.Generic)
        loFile.AddSection(loSection)
        For Each lrLocation As Double In {0.5, 3.5}
            Dim loJoint As New Joint()
            loJoint.JointNote.SetValue(eJointNote.Joint)
            loJoint.LocationIndex.SetValue(lrLocation)
            loFile.Profiles(0).Joints.Add(loJoint)
        Next
        Dim lsPath As String = Path.Combine(_folder, "deck.ppf")

        Assert.True(New WriterHelpers(New DataFileProcessor()).WriteSectionAsFile(loFile, loSection.Key, lsPath))

        Dim loRead As DataFile = _factory.Create(lsPath)
        Assert.Equal(3, loRead.NumPoints.GetValue())
        Assert.Equal(New Single() {0.3F, 0.35F, 0.4F}, loRead.Profiles(1).Elevation.GetValues())
        Assert.Equal(0, loRead.EventMarkers.Single().PointIndex.GetValue())
        Assert.Equal(1.5, loRead.Profiles(0).Joints.Single().LocationIndex.GetValue())
        Assert.Equal(eSectionType.Full, loRead.Sections.Single().Type.GetValue())
    End Sub

    ''' <summary>
    ''' A run of 800 samples 0.25 ft apart with a GPS column: the path of its full section ends
    ''' where its last sample lies on the route.
    ''' </summary>
    <Fact>
    Public Sub SectionPathOfAGpsRunEndsAtItsStopOnTheRoute()
        Dim lsPath As String = WriteText("gps.txt", {"Left,Latitude,Longitude"}.Concat(Enumerable.Range(0, 800).Select(Function(i) String.Format(Globalization.CultureInfo.InvariantCulture, "0.1,{0},{1}", 40.0 + i * 0.000001, -75.0 + i * 0.000001))).ToArray())
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = 0.25F, .SampleIntervalUnit = eUnit.Feet, .ElevationUnit = eUnit.Inches, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.Left)
        loParams.ColumnLocations.Add(eImportColumnType.Latitude)
        loParams.ColumnLocations.Add(eImportColumnType.Longitude)
        Dim loFile As New DataFile()

        Assert.Equal(1, GenericTextReader.Read(loFile, lsPath, loParams, New DataFileProcessor()))

        Dim loFull As Section = loFile.Sections(loFile.Sections.TotalSectionKey)
        Dim loStop = loFile.CoordinateOnRoute(loFull.StopIndex)
        Assert.Equal(loStop.X, loFull.Route.Last().X, 6)
        Assert.Equal(loStop.Y, loFull.Route.Last().Y, 6)
    End Sub

End Class

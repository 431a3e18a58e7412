' Turns ARD, ADF and LDF profiler files into a DataFile. Read picks a reader by file extension.
' ReadARD and ReadADF each load the file through AmesEngLib.AmesEng.TryRead into a
' FenveDor.RaltalinData, then copy its header fields, elevation traces and events into the
' DataFile; ReadARD also copies GPS points. Both readers cut every trace to the shortest pre-run,
' collection and post-run lengths found across channels, so all profiles share one point count and
' one index space for markers. Read names the file and hands it to the optional processor only
' after a reader returns 1, and the stream overload always returns 0.
Imports LORDATIX.Units
Imports LORDATIX.Profiles
Imports System.IO
Imports System.Globalization

''' <summary>
''' Reads and ARD or ADF file from the Texas Department of Transportation.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class AmesReader
    Implements IFileReader

#Region "Code"
    
    #Region "Properties"

    #End Region

    #Region "Methods"

#Region "IFileReader Required"

    ''' <summary>
    ''' Reads a data from an Ames Data File.
    ''' </summary>
    ''' <param name="aFile">Data file object to populate. (output)</param>
    ''' <param name="aPath">Path to the file to read from.</param>
    ''' <param name="aProcessor">Data processor to use.</param>
    ''' <returns>0 when read failed; 1 on success; -1 on file exists but can not access</returns>
    ''' <remarks>
    ''' ARD files are double byte encoded while
    ''' ADF Files have multiple channels of data when using a multi-
    ''' channel profiler.
    ''' 
    ''' If this data file has a time stamp on it, then 
    ''' only hours and minutes are considered.</remarks>
    Public Function Read(aFile As DataFile, aPath As String, aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read

        Dim oExt As String

        Dim iRetVal As Integer

        ' OriginalFile is set before the extension check, so it is filled in even when the format
        ' is not recognised or the read fails.
        aFile.OriginalFile.SetValue(Path.GetFileName(aPath))

        ' The extension is compared in upper-case invariant form, so .adf, .Adf and .ADF all
        ' match. A path with no extension gives an empty string and falls to Case Else.
        oExt = Path.GetExtension(aPath).ToUpperInvariant

        Select Case oExt
            ' LDF files go through the same reader as ADF files.
            Case ".ADF", ".LDF"
                iRetVal = ReadADF(aFile, aPath)

            Case ".ARD"
                iRetVal = ReadARD(aFile, aPath)

            ' An unknown extension gives 0 without calling either reader.
            Case Else
                iRetVal = 0
        End Select

        ' Naming and processing happen only on success, so the processor never sees a file whose
        ' read returned 0.
        If iRetVal = 1 Then
            ' The name is the file name without its extension; for example, run12.ARD gives run12.
            aFile.Name = Path.GetFileNameWithoutExtension(aPath)

            ' The processor is optional, and Nothing skips post-processing.
            If Not (aProcessor Is Nothing) Then
                aProcessor.ProcessFile(aFile)
            End If
        End If

        Return iRetVal
    End Function

    ''' <summary>
    ''' The engine reads a run from its path, so a stream, which has no extension to choose the
    ''' format by, gives 0.
    ''' </summary>
    Public Function Read(aFile As DataFile, aStream As Stream, aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read
        Return 0
    End Function

#End Region

    ''' <summary>
    ''' Only Successful counts. Any other result returns 0 and leaves aoFile as it was.
    ''' </summary>
    Private Shared Function ReadARD(aoFile As DataFile, asFile As String) As Integer

        Dim oAmes As FenveDor.RaltalinData = Nothing
        Const DecoderRing As AmesEngLib.AmesEng.AMES_READ_RESULT = AmesEngLib.AmesEng.AMES_READ_RESULT.Successful
        Dim iPreCount As Integer
        Dim iCollectCount As Integer
        Dim iPostCount As Integer
        Dim oProfile As Profile
        Dim oValues() As Single
        Dim iStep As Integer
        Dim iIndex As Integer
        Dim iRetVal As Integer


        If AmesEngLib.AmesEng.TryRead(asFile, oAmes) <> DecoderRing Then
            iRetVal = 0
        Else

            'County Stuff
            If oAmes.County?.Length > 0 Then aoFile.CountyName.SetValue(oAmes.County)
            ' The collection stamp is split into invariant text fields: a 14:05:09 collection time
            ' is stored as 140509, and the date as eight digits in year, month, day order.
            aoFile.DateDataCollected.SetValue(oAmes.CollectedDateTime.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeDataCollected.SetValue(oAmes.CollectedDateTime.ToString("HHmmss", CultureInfo.InvariantCulture))
            ' The import and last-modified stamps take the local clock at read time, so reading
            ' the same file again gives new values.
            aoFile.DateImported.SetValue(Date.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeImported.SetValue(Date.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
            aoFile.DateLastModified.SetValue(Date.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeLastModified.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))

            ' A direction other than Positive or Negative leaves ProfilerDirection unchanged.
            Select Case oAmes.CollectionDir
                Case FenveDor.CollectionDirection.Positive
                    aoFile.ProfilerDirection = eDirectionOfTravel.Forward
                Case FenveDor.CollectionDirection.Negative
                    aoFile.ProfilerDirection = eDirectionOfTravel.Reverse
            End Select

            ' Hybrid is stored as LightWeight, and a type not listed here leaves ProfilerType
            ' unchanged.
            Select Case oAmes.Type
                Case FenveDor.ProfilerType.Lightweight
                    aoFile.ProfilerType.SetValue(eProfilerType.LightWeight)
                Case FenveDor.ProfilerType.Manual
                    aoFile.ProfilerType.SetValue(eProfilerType.Manual)
                Case FenveDor.ProfilerType.HighSpeed
                    aoFile.ProfilerType.SetValue(eProfilerType.HighSpeed)
                Case FenveDor.ProfilerType.Hybrid
                    aoFile.ProfilerType.SetValue(eProfilerType.LightWeight)
                Case FenveDor.ProfilerType.RealTime
                    aoFile.ProfilerType.SetValue(eProfilerType.RealTime)
            End Select

            ' The ?.Length > 0 test skips both Nothing and empty strings, because a Nothing result
            ' in the If condition counts as False.
            If oAmes.Operator?.Length > 0 Then aoFile.ProfilerOperatorName.SetValue(oAmes.Operator)
            If oAmes.District?.Length > 0 Then aoFile.AgencyName.SetValue(oAmes.District)
            ' LaneCode takes precedence over Lane, and the length is checked before trimming.
            If oAmes.LaneCode?.Length > 0 Then
                aoFile.LaneID.SetValue(oAmes.LaneCode.Trim())
            ElseIf oAmes.Lane?.Length > 0 Then
                aoFile.LaneID.SetValue(oAmes.Lane.Trim())
            End If

            aoFile.ProfilingInstrumentID.SetValue(oAmes.ModelNumber)
            aoFile.SampleInterval.SetValue(oAmes.FeetPerTrigger)
            ' Distances, mileposts and logged coordinate distances are labelled in feet, to match
            ' the FeetPerTrigger and BeginningReferenceFeet values read here.
            aoFile.Distance.SetUnit(eUnit.Feet, False)
            aoFile.DistanceOffset.SetUnit(eUnit.Feet, False)
            aoFile.StartMilepost.SetUnit(eUnit.Feet, False)
            aoFile.StopMilepost.SetUnit(eUnit.Feet, False)
            aoFile.LoggedCoordinateDistance.InitializeUnits(eUnit.Feet)

            aoFile.StartMilepost.SetValue(oAmes.BeginningReferenceFeet)
            aoFile.Roadway.SetValue(oAmes.Route.Trim)
            aoFile.SectionTitle.SetValue(oAmes.Job.Trim)

            ' Pass is parsed as an invariant integer, and non-numeric text leaves RunNumber unset.
            ' iStep is only borrowed here and is overwritten by the point total below.
            If Integer.TryParse(oAmes.Pass, NumberStyles.Integer, NumberFormatInfo.InvariantInfo, iStep) Then
                aoFile.RunNumber.SetValue(iStep)
            End If

            aoFile.BeginStation.SetValue(oAmes.StartStation)
            aoFile.EndStation.SetValue(oAmes.StopStation)
            ' Filter settings and other header fields with no slot in DataFile go into
            ' user-defined metadata. Text fields that are blank after trimming are skipped.
            aoFile.AddUserDefinedMetadata("Analog Filter", oAmes.AnalogFilter.ToString(CultureInfo.InvariantCulture))
            aoFile.AddUserDefinedMetadata("Antialiasing Filter", oAmes.AnitAliasingFilter.ToString(CultureInfo.InvariantCulture))
            If oAmes.CertificationDate.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Certification Date", oAmes.CertificationDate.Trim)
            If oAmes.CertificationDate.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Certification Number", oAmes.CertificationDate.Trim)
            If oAmes.SerialNumber.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Serial Number", oAmes.SerialNumber.Trim)
            aoFile.AddUserDefinedMetadata("Horizontal Calibration Factor", oAmes.HorizontalCalFactor.ToString(CultureInfo.CurrentCulture))
            If oAmes.Version.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("File Version", oAmes.Version.Trim)
            If oAmes.Pavement.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Pavement", oAmes.Pavement.Trim)
            If oAmes.Resident.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Resident", oAmes.Resident.Trim)
            If oAmes.Division.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Division", oAmes.Division.Trim)
            If oAmes.Comments.Trim.Length <> 0 Then aoFile.Comments.SetValue(oAmes.Comments.Trim)
            If oAmes.Company.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Company", oAmes.Company.Trim)

            ' Speed is recorded in KPH, using Speeds.Average from the source data.
            aoFile.SpeedUnit.SetValue(eUnit.KPH)
            aoFile.VehicleSpeed.SetUnit(eUnit.KPH, False)
            aoFile.VehicleSpeed.SetValue(oAmes.Speeds.Average)
            aoFile.WindSpeed.SetUnit(eUnit.KPH, False)
            aoFile.SampleInterval.SetUnit(eUnit.Feet, False)

            ' The post-run count starts at -1 to mark it unset, so a real zero length can still
            ' become the minimum. The pre-run and collection counts use 0 as unset instead.
            iPostCount = -1
            'Need to know how many data points for the longest/shortest trace.
            For Each oP In oAmes.Profiles
                ' Each section takes the shortest length across channels. For example, channels
                ' with pre-run 50 and 60, collection 1000 and 998, and post-run 40 and 45 give 50,
                ' 998 and 40, which is 1088 points per trace, and the extra samples of longer
                ' channels are dropped. A channel with zero pre-run or collection points counts as
                ' unset, so the next channel's length replaces that zero.
                If iPreCount = 0 OrElse iPreCount > oP.PreRunData.Length Then iPreCount = oP.PreRunData.Length
                If iCollectCount = 0 OrElse iCollectCount > oP.CollectionData.Length Then iCollectCount = oP.CollectionData.Length
                If iPostCount = -1 OrElse oP.PostRunData.Length < iPostCount Then iPostCount = oP.PostRunData.Length
            Next

            ' iStep is the common trace length and the valid index range for every marker added
            ' below.
            iStep = iPreCount + iCollectCount + iPostCount
            ' One buffer is sized once and refilled for each channel. Every channel writes exactly
            ' iStep values into it.
            ReDim oValues(iStep - 1)

            For Each oAmesProfile In oAmes.Profiles

                ' One DataFile profile is added per source trace, in source order, with elevations
                ' in inches and locations in feet.
                oProfile = aoFile.Profiles.Add()

                oProfile.Elevation.SetUnit(eUnit.Inches, False)
                oProfile.Location.SetUnit(eUnit.Feet, False)
                oProfile.Name.SetValue(oAmesProfile.Label)

                ' Position sets the channel type, and any other position becomes Undefined.
                If oAmesProfile.Position = FenveDor.ePosition.Left Then
                    oProfile.Type.SetValue(eChannelType.Left)
                ElseIf oAmesProfile.Position = FenveDor.ePosition.Center Then
                    oProfile.Type.SetValue(eChannelType.Center)
                ElseIf oAmesProfile.Position = FenveDor.ePosition.Right Then
                    oProfile.Type.SetValue(eChannelType.Right)
                Else
                    oProfile.Type.SetValue(eChannelType.Undefined)
                End If

                With oAmesProfile
                    ' Sections are joined in the order pre-run, collection, post-run. Collection
                    ' data starts at index iPreCount and post-run data starts at iPreCount +
                    ' iCollectCount.
                    For I = 0 To iPreCount - 1
                        oValues(I) = .PreRunData(I)
                    Next

                    For I = 0 To iCollectCount - 1
                        oValues(iPreCount + I) = .CollectionData(I)
                    Next

                    For I = 0 To iPostCount - 1
                        oValues(iPreCount + iCollectCount + I) = .PostRunData(I)
                    Next

                    oProfile.Elevation.SetValues(oValues)
                End With

            Next
            ' GPS arrays are built only when the file reports GPS data. Each raw point fills the
            ' same slot in X (longitude), Y (latitude) and distance in feet.
            If oAmes.GPS.DataPresent Then
                Dim oList = oAmes.GPS.RawPoints

                Dim oX(oList.Count - 1) As Double
                Dim oY(oList.Count - 1) As Double
                Dim oDist(oList.Count - 1) As Double

                For I = 0 To oList.Count - 1
                    oX(I) = oList(I).LongitudeDecimalDegrees
                    oY(I) = oList(I).LatiudeDecimalDegrees
                    oDist(I) = oList(I).DistanceFeet
                Next

                aoFile.LoggedCoordinateX.SetValues(oX)
                aoFile.LoggedCoordinateY.SetValues(oY)
                aoFile.LoggedCoordinateDistance.SetValues(oDist, eUnit.Feet)
            End If

            ' The channel and point counts describe the trimmed traces.
            aoFile.NumLongChannels.SetValue(aoFile.Profiles.Count)
            aoFile.NumPoints.SetValue(iStep)

            'Add leadin and leadout markers.
            If iPreCount > 1 Then aoFile.EventMarkers.Add(iPreCount, "Lead-In", eEventType.LeadIn)
            ' Like the lead-in above, which marks the first collection sample at iPreCount, the
            ' lead-out marks the first post-run sample. Each is added only when its section has
            ' more than one point; with 50 pre-run and 998 collection points, they fall at 50 and
            ' 1048.
            If iPostCount > 1 Then aoFile.EventMarkers.Add(iPreCount + iCollectCount, "Lead-Out", eEventType.LeadOut)

            'Markers
            For Each oM In oAmes.Events.MarkerValues
                ' Begin, end and ignore events are not imported as markers; the lead-in, lead-out and
                ' ignore markers come from the counts and the ignores below.
                If oM.EventType <> FenveDor.EventType.Begin AndAlso
                        oM.EventType <> FenveDor.EventType.End AndAlso
                        oM.EventType <> FenveDor.EventType.IgnoreBegin AndAlso
                        oM.EventType <> FenveDor.EventType.IgnoreEnd Then
                    ' Marker distance is turned into a sample index offset by the lead-in. For
                    ' example, 50 pre-run points, 100 ft and 0.5 ft per trigger give 50 + 200 =
                    ' 250. CInt rounds halves to even, so 2.5 samples becomes 2.
                    iIndex = iPreCount + CInt(oM.LocationFeetFromStart / oAmes.FeetPerTrigger)

                    ' A marker that falls before the first trimmed sample or past the last one is
                    ' dropped without notice.
                    If iIndex >= 0 AndAlso iIndex < iStep Then
                        aoFile.EventMarkers.Add(iIndex, oM.Description, eEventType.None)
                    End If
                End If
            Next

            'Notes!
            For Each oM In oAmes.Events.Notes
                ' Notes use OffsetFeet with the same conversion and range check, and are added as
                ' plain markers that carry the note text.
                iIndex = iPreCount + CInt(oM.OffsetFeet / oAmes.FeetPerTrigger)

                If iIndex >= 0 AndAlso iIndex < iStep Then
                    aoFile.EventMarkers.Add(iIndex, oM.Note, eEventType.None)
                End If
            Next

            'Ignore markers
            For Each oM In oAmes.Events.IgnoreValues
                ' Each ignore range gives separate start and stop markers, and each is
                ' range-checked on its own, so one can be dropped while the other is kept.
                iIndex = iPreCount + CInt(oM.StartingPointFt / oAmes.FeetPerTrigger)

                If iIndex >= 0 AndAlso iIndex < iStep Then
                    aoFile.EventMarkers.Add(iIndex, "Ignore - Start", eEventType.IgnoreStart)
                End If

                iIndex = iPreCount + CInt(oM.StoppingPointFt / oAmes.FeetPerTrigger)

                If iIndex >= 0 AndAlso iIndex < iStep Then
                    aoFile.EventMarkers.Add(iIndex, "Ignore - Stop", eEventType.IgnoreStop)
                End If

            Next


            ' Success is reported only after every field and marker is added. An exception thrown
            ' above passes out through Read to its caller.
            iRetVal = 1
        End If

        Return iRetVal
    End Function

    ''' <summary>
    ''' Reads ADF and LDF files in the same way as ReadARD, with these differences: milepost units
    ''' come from the file's reference units, the sample interval comes from the first channel's
    ''' SampleSpacing, channel types come from channel order, and markers are converted with the
    ''' stored sample interval. GPS points and notes are not read. Returns 1 on success and 0 when
    ''' TryRead does not return Successful.
    ''' </summary>
    Private Shared Function ReadADF(aoFile As DataFile, asFile As String) As Integer
        Dim iRetVal As Integer

        Dim oAmes As FenveDor.RaltalinData = Nothing
        Const DecoderRing As AmesEngLib.AmesEng.AMES_READ_RESULT = AmesEngLib.AmesEng.AMES_READ_RESULT.Successful
        Dim oUnit As eUnit
        Dim iRunCounter As Integer
        Dim iPreCount As Integer
        Dim iCollectCount As Integer
        ' -1 marks the post-run count as unset, so a zero-length post-run section can still be
        ' taken as the minimum.
        Dim iPostCount As Integer = -1
        Dim iIndex As Integer
        Dim oProfile As Profile
        Dim oValues() As Single

        If AmesEngLib.AmesEng.TryRead(asFile, oAmes) <> DecoderRing Then
            iRetVal = 0
        Else
            ' Ready is cleared before the fields are filled and is not set again in this method.
            aoFile.Ready = False

            ' The milepost is stored in the file's own reference units, which are applied as its
            ' unit below.
            aoFile.StartMilepost.SetValue(oAmes.BeginningReference)
            aoFile.CountyName.SetValue(oAmes.County.Trim)
            aoFile.DateDataCollected.SetValue(oAmes.CollectedDateTime.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeDataCollected.SetValue(oAmes.CollectedDateTime.ToString("HHmmss", CultureInfo.InvariantCulture))
            aoFile.DateImported.SetValue(Date.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeImported.SetValue(Date.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
            aoFile.DateLastModified.SetValue(Date.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aoFile.TimeLastModified.SetValue(Date.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
            ' A direction other than Negative or Positive leaves ProfilerDirection as it was.
            If oAmes.CollectionDir = FenveDor.CollectionDirection.Negative Then
                aoFile.ProfilerDirection = eDirectionOfTravel.Reverse
            ElseIf oAmes.CollectionDir = FenveDor.CollectionDirection.Positive Then
                aoFile.ProfilerDirection = eDirectionOfTravel.Forward
            End If

            ' Only HighSpeed, Manual and Unknown are mapped, and any other profiler type leaves
            ' ProfilerType unchanged.
            If oAmes.Type = FenveDor.ProfilerType.HighSpeed Then
                aoFile.ProfilerType.SetValue(eProfilerType.HighSpeed)
            ElseIf oAmes.Type = FenveDor.ProfilerType.Manual Then
                aoFile.ProfilerType.SetValue(eProfilerType.Manual)
            ElseIf oAmes.Type = FenveDor.ProfilerType.Unknown Then
                aoFile.ProfilerType.SetValue(eProfilerType.Undefined)
            End If

            aoFile.ProfilerOperatorName.SetValue(oAmes.Operator)
            aoFile.AgencyName.SetValue(oAmes.District)
            If oAmes.LaneCode?.Length > 0 Then
                aoFile.LaneID.SetValue(oAmes.LaneCode.Trim())
            ElseIf oAmes.Lane?.Length > 0 Then
                aoFile.LaneID.SetValue(oAmes.Lane.Trim())
            End If
            aoFile.ProfilingInstrumentID.SetValue(oAmes.ModelNumber)
            ' The first channel's spacing stands for all channels, is labelled in feet below, and
            ' later drives the conversion of marker positions to indexes.
            aoFile.SampleInterval.SetValue(oAmes.Profiles(0).SampleSpacing)

            ' Maps the library length unit to eUnit, for use on the start and stop mileposts only.
            Select Case oAmes.ReferenceUnits
                Case UnitsLib.LengthUnits.Feet
                    oUnit = eUnit.Feet
                Case UnitsLib.LengthUnits.Kilometers
                    oUnit = eUnit.Kilometers
                Case UnitsLib.LengthUnits.Miles
                    oUnit = eUnit.Miles
                Case UnitsLib.LengthUnits.Yards
                    oUnit = eUnit.Yards
                Case UnitsLib.LengthUnits.Meters
                    oUnit = eUnit.Meters
                Case UnitsLib.LengthUnits.Inches
                    oUnit = eUnit.Inches
            End Select

            aoFile.SampleInterval.SetUnit(eUnit.Feet, False)
            aoFile.Distance.SetUnit(eUnit.Feet, False)
            aoFile.DistanceOffset.SetUnit(eUnit.Feet, False)
            aoFile.StartMilepost.SetUnit(oUnit, False)
            aoFile.StopMilepost.SetUnit(oUnit, False)

            aoFile.Roadway.SetValue(oAmes.Route.Trim)
            aoFile.SectionTitle.SetValue(oAmes.Job.Trim)
            ' iRunCounter is borrowed for the parsed pass number and later overwritten with the
            ' point total.
            If Integer.TryParse(oAmes.Pass, NumberStyles.Integer, NumberFormatInfo.InvariantInfo, iRunCounter) Then aoFile.RunNumber.SetValue(iRunCounter)

            ' The begin station is set from the formatted reference only when its decimal value is
            ' nonzero.
            If oAmes.TexasReference.Dec <> 0 Then aoFile.BeginStation.SetValue(oAmes.TexasReference.Formated)
            aoFile.AddUserDefinedMetadata("Analog Filter", oAmes.AnalogFilter.ToString(CultureInfo.InvariantCulture))
            aoFile.AddUserDefinedMetadata("Antialiasing Filter", oAmes.AnitAliasingFilter.ToString(CultureInfo.InvariantCulture))

            If oAmes.CertificationDate.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Certification Date", oAmes.CertificationDate.Trim)
            If oAmes.CertificationDate.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Certification Number", oAmes.CertificationDate.Trim)
            If oAmes.SerialNumber.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Profiler Serial Number", oAmes.SerialNumber.Trim)
            aoFile.AddUserDefinedMetadata("Horizontal Calibration Factor", oAmes.HorizontalCalFactor.ToString(CultureInfo.InvariantCulture))
            If oAmes.Version.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("File Version", oAmes.Version.Trim)
            If oAmes.Pavement.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Pavement", oAmes.Pavement.Trim)
            If oAmes.Resident.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Resident", oAmes.Resident.Trim)
            If oAmes.Division.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Division", oAmes.Division.Trim)
            ' The pre/post distance is kept as text with a feet suffix, so 500 becomes "500 feet".
            aoFile.AddUserDefinedMetadata("Pre/Post Distance", oAmes.PrePost.ToString(CultureInfo.InvariantCulture) & " feet")
            If oAmes.Comments.Trim.Length <> 0 Then aoFile.Comments.SetValue(oAmes.Comments.Trim)
            If oAmes.Company.Trim.Length <> 0 Then aoFile.AddUserDefinedMetadata("Company", oAmes.Company.Trim)

            ' A user-modified stamp later than the collection time is recorded as one history
            ' entry at that time.
            If oAmes.UserModified > oAmes.CollectedDateTime Then
                aoFile.AddHistoryItem(oAmes.UserModified, "Unknown modification(s).")
            End If

            aoFile.SpeedUnit.SetValue(eUnit.KPH)
            aoFile.VehicleSpeed.SetUnit(eUnit.KPH, False)
            aoFile.VehicleSpeed.SetValue(oAmes.Speeds.Average)
            aoFile.WindSpeed.SetUnit(eUnit.KPH, False)
            'Need to know how many data points for the longest/shortest trace.

            For Each oP In oAmes.Profiles
                If iPreCount = 0 OrElse iPreCount > oP.PreRunData.Length Then iPreCount = oP.PreRunData.Length
                If iCollectCount = 0 OrElse iCollectCount > oP.CollectionData.Length Then iCollectCount = oP.CollectionData.Length
                If iPostCount = -1 OrElse iPostCount > oP.PostRunData.Length Then iPostCount = oP.PostRunData.Length
            Next

            ' This is the common trace length, trimmed as in ReadARD: the shortest pre-run,
            ' collection and post-run lengths across channels, added together.
            iRunCounter = iPreCount + iCollectCount + iPostCount

            ReDim oValues(iRunCounter - 1)

            For Each oAmesProfile In oAmes.Profiles

                oProfile = aoFile.Profiles.Add()

                oProfile.Elevation.SetUnit(eUnit.Inches, False)
                oProfile.Location.SetUnit(eUnit.Feet, False)
                oProfile.Name.SetValue(oAmesProfile.Label)


                With oAmesProfile

                    For I = 0 To iPreCount - 1
                        oValues(I) = .PreRunData(I)
                    Next

                    ' iIndex works as a running write position, so collection and post-run samples
                    ' follow straight after the lead-in.
                    iIndex = iPreCount
                    For I = 0 To iCollectCount - 1
                        oValues(iIndex) = .CollectionData(I)
                        iIndex += 1
                    Next

                    For I = 0 To iPostCount - 1
                        oValues(iIndex) = .PostRunData(I)
                        iIndex += 1
                    Next

                    oProfile.Elevation.SetValues(oValues)
                End With

            Next

            aoFile.NumLongChannels.SetValue(aoFile.Profiles.Count)
            aoFile.NumPoints.SetValue(iRunCounter)

            ' Channel types come from order, not position: the first channel is Left, the second
            ' Right, and any others keep the type Add gave them.
            If aoFile.Profiles.Count > 0 Then aoFile.Profiles(0).Type.SetValue(eChannelType.Left)
            If aoFile.Profiles.Count > 1 Then aoFile.Profiles(1).Type.SetValue(eChannelType.Right)

            'Add leadin and leadout markers.
            If iPreCount > 1 Then aoFile.EventMarkers.Add(iPreCount, "Lead-In", eEventType.LeadIn)
            If iPostCount > 1 Then aoFile.EventMarkers.Add(iPreCount + iCollectCount, "Lead-Out", eEventType.LeadOut)

            For Each oM In oAmes.Events.MarkerValues
                ' The marker index uses the stored sample interval. For example, 50 pre-run
                ' points, 30 ft and 0.25 ft spacing give 50 + 120 = 170. Convert.ToInt32 rounds
                ' halves to even, and indexes outside the trimmed trace are skipped.
                iIndex = iPreCount + Convert.ToInt32(oM.LocationFeetFromStart / aoFile.SampleInterval.GetValue)
                If iIndex >= 0 AndAlso iIndex < iRunCounter Then aoFile.EventMarkers.Add(iIndex, oM.Comment, eEventType.None)
            Next


            ' Ignore ranges become separate start and stop markers, each range-checked on its own.
            For Each oM In oAmes.Events.IgnoreValues
                iIndex = iPreCount + Convert.ToInt32(oM.StartingPointFt / aoFile.SampleInterval.GetValue)
                If iIndex >= 0 AndAlso iIndex < iRunCounter Then aoFile.EventMarkers.Add(iIndex, "Ignore - Start", eEventType.IgnoreStart)
                iIndex = iPreCount + Convert.ToInt32(oM.StoppingPointFt / aoFile.SampleInterval.GetValue)
                If iIndex >= 0 AndAlso iIndex < iRunCounter Then aoFile.EventMarkers.Add(iIndex, "Ignore - Stop", eEventType.IgnoreStop)
            Next
            ' This line is reached only when no step above threw an exception; exceptions pass out
            ' through Read.
            iRetVal = 1
        End If

        Return iRetVal
    End Function

    #End Region

#End Region

End Class

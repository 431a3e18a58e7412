' Imports a comma-separated profiler export into a DataFile with three elevation channels (left,
' centre and right wheel paths). The header line gives the count of metadata lines, and
' ReadMetadata applies each one; the distance-unit code sets flags and units that the later
' distance parsing depends on. Data lines follow and are sorted by their leading record code into
' elevation, velocity, GPS, photo-sensor and event records. These go into the private growable
' buffers DataStorage, GpsStorage and EventStorage. After the stream ends, the buffers are turned
' into profile values, a sample interval, mileposts, event markers and logged coordinates. The
' per-file parse state lives in instance fields that Read resets, so one reader can be reused for
' many files.
Imports System.Globalization
Imports System.IO
Imports LORDATIX.Collections
Imports LORDATIX.Profiles


Public NotInheritable Class RSPReader : Implements LORDATIX.Profiles.IO.IFileReader

#Region "Class Variables"

    ''' <summary>
    ''' Set only by distance format 9 in ParseDistanceUnit; makes station strings of the form "a.b"
    ''' read as a*5280 + b.
    ''' </summary>
    Private Property ConvertDMI As Boolean
    ''' <summary>
    ''' Set by distance format 1; makes distance parsing strip "+" and "-" from station strings
    ''' before parsing.
    ''' </summary>
    Private Property StationMeters As Boolean
    ''' <summary>
    ''' Set by distance format 8; has the same stripping effect as StationMeters.
    ''' </summary>
    Private Property StationFeet As Boolean
    ''' <summary>
    ''' Unit the file's station values are written in; ConvertDistance converts from this unit to
    ''' TargetDistanceUnit.
    ''' </summary>
    Private Property SourceDistanceUnit As LORDATIX.Units.eUnit
    Private Property TargetDistanceUnit As LORDATIX.Units.eUnit
    ''' <summary>
    ''' Three flags, one per profile channel, that record which lateral locations the 5201–5221
    ''' metadata lines have already set.
    ''' </summary>
    Private LZSet(2) As Boolean

#End Region

#Region "Private Shared Functions"

    ''' <summary>
    ''' Estimates the row count used to pre-size elevation storage. When aStreamLength is 0 it falls
    ''' back to the stream's total length if seekable, otherwise to a fixed 50000. Example: a
    ''' 600000-byte seekable stream with 60-character lines gives CInt(720000) \ 60 = 12000 rows.
    ''' This is only a starting capacity, because the buffers grow when it is exceeded.
    ''' </summary>
    Private Shared Function CountRows(aStream As System.IO.Stream, aStreamLength As Long, aLineLength As Integer) As Int32
        If aStream Is Nothing Then
            Throw New ArgumentNullException(NameOf(aStream))
        Else
            ' Determine the number of lines in the file.
            If aStreamLength = 0 Then
                If aStream.CanSeek Then
                    ' Assume minimum 20-percent variation in line length.
                    Return CInt(1.2R * aStream.Length) \ aLineLength
                Else
                    Return 50000
                End If
            Else
                ' Assume minimum 20-percent variation in line length.
                Return CInt(1.2R * aStreamLength / aLineLength)
            End If
        End If
    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Parses a station string and converts it to the target distance unit. Example with
    ''' ConvertDMI: "2.100" has its dot at index 1, so the value becomes 5280*2 + 100 = 10660. The
    ''' search for the dot starts at index 1, so a dot in the first position is not used as the
    ''' split point. If ConvertScalar reports failure, the result is 0.
    ''' </summary>
    Private Function ConvertDistance(asValue As String, aoFormat As NumberFormatInfo) As Double
        Dim lsTemp As String
        Dim lrDouble As Double
        Dim liIndex As Integer
        Dim lrOut As Double

        lsTemp = asValue

        If StationMeters OrElse StationFeet Then
            ' Removing "-" also removes any sign, so with these formats "1+234.5" reads as 1234.5
            ' and negative stations read as positive.
            lsTemp = lsTemp.Replace("+", "").Replace("-", "")
        End If

        lrDouble = Double.Parse(lsTemp, aoFormat)
        If ConvertDMI Then
            ' Count the number of feet
            liIndex = lsTemp.IndexOf(".", 1, StringComparison.Ordinal)
            If liIndex > 0 Then
                lrDouble = 5280R * Double.Parse(lsTemp.Substring(0, liIndex), aoFormat) + Double.Parse(lsTemp.Substring(liIndex + 1), aoFormat)
            End If
        End If
        If Units.UnitConversion.ConvertScalar(lrDouble, lrOut, SourceDistanceUnit, TargetDistanceUnit) Then
            Return lrOut
        Else
            Return 0.0R
        End If

    End Function

    ''' <summary>
    ''' Drops the first and last characters (normally the enclosing quotes) and trims what is left,
    ''' so "\"AB \"" gives "AB". Any input of two or fewer characters, such as an empty quoted pair,
    ''' gives an empty string.
    ''' </summary>
    Private Shared Function DeQuoteString(asString As String) As String
        If asString.Length > 2 Then
            Return asString.Substring(1, asString.Length - 2).Trim
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Uses the same station parsing as ConvertDistance but without unit conversion. Read uses it
    ''' only to compare the two stations on an elevation line, where the raw values are enough to
    ''' find the direction.
    ''' </summary>
    Private Function ParseDistance(ByVal asValue As String, ByVal aoFormat As NumberFormatInfo) As Double
        Dim lsTemp As String
        Dim lrDouble As Double
        Dim liIndex As Integer

        lsTemp = asValue
        If StationMeters OrElse StationFeet Then
            lsTemp = lsTemp.Replace("+", "")
            lsTemp = lsTemp.Replace("-", "")
        End If
        lrDouble = Double.Parse(lsTemp, aoFormat)
        If ConvertDMI Then
            ' Count the number of feet
            liIndex = lsTemp.IndexOf(".", 1, StringComparison.Ordinal)
            If liIndex > 0 Then
                lrDouble = 5280R * Double.Parse(lsTemp.Substring(0, liIndex), aoFormat) + Double.Parse(lsTemp.Substring(liIndex + 1), aoFormat)
            End If
        End If

        Return lrDouble

    End Function

    ''' <summary>
    ''' Maps the file's distance-format code to source and target units and the parsing flags. For
    ''' example, code 3 reads miles and converts to feet, while code 6 reads kilometres and converts
    ''' to metres. Flags set here are only ever set to True; Read clears them before each file. An
    ''' unrecognised code leaves both units as None.
    ''' </summary>
    Private Sub ParseDistanceUnit(ByVal aiID As Integer)

        Select Case aiID
            Case 2
                SourceDistanceUnit = Units.eUnit.Feet
                TargetDistanceUnit = Units.eUnit.Feet
            Case 3
                SourceDistanceUnit = Units.eUnit.Miles
                TargetDistanceUnit = Units.eUnit.Feet
            Case 5
                SourceDistanceUnit = Units.eUnit.Meters
                TargetDistanceUnit = Units.eUnit.Meters
            Case 6
                SourceDistanceUnit = Units.eUnit.Kilometers
                TargetDistanceUnit = Units.eUnit.Meters
            Case 7
                SourceDistanceUnit = Units.eUnit.Centimeters
                TargetDistanceUnit = Units.eUnit.Meters
            Case 1
                StationMeters = True
                SourceDistanceUnit = Units.eUnit.Feet
                TargetDistanceUnit = Units.eUnit.Feet
            Case 8
                StationFeet = True
                SourceDistanceUnit = Units.eUnit.Meters
                TargetDistanceUnit = Units.eUnit.Meters
            Case 9
                ConvertDMI = True
                SourceDistanceUnit = Units.eUnit.Meters
                TargetDistanceUnit = Units.eUnit.Meters
            Case Else
                ' Unknown case
                SourceDistanceUnit = Units.eUnit.None
                TargetDistanceUnit = Units.eUnit.None
        End Select

    End Sub

    Private Sub ReadMetadata(aoFile As DataFile, sLineItems() As String, aoFormat As NumberFormatInfo)
        Dim liID As Integer
        ' The flags live on the reader instance and are cleared at the start of Read. Only the
        ' first accepted 5201–5221 line sets the left and centre locations, and
        ' every later accepted line overwrites the right location.

        liID = Int32.Parse(sLineItems(0), aoFormat)
        ' Each metadata line is identified by the integer in its first field; the field positions
        ' used below are fixed for each code.
        Select Case liID
            Case 5001

            Case 5002
                aoFile.ProfilingInstrumentID.SetValue(DeQuoteString(sLineItems(3)))

            Case 5003
                aoFile.ProfilerOperatorName.SetValue(DeQuoteString(sLineItems(1)))

            Case 5010
                ' Units
                ' UnitsID, SideID, MinFreq, MaxFreq, Notch, Date, ChartID, DistFormat, Verification, VerificationID, AbsRefFlag
                ' Temperature Units
                If Int32.Parse(sLineItems(1), aoFormat) = 0 Then
                    aoFile.TempUnit.SetValue(Units.eUnit.DegreesK)
                Else
                    aoFile.TempUnit.SetValue(Units.eUnit.DegreesF)
                End If
                ' GPS units
                If Int32.Parse(sLineItems(6), aoFormat) = 0 Then
                    ' Normalized profile
                    For Each loProfile As Profile In aoFile.Profiles
                        loProfile.Location.SetUnit(LORDATIX.Units.eUnit.Millimeters, False)
                        loProfile.Elevation.SetUnit(LORDATIX.Units.eUnit.Millimeters, False)
                    Next
                Else
                    For Each loProfile As Profile In aoFile.Profiles
                        loProfile.Location.SetUnit(LORDATIX.Units.eUnit.Inches, False)
                        loProfile.Elevation.SetUnit(LORDATIX.Units.eUnit.Inches, False)
                    Next
                End If

                ' Distance Units
                ParseDistanceUnit(Int32.Parse(sLineItems(8), aoFormat))
                aoFile.Distance.SetUnit(TargetDistanceUnit, False)
                aoFile.DistanceOffset.SetUnit(TargetDistanceUnit, False)

                aoFile.SampleInterval.SetUnit(TargetDistanceUnit, False)
                aoFile.StartMilepost.SetUnit(TargetDistanceUnit, False)
                aoFile.StopMilepost.SetUnit(TargetDistanceUnit, False)
                aoFile.LoggedCoordinateDistance.SetUnit(TargetDistanceUnit, False)

            Case 5011
                ' Chart DateDataCollected, TimeDataCollected
                aoFile.DateDataCollected.SetValue(sLineItems(5) & sLineItems(4) & sLineItems(3))
                aoFile.TimeDataCollected.SetValue(sLineItems(6) & sLineItems(7) & "00")

            Case 5012, 5020, 5021
                ' _Temperature Offset, _Battery Offset, Stored Card Offset, Signal_Frequencies

            Case 5023
                ' Direction: 0 = Reverse, 1 = Forward
                If sLineItems(2).Trim = "0" Then
                    aoFile.ProfilerDirection = eDirectionOfTravel.Reverse
                ElseIf sLineItems(2).Trim = "1" Then
                    aoFile.ProfilerDirection = eDirectionOfTravel.Forward
                End If

            Case 5024, 5026, 5029
                ' Nothing to do

            Case 5030

                ' Operator Name
                If DeQuoteString(sLineItems(1)).Length > aoFile.ProfilerOperatorName.GetValue.Length Then
                    aoFile.ProfilerOperatorName.SetValue(DeQuoteString(sLineItems(1)))
                End If

            Case 5031
                ' Roadway
                aoFile.Roadway.SetValue(DeQuoteString(sLineItems(1)))

            Case 5032
                ' Lane ID
                aoFile.LaneID.SetValue(DeQuoteString(sLineItems(1)))

            Case 5095

            Case 5096
                ' For some reason, 5092 and 5093 have distance information in table 5096

            Case 5141

            Case 5201 To 5221
                ' LZ - Untitled
                If (DeQuoteString(sLineItems(1)) <> "NA") And sLineItems.Length = 7 Then
                    If Not LZSet(0) Then
                        LZSet(0) = True
                        aoFile.Profiles(0).Location.SetValue(Single.Parse(sLineItems(6), aoFormat))
                        LZSet(1) = True
                        aoFile.Profiles(1).Location.SetValue(CType(0, Single))
                    ElseIf LZSet(1) Then
                        aoFile.Profiles(2).Location.SetValue(Single.Parse(sLineItems(6), aoFormat))
                    End If
                End If

            Case 5222

            Case 5223 To 5225

            Case 5301 To 5304, 5504

                ' Don't know how to handle this

        End Select

    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Opens the file read-only while allowing other readers, and hands the stream to the stream
    ''' overload. Only on success (result 1) does it record the file name with its extension as
    ''' OriginalFile, and the name without its extension (e.g. "run1.rsp" → "run1") as Name and
    ''' SectionTitle.
    ''' </summary>
    Public Function Read(aFile As DataFile, aPath As String, aProcessor As DataFileProcessor) As Integer Implements LORDATIX.Profiles.IO.IFileReader.Read
        Dim liResult As Integer
        Dim lsName As String

        Using loStream As System.IO.Stream = System.IO.File.Open(aPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            liResult = Read(aFile, loStream, aProcessor)
        End Using

        If liResult = 1 Then
            lsName = System.IO.Path.GetFileName(aPath)
            aFile.OriginalFile.SetValue(lsName)
            lsName = System.IO.Path.GetFileNameWithoutExtension(aPath)
            aFile.Name = lsName
            aFile.SectionTitle.SetValue(lsName)
        End If

        Return liResult
    End Function

    ''' <summary>
    ''' Returns 1 when at least one elevation row was read and the file was filled, and 0 otherwise.
    ''' </summary>
    Public Function Read(aFile As DataFile, aStream As System.IO.Stream, aProcessor As DataFileProcessor) As Integer Implements LORDATIX.Profiles.IO.IFileReader.Read
        Dim lrAverage As Single
        Dim liResult As Integer
        Dim liIndex As Integer
        Dim lsText As String
        Dim lrStart, lrStop As Double
        Dim lsFirstStation As String = ""
        Dim lsLastStation As String = ""
        Dim lrInterval As Double
        Dim lsItems() As String
        Dim loFormat As NumberFormatInfo
        Dim lbIncreasing As Boolean
        Dim lsLine As String
        Dim loSplitter As StringSplitter
        Dim loData As DataStorage = Nothing

        ' Clears the per-file state, because ReadMetadata and the distance parsing only ever set
        ' these values and would otherwise carry them over from the previous file.
        ConvertDMI = False
        StationMeters = False
        StationFeet = False
        SourceDistanceUnit = Units.eUnit.None
        TargetDistanceUnit = Units.eUnit.None
        Array.Clear(LZSet, 0, LZSet.Length)
        loFormat = NumberFormatInfo.InvariantInfo

        Dim loEvents As New EventStorage(100)
        Dim loGps As New GpsStorage(1000, loFormat)
        Dim lrDistance As Double

        Using loReader As New StreamReader(aStream)
            aFile.DateLastModified.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aFile.TimeLastModified.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
            aFile.DateImported.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
            aFile.TimeImported.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))

            ' Channel order is fixed: index 0 left, 1 centre, 2 right. DataStorage and the
            ' 5201–5221 metadata rely on the same order.
            aFile.CreateChannels(3)
            aFile.Profiles(0).Name.SetValue("Left Wheel Path")
            aFile.Profiles(1).Name.SetValue("Centerline")
            aFile.Profiles(2).Name.SetValue("Right Wheel Path")
            aFile.Profiles(0).Type.SetValue(eChannelType.Left)
            aFile.Profiles(1).Type.SetValue(eChannelType.Center)
            aFile.Profiles(2).Type.SetValue(eChannelType.Right)

            ' Header: the fourth item holds the number of metadata lines
            lsLine = loReader.ReadLine()
            lsItems = lsLine.Split(","c)
            ' The header's item 3 is used as a line count that includes the header itself, so a
            ' value of 40 reads 39 metadata lines.
            For liIndex = 1 To Int32.Parse(lsItems(3), loFormat) - 1
                lsLine = loReader.ReadLine()
                lsItems = lsLine.Split(","c)
                ReadMetadata(aFile, lsItems, loFormat)
            Next

            ' One 26-slot array is reused by the splitter for every data line, so its contents are
            ' overwritten on each Split. Values that must outlive a line are copied into strings
            ' first, as with lsLastStation.
            lsItems = New String(25) {}
            loSplitter = New StringSplitter(lsItems, ","c)
            Do
                lsLine = loReader.ReadLine()
                If lsLine Is Nothing Then
                    Exit Do
                End If

                If lsLine.StartsWith("5405", StringComparison.Ordinal) Then
                    ' Elevations
                    loSplitter.Split(lsLine)
                    ' Item 1 is the line's first station, so after the loop lsLastStation holds
                    ' the first station of the last accepted elevation line.
                    lsLastStation = lsItems(1)
                    ' Direction is taken per line: increasing when the line's end station (item 2)
                    ' is greater than its start (item 1).
                    lbIncreasing = ParseDistance(lsItems(2), loFormat) > ParseDistance(lsItems(1), loFormat)
                    If loData Is Nothing Then
                        ' The first elevation line creates the storage, sized from the whole
                        ' stream's length, and fixes both the direction and the starting station.
                        Dim liRows As Integer = CountRows(loReader.BaseStream, 0, lsLine.Length)
                        loData = New DataStorage(liRows, lbIncreasing, loFormat)
                        lsFirstStation = lsLastStation
                    ElseIf loData.IsIncreasingDirection <> lbIncreasing Then
                        ' Stop when the direction of travel changes
                        Exit Do
                    End If
                    loData.AddElevations(lsItems)

                ElseIf lsLine.StartsWith("5403", StringComparison.Ordinal) Then
                    ' Velocity
                    loSplitter.Split(lsLine)
                    ' Velocity lines that come before the first elevation line are dropped,
                    ' because there is no storage yet to hold them.
                    If loData IsNot Nothing Then
                        loData.Velocity.Add(Single.Parse(lsItems(3), loFormat))
                    End If

                ElseIf lsLine.StartsWith("5280", StringComparison.Ordinal) Then
                    ' GPS
                    loSplitter.Split(lsLine)
                    ' Only GPS lines whose item 3 is "0" are kept. Items 5 and 6 are passed on as
                    ' latitude and longitude.
                    If String.Equals(lsItems(3), "0", StringComparison.Ordinal) Then
                        lrStart = ConvertDistance(lsItems(1), loFormat)
                        lrStop = ConvertDistance(lsItems(2), loFormat)
                        If lrStart = lrStop Then
                            loGps.Add(lrStart, lsItems(5), lsItems(6))
                        Else
                            ' A GPS fix spanning two stations is placed at their midpoint, e.g.
                            ' start 100 and stop 102 give 101.
                            loGps.Add((lrStart + lrStop) / 2R, lsItems(5), lsItems(6))
                        End If
                    End If

                ElseIf lsLine.StartsWith("5415", StringComparison.Ordinal) Then
                    ' Photo sensor
                    loSplitter.Split(lsLine)
                    lrDistance = ConvertDistance(lsItems(1), loFormat)
                    ' "N" is checked first, so a state field containing both "N" and "F" is
                    ' recorded as "on".
                    If lsItems(2).IndexOf("N"c) <> -1 Then
                        loEvents.Add(lrDistance, eEventType.None, "Photo sensor on")
                    ElseIf lsItems(2).IndexOf("F"c) <> -1 Then
                        loEvents.Add(lrDistance, eEventType.None, "Photo sensor off")
                    End If

                ElseIf lsLine.StartsWith("5416", StringComparison.Ordinal) OrElse lsLine.StartsWith("5417", StringComparison.Ordinal) Then
                    ' Events
                    loSplitter.Split(lsLine)
                    lrDistance = ConvertDistance(lsItems(1), loFormat)
                    If lsItems(2).IndexOf("F5", StringComparison.Ordinal) <> -1 Then
                        loEvents.Add(lrDistance, eEventType.None, "Suspend")
                    ElseIf lsItems(2).IndexOf("F6", StringComparison.Ordinal) <> -1 Then
                        loEvents.Add(lrDistance, eEventType.None, "Resume")
                    Else
                        ' Any other event code keeps its own text, with surrounding double quotes
                        ' removed.
                        lsText = lsItems(2).Trim(""""c)
                        loEvents.Add(lrDistance, eEventType.None, lsText)
                    End If
                End If
            Loop
        End Using

        ' When no elevation line was read, loData is Nothing, the condition does not hold, and the
        ' method returns 0 without filling the file.
        If loData?.Length > 0 Then
            aFile.Profiles(0).Elevation.SetValues(loData.Profile1.AsSegment())
            aFile.Profiles(1).Elevation.SetValues(loData.Profile2.AsSegment())
            aFile.Profiles(2).Elevation.SetValues(loData.Profile3.AsSegment())
            aFile.NumPoints.SetValue(loData.Length)

            If loData.Velocity.Count > 0 AndAlso LORDATIX.Arrays.Average(loData.Velocity.AsSegment(), lrAverage) Then
                ' The average speed is labelled KPH or MPH according to whether the distance unit
                ' chosen by the metadata is metric.
                If aFile.SampleInterval.Unit.Metric Then
                    aFile.VehicleSpeed.SetValue(lrAverage, Units.eUnit.KPH)
                Else
                    aFile.VehicleSpeed.SetValue(lrAverage, Units.eUnit.MPH)
                End If
            End If

            lrStop = ConvertDistance(lsLastStation, loFormat)
            lrStart = ConvertDistance(lsFirstStation, loFormat)
            ' The interval is the span of converted stations divided by the row count. Example:
            ' stations 0 to 1000 over 4000 rows give 0.25.
            lrInterval = Math.Abs(lrStop - lrStart) / loData.Length
            aFile.SampleInterval.SetValue(CSng(lrInterval))
            aFile.StartMilepost.SetValue(CSng(lrStart))
            aFile.StopMilepost.SetValue(CSng(lrStop))

            ' Lead-in and lead-out markers always cover the first and last rows. The recorded
            ' events are then placed by distance.
            aFile.EventMarkers.Add(0, "Lead-In", eEventType.LeadIn)
            aFile.EventMarkers.Add(loData.Length - 1, "Lead-Out", eEventType.LeadOut)
            For liEvent As Integer = 0 To loEvents.Length - 1
                lrDistance = loEvents.EventDistance.SourceArray(liEvent)
                lrDistance = Math.Abs(lrDistance - lrStart)
                ' The event's row is its distance from the start station divided by the interval,
                ' with CInt rounding. Example: 250 units with a 0.25 interval gives row 1000.
                ' Events that land beyond the last row are dropped.
                Dim liPoint As Integer = If(lrInterval > 0, CInt(lrDistance / lrInterval), 0)
                If liPoint < loData.Length Then
                    aFile.EventMarkers.Add(liPoint, loEvents.EventText.SourceArray(liEvent), loEvents.EventType.SourceArray(liEvent))
                End If
            Next

            If loGps.Length > 0 Then
                Dim loSegment As ArraySegment(Of Double) = loGps.Longitude.AsSegment()
                aFile.LoggedCoordinateX.SetValues(loSegment)
                loSegment = loGps.Latitude.AsSegment()
                aFile.LoggedCoordinateY.SetValues(loSegment)
                Dim larDistance(loGps.Length - 1) As Double
                For liPoint As Integer = 0 To loGps.Length - 1
                    ' GPS distances are measured from the first station in the direction of
                    ' travel, so they grow along the profile when stations decrease too.
                    larDistance(liPoint) = If(loData.IsIncreasingDirection, 1, -1) * (loGps.Distance.SourceArray(liPoint) - lrStart)
                Next
                aFile.LoggedCoordinateDistance.SetValues(larDistance)
            End If

            ' The optional post-processor runs only on a successfully filled file.
            aProcessor?.ProcessFile(aFile)
            liResult = 1
        Else
            liResult = 0
        End If

        Return liResult
    End Function

#End Region


    ''' <summary>
    ''' Holds events in three parallel lists indexed together. Length counts the stored events, and
    ''' Capacity is the size the lists were last resized to.
    ''' </summary>
    Private NotInheritable Class EventStorage

#Region "Class Variables"

        Friend EventText As New FixedList(Of String)
        Friend EventType As New FixedList(Of eEventType)
        Friend EventDistance As New FixedList(Of Double)

#End Region

#Region "Constructor"

        Friend Sub New(aInitialCapacity As Integer)
            Me.Capacity = aInitialCapacity
            Me.ResizeToCapacity()
        End Sub

#End Region

#Region "Properties"

        Private Property Capacity As Integer
        Friend Property Length As Integer

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Grows all lists by 20% when full before Length is advanced, e.g. a capacity of 100
        ''' becomes 120. This keeps the three lists the same size.
        ''' </summary>
        Private Sub Increment()
            If Length = Capacity Then
                Capacity = CType(1.2 * Capacity, Integer)
                Me.ResizeToCapacity()
            End If
            Length += 1
        End Sub

        Private Sub ResizeToCapacity()
            Me.EventText.Resize(Me.Capacity)
            Me.EventType.Resize(Me.Capacity)
            Me.EventDistance.Resize(Me.Capacity)
        End Sub

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Reserves space first and then appends one entry to each list, so all three stay aligned
        ''' at index Length - 1.
        ''' </summary>
        Friend Sub Add(aDistance As Double, aType As eEventType, aText As String)
            Me.Increment()
            Me.EventText.Add(aText)
            Me.EventType.Add(aType)
            Me.EventDistance.Add(aDistance)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds GPS fixes in parallel lists of distance, latitude and longitude, using the same 20%
    ''' growth rule as EventStorage.
    ''' </summary>
    Private NotInheritable Class GpsStorage

#Region "Class Variables"

        Friend Latitude As New FixedList(Of Double)
        Friend Longitude As New FixedList(Of Double)
        Friend Distance As New FixedList(Of Double)

#End Region

#Region "Constructor"

        Friend Sub New(aInitialCapacity As Integer, aNumberFormat As NumberFormatInfo)
            Me.Capacity = aInitialCapacity
            _NumberFormat = aNumberFormat
            Me.ResizeToCapacity()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Index of the most recently stored fix; -1 means none yet. Add compares against it to
        ''' merge consecutive fixes at the same distance.
        ''' </summary>
        Private Property CurrentIndex As Int32 = -1
        Private Property Capacity As Integer
        Private ReadOnly Property NumberFormat As NumberFormatInfo
        Friend Property Length As Integer

#End Region

#Region "Private Functions"

        Private Sub Increment()
            If Length = Capacity Then
                Capacity = CType(1.2 * Capacity, Integer)
                Me.ResizeToCapacity()
            End If
            Length += 1
        End Sub

        Private Sub ResizeToCapacity()
            Latitude.Resize(Capacity)
            Longitude.Resize(Capacity)
            Distance.Resize(Capacity)
        End Sub

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Drops the fix entirely if either coordinate fails to parse. A fix at the same distance
        ''' as the previous stored one overwrites it instead of adding a row. Only adjacent repeats
        ''' are merged; the same distance seen again later adds a new row.
        ''' </summary>
        Friend Sub Add(aDistance As Double, aLatitude As String, aLongitude As String)
            Dim lrLat, lrLon As Double

            If Double.TryParse(aLatitude, NumberStyles.Float, Me.NumberFormat, lrLat) AndAlso
                 Double.TryParse(aLongitude, NumberStyles.Float, Me.NumberFormat, lrLon) Then
                ' We only store the last coordinate at a given station.
                If CurrentIndex = -1 OrElse Distance.SourceArray(CurrentIndex) <> aDistance Then
                    Increment()
                    Distance.Add(aDistance)
                    Latitude.Add(lrLat)
                    Longitude.Add(lrLon)
                    CurrentIndex += 1
                Else
                    Distance.SourceArray(CurrentIndex) = aDistance
                    Latitude.SourceArray(CurrentIndex) = lrLat
                    Longitude.SourceArray(CurrentIndex) = lrLon
                End If
            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds the three elevation channels in parallel, plus a separate velocity list. The direction
    ''' is fixed at creation and used by Read to stop at a direction change and to sign GPS
    ''' distances.
    ''' </summary>
    Private NotInheritable Class DataStorage

#Region "Class Variables"

        Friend Profile1 As New FixedList(Of Single)
        Friend Profile2 As New FixedList(Of Single)
        Friend Profile3 As New FixedList(Of Single)
        ''' <summary>
        ''' Velocity grows by itself through AutoExpand and is not tied to the elevation row count,
        ''' so its length can differ from Length.
        ''' </summary>
        Friend Velocity As New FixedList(Of Single)(1000)

#End Region

#Region "Constructor"

        Friend Sub New(aInitialCapacity As Integer, aIsIncreasingDirection As Boolean, aNumberFormat As NumberFormatInfo)
            Capacity = aInitialCapacity
            _NumberFormat = aNumberFormat
            Me.IsIncreasingDirection = aIsIncreasingDirection
            Velocity.AutoExpand = True
            Me.ResizeToCapacity()
        End Sub

#End Region

#Region "Properties"

        Private Property Capacity As Integer
        Private ReadOnly Property NumberFormat As NumberFormatInfo
        Friend Property IsIncreasingDirection As Boolean
        Friend Property Length As Integer

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Uses the same 20% growth rule as the other buffers; the three profile lists are resized
        ''' together so they share one Length.
        ''' </summary>
        Private Sub Increment()
            If Length = Capacity Then
                Capacity = CType(1.2 * Capacity, Integer)
                Me.ResizeToCapacity()
            End If
            Length += 1
        End Sub

        Private Sub ResizeToCapacity()
            Profile1.Resize(Capacity)
            Profile2.Resize(Capacity)
            Profile3.Resize(Capacity)
        End Sub

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Items 3, 4 and 5 become the left, centre and right elevations. A field that fails to
        ''' parse is stored as NaN rather than skipped, so every row keeps all three channels
        ''' aligned.
        ''' </summary>
        Friend Sub AddElevations(aData() As String)
            Dim lr As Single

            Increment()
            If Not Single.TryParse(aData(3), System.Globalization.NumberStyles.Float, Me.NumberFormat, lr) Then lr = Single.NaN
            Profile1.Add(lr)
            If Not Single.TryParse(aData(4), System.Globalization.NumberStyles.Float, Me.NumberFormat, lr) Then lr = Single.NaN
            Profile2.Add(lr)
            If Not Single.TryParse(aData(5), System.Globalization.NumberStyles.Float, Me.NumberFormat, lr) Then lr = Single.NaN
            Profile3.Add(lr)
        End Sub

#End Region

    End Class

End Class

' Imports a comma-separated Texas profile file into a DataFile. Five header records fill the
' file's metadata, profile channels, sample interval and units, and the remaining lines become
' elevation points, optional logged coordinates and per-point event codes. Read by path opens the
' file and names the DataFile after it, while Read by stream does the parsing, calling the header
' parsers in order and stopping at the first record that is missing or rejected. Data lines
' collect in a private DataStorage whose lists grow together, and are then copied into the
' profiles and coordinate channels. Runs of nonzero event codes become Ignore sections before the
' optional processor runs.
Imports System.IO
Imports LORDATIX
Imports LORDATIX.Collections
Imports LORDATIX.Units
Imports LORDATIX.Features.Segmentation
Imports System.Globalization

''' <summary>
'''Reads in Texas files...
''' </summary>
Public NotInheritable Class TexasReader
	Implements IFileReader

  ''' <summary>
  ''' Collects the parsed columns in parallel FixedList buffers, sized up front from a row estimate
  ''' and grown together, so index i in each list refers to the same data point. Profile2 and the
  ''' coordinate lists are resized only when the file has a second profile or coordinates.
  ''' </summary>
  Private NotInheritable Class DataStorage

    Friend Profile1 As New FixedList(Of Single)
    Friend Profile2 As New FixedList(Of Single)
    Friend EventText As New FixedList(Of Byte)
    Friend Latitude As New FixedList(Of Double)
    Friend Longitude As New FixedList(Of Double)
    Friend PositionDistance As New FixedList(Of Double)
    Private _Capacity As Int32
    Private Property Capacity As Int32
      Get
        Return _Capacity
      End Get
      Set(value As Int32)
        _Capacity = value
      End Set
    End Property
    Private ReadOnly Property NumberFormat As Globalization.NumberFormatInfo
    Private ReadOnly Property SampleInterval As Single
    Private ReadOnly Property NumProfiles As Integer
    Private ReadOnly Property HasCoordinates As Boolean
    Private _Length As Int32
    ''' <summary>
    ''' Counts the data lines taken in by AddLine; AddCoordinates uses it to place each coordinate
    ''' along the profile.
    ''' </summary>
    Friend Property Length As Int32
      Get
        Return _Length
      End Get
      Private Set(value As Int32)
        _Length = value
      End Set
    End Property

    Friend Sub New(aInitialCapacity As Int32, aNumProfiles As Integer, aHasCoordinates As Boolean, aNumberFormat As Globalization.NumberFormatInfo, aSampleInterval As Single)
      Me.Capacity = aInitialCapacity
      _NumberFormat = aNumberFormat
      _SampleInterval = aSampleInterval
      _NumProfiles = aNumProfiles
      _HasCoordinates = aHasCoordinates
      ResizeToCapacity()
    End Sub

    Private Sub Increment()

      ' Grows the capacity by a fifth only when every slot is filled, so 1000 becomes 1200, with
      ' the Double product rounded on assignment to Int32. Increment runs before AddLine adds its
      ' values, so Length already counts the line being added.
      If Me.Length = Me.Capacity Then
        Me.Capacity = 1.2 * Me.Capacity
        ResizeToCapacity()
      End If
      Me.Length += 1

    End Sub

    Private Sub ResizeToCapacity()

      Me.Profile1.Resize(Me.Capacity)
      Me.EventText.Resize(Me.Capacity)
      If Me.NumProfiles = 2 Then
        Me.Profile2.Resize(Me.Capacity)
      End If
      If Me.HasCoordinates Then
        Me.Latitude.Resize(Me.Capacity)
        Me.Longitude.Resize(Me.Capacity)
        Me.PositionDistance.Resize(Me.Capacity)
      End If

    End Sub

    ''' <summary>
    ''' Parses text coordinates taken from a data line. A field that is empty or is not a plain
    ''' signed decimal is stored as NaN, so the coordinate lists stay aligned with the points.
    ''' </summary>
    Friend Sub AddCoordinates(aLatitude As String, aLongitude As String)

      Dim lValue As Double
      If Double.TryParse(aLatitude, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Me.NumberFormat, lValue) = False Then
        lValue = Double.NaN
      End If
      Me.Latitude.Add(lValue)
      If Double.TryParse(aLongitude, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Me.NumberFormat, lValue) = False Then
        lValue = Double.NaN
      End If
      Me.Longitude.Add(lValue)
      ' This is called before AddLine for the same point, so Length still equals this point's
      ' index: with a 6-unit interval and 10 lines already added, the distance is 60.
      lValue = Me.SampleInterval * Me.Length
      Me.PositionDistance.Add(lValue)

    End Sub

    ''' <summary>
    ''' Adds coordinates already parsed from the header, using the same distance rule.
    ''' </summary>
    Friend Sub AddCoordinates(aLatitude As Double, aLongitude As Double)

      Me.Latitude.Add(aLatitude)
      Me.Longitude.Add(aLongitude)
      Me.PositionDistance.Add(Me.SampleInterval * Me.Length)

    End Sub

    '0,35.31,35.83,5.88,-.02,.00,.00,.00',"35243773,-97706687",,0,0,0,1,-1,,
    Friend Sub AddLine(aData As String())

      ' Token 0 is the first profile. With two profiles, token 1 is the second profile and token 2
      ' the event field; otherwise token 1 is the event field. Values that do not parse become
      ' NaN.
      Me.Increment()
      Dim lValue As Single
      If Single.TryParse(aData(0), Globalization.NumberStyles.Float, Me.NumberFormat, lValue) = False Then
        lValue = Single.NaN
      End If
      Me.Profile1.Add(lValue)
      Dim lEventText As String
      If Me.NumProfiles = 2 Then
        If Single.TryParse(aData(1), Globalization.NumberStyles.Float, Me.NumberFormat, lValue) = False Then
          lValue = Single.NaN
        End If
        Me.Profile2.Add(lValue)
        lEventText = aData(2)
      Else
        lEventText = aData(1)
      End If

      ' Event codes collapse to 0 for the text "0" and to 9 for anything else, including an empty
      ' field; Read turns runs of 9 into exclusion sections.
      If lEventText = "0" Then
        Me.EventText.Add(0)
      Else
        Me.EventText.Add(9)
      End If

    End Sub

  End Class

  ''' <summary>
  ''' Returns True for any line beginning with HEAD3, even when a later field throws. The exception
  ''' is swallowed and the fields after the failing one stay unset. A null line returns False.
  ''' </summary>
  Private Shared Function ParseFirstRecord(aLine As String, aFile As DataFile) As Boolean

    Dim lSuccess As Boolean
    If aLine?.StartsWith("HEAD3", StringComparison.Ordinal) Then
      lSuccess = True
      Try
        Dim lSplit As String() = aLine.Split(","c)
        If lSplit(1).Length = 8 Then
          ' Moves the first four characters to the end, so 07152005 is stored as 20050715.
          Dim lDate As String = lSplit(1).Substring(4) & lSplit(1).Substring(0, 4)
          aFile.DateDataCollected.SetValue(lDate)
        End If
        Dim lInt As Int32
        If Int32.TryParse(lSplit(2), lInt) Then
          aFile.AgencyNumber.SetValue(lInt)
        End If
        If Int32.TryParse(lSplit(3), lInt) Then
          aFile.CountyNumber.SetValue(lInt)
        End If
        aFile.Roadway.SetValue(lSplit(4).Trim)
        Dim lSplitMilepost As String() = Nothing
        Dim lOffset As Single
        ' A plus sign marks forward travel and a positive offset, and a minus sign marks reverse
        ' travel and a negative one: 1234+5 gives milepost 1239 and 1234-5 gives 1229. With
        ' neither sign the split stays Nothing, and the resulting exception ends parsing before
        ' the mileposts and lane.
        If lSplit(5).Contains("+") Then
          aFile.ProfilerDirection = eDirectionOfTravel.Forward
          lSplitMilepost = lSplit(5).Split("+"c)
          lOffset = Single.Parse(lSplitMilepost(1).Trim, System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf lSplit(5).Contains("-") Then
          aFile.ProfilerDirection = eDirectionOfTravel.Reverse
          lSplitMilepost = lSplit(5).Split("-"c)
          lOffset = -Single.Parse(lSplitMilepost(1).Trim, System.Globalization.NumberFormatInfo.InvariantInfo)
        End If
        '5570-000H
        Dim lMilepost As String = lSplitMilepost(0).Substring(0, 4)
        ' The units are set without conversion before the value, so the start milepost is stored
        ' in miles.
        aFile.StartMilepost.SetUnit(eUnit.Miles, False)
        aFile.StopMilepost.SetUnit(eUnit.Miles, False)
        aFile.StartMilepost.SetValue(Single.Parse(lMilepost, System.Globalization.NumberFormatInfo.InvariantInfo) + lOffset)
        aFile.LaneID.SetValue(lSplit(6).Trim)
      Catch
      End Try
    End If
    Return lSuccess

  End Function

  ''' <summary>
  ''' Accepts only a line starting with CMET3 and keeps its second field as the instrument ID, which
  ''' the third record later prefixes.
  ''' </summary>
  Private Shared Function ParseSecondRecord(aLine As String, aFile As DataFile) As Boolean

    Dim lSuccess As Boolean
    If aLine?.StartsWith("CMET3", StringComparison.Ordinal) Then
      Dim lSplit As String() = aLine.Split(","c)
      If lSplit.Length > 1 Then
        aFile.ProfilingInstrumentID.SetValue(lSplit(1).Trim)
      End If
      lSuccess = True
    End If
    Return lSuccess

  End Function

  ''' <summary>
  ''' Read calls this only with a non-null line. Field 0 is prepended to the instrument ID, field 2
  ''' chooses the wheel paths, field 3 gives the sample interval and field 4 the distance unit.
  ''' </summary>
  Private Shared Sub ParseThirdRecord(aLine As String, aFile As DataFile)

    Dim lSplit As String() = Nothing
    If aLine IsNot Nothing Then
      lSplit = aLine.Split(","c)
    End If

    aFile.ProfilingInstrumentID.SetValue(lSplit(0) & " - " & aFile.ProfilingInstrumentID.GetValue)
    ' L or R adds one profile at location 0, and LR adds left and right profiles at -34.5 and 34.5
    ' inches, 69 inches apart. Any other code adds no profile, and Read then returns 0.
    Select Case lSplit(2).Trim
      Case "L"
        Dim lLeft As Profile = aFile.Profiles.Add
        lLeft.Name.SetValue("Left")
        lLeft.Location.SetValue(0)
        lLeft.Elevation.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lLeft.Location.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lLeft.Type.SetValue(LORDATIX.Profiles.eChannelType.Left)
      Case "R"
        Dim lRight As Profile = aFile.Profiles.Add
        lRight.Name.SetValue("Right")
        lRight.Location.SetValue(0)
        lRight.Elevation.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lRight.Location.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lRight.Type.SetValue(LORDATIX.Profiles.eChannelType.Right)
      Case "LR"
        Dim lLeft As Profile = aFile.Profiles.Add
        lLeft.Name.SetValue("Left")
        lLeft.Location.SetValue(-34.5)
        lLeft.Elevation.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lLeft.Location.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lLeft.Type.SetValue(LORDATIX.Profiles.eChannelType.Left)
        Dim lRight As Profile = aFile.Profiles.Add
        lRight.Name.SetValue("Right")
        lRight.Location.SetValue(34.5)
        lRight.Elevation.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lRight.Location.SetUnit(LORDATIX.Units.eUnit.Inches, False)
        lRight.Type.SetValue(LORDATIX.Profiles.eChannelType.Right)
    End Select

    Dim lSampleInterval As Single
    lSplit(3) = lSplit(3).Trim
    If Single.TryParse(lSplit(3), Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, lSampleInterval) Then
      ' Stored as a magnitude, so an interval written as -6 becomes 6.
      aFile.SampleInterval.SetValue(Math.Abs(lSampleInterval))
    End If
    Dim lUnit As LORDATIX.Units.eUnit
    lSplit(4) = lSplit(4).Trim
    ' Only i and m are recognised; any other code leaves lUnit at the enumeration's zero value.
    If lSplit(4) = "i" Then
      lUnit = eUnit.Inches
    ElseIf lSplit(4) = "m" Then
      lUnit = eUnit.Meters
    End If
    aFile.Distance.SetUnit(lUnit, False)
    aFile.DistanceOffset.SetUnit(lUnit, False)
    aFile.SampleInterval.SetUnit(lUnit, False)
    aFile.LoggedCoordinateDistance.SetUnit(lUnit, False)
    ' Mileposts take the distance unit here without converting, since they stay in miles. Read sets
    ' them back to miles after the data is read.
    aFile.StartMilepost.SetUnit(lUnit, False)
    aFile.StopMilepost.SetUnit(lUnit, False)

  End Sub

  Private Shared Sub ParseRecord5(aLine As String, aFile As DataFile)

    ' Appends to any comment already present, such as a fourth line that held no coordinates, one
    ' line per record.
    If aFile.Comments.Length = 0 Then
      aFile.Comments.SetValue(aLine.Trim)
    Else
      aFile.Comments.SetValue(aFile.Comments.GetValue & ControlChars.NewLine & aLine.Trim)
    End If

  End Sub

  ''' <summary>
  ''' Estimates the row count as 20 percent more than bytes divided by bytes per line: a 120000-byte
  ''' seekable stream with 9-byte lines gives 144000 \ 9 = 16000. Only an aStreamLength of 0 makes
  ''' it use the stream's own length, and a stream that cannot seek then gets 50000.
  ''' </summary>
  Private Shared Function CountRows(aStream As Stream, aStreamLength As Long, aLineLength As Int32) As Int32

    If aStream Is Nothing Then Throw New ArgumentNullException(NameOf(aStream))
    Dim lRows As Int32
    If aStreamLength = 0 Then
      If aStream.CanSeek Then
        lRows = CInt(1.2 * aStream.Length) \ aLineLength
      Else
        lRows = 50000
      End If
    Else
      lRows = (1.2 * aStreamLength) / aLineLength
    End If
    Return lRows

  End Function

  Public Function Read(aFile As DataFile, aPath As String, aProcessor As DataFileProcessor) As Int32 Implements IFileReader.Read

    Dim lResult As Integer

    ' The stream is closed before the name fields are set, and they are set only when the stream
    ' overload returned 1.
    Using lStream As Stream = File.Open(aPath, FileMode.Open, FileAccess.Read, FileShare.Read)
      lResult = Read(aFile, lStream, aProcessor)
    End Using

    If lResult = 1 Then
      ' OriginalFile keeps the extension, while Name and SectionTitle use the bare file name.
      Dim lFilename As String = Path.GetFileName(aPath)
      aFile.OriginalFile.SetValue(lFilename)
      lFilename = Path.GetFileNameWithoutExtension(aPath)
      aFile.Name = lFilename
      aFile.SectionTitle.SetValue(lFilename)
    End If
    Return lResult

  End Function

  ''' <summary>
  ''' Returns 1 when data was read, otherwise 0.
  ''' </summary>
  Public Function Read(aFile As DataFile, aStream As System.IO.Stream, aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read

    Dim lNumberFormat As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.InvariantInfo
    Dim lProfilerLatitude As Double = Double.NaN
    Dim lProfilerLongitude As Double = Double.NaN
    Dim lHasCoordinates As Boolean
    Dim lSplit As String()
    Dim lStorage As DataStorage = Nothing
    Dim lRoot As Integer
    Dim lSectionID As Integer

    Using lReader As New System.IO.StreamReader(aStream)

      Dim lLine As String = Nothing
      Dim lSuccess As Boolean

      'January-2016-17DelawareTxVanButtecounty_ProfileMilepostsMP3.60-MP6.29 REV.TXT
      'HEAD3,07152005,5,07BRV080- 0000,NB+0000,1
      lLine = lReader.ReadLine
      ' Each header record is read only if the previous one parsed. The third, fourth and fifth
      ' records change lSuccess only when they are missing.
      lSuccess = ParseFirstRecord(lLine, aFile)

      'CMET3,N1 151
      If lSuccess Then
        lLine = lReader.ReadLine
        lSuccess = ParseSecondRecord(lLine, aFile)
      End If

      If lSuccess Then
        lLine = lReader.ReadLine
        ' A missing third line stops the header sequence.
        lSuccess = lLine IsNot Nothing
        If lSuccess Then ParseThirdRecord(lLine, aFile)
      End If

      If lSuccess Then
        'line 4 may or may not have coordinates.  possibly lat,lon?
        'if thee are coordinates, they don't parse like pathpavue.
        '42123338,-76149823,-11.71,-.26,.00,.00,.00,.00
        'used to be 2 coordinates, but now it's 1.
        'Coordinates:Latitude, Longitude
        lLine = lReader.ReadLine
        lSuccess = lLine IsNot Nothing
      End If

      If lSuccess Then
        lSplit = lLine.Split(","c)
        ' The fourth line counts as profiler coordinates only if its first two fields both parse
        ' as numbers. Otherwise it becomes the file's comment and the coordinates stay NaN.
        If lSplit.Length > 1 AndAlso
           Double.TryParse(lSplit(0), Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, lProfilerLatitude) AndAlso
           Double.TryParse(lSplit(1), Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, lProfilerLongitude) Then
          lHasCoordinates = True
        Else
          lProfilerLatitude = Double.NaN
          lProfilerLongitude = Double.NaN
          aFile.Comments.SetValue(lLine.Trim)
        End If
      End If

      If lSuccess Then
        lLine = lReader.ReadLine
        lSuccess = lLine IsNot Nothing
        If lSuccess Then ParseRecord5(lLine, aFile)
      End If

      If lSuccess Then
        'Now we need some estimate of how many lines are in the file.
        Dim lToken(9) As String
        ' The splitter fills the ten-slot lToken array in place, and that same array is handed to
        ' DataStorage for every line.
        Dim lSplitter As New StringSplitter(lToken, ","c)
        lLine = lReader.ReadLine
        Dim lCount As Int32
        If lLine IsNot Nothing Then
          lCount = lSplitter.Split(lLine)
        End If
        ' Eight fields mark a data line that carries coordinates in tokens 3 and 4. In that case
        ' the row estimate assumes four bytes per profile plus one, which is 9 bytes with two
        ' profiles; otherwise the first line's own length is used.
        If lCount = 8 Then
          Dim lInitialCapacity As Int32 = CountRows(lReader.BaseStream, 0, (aFile.Profiles.Count * 4) + 1)
          lStorage = New DataStorage(lInitialCapacity, aFile.Profiles.Count, lHasCoordinates, System.Globalization.NumberFormatInfo.InvariantInfo, aFile.SampleInterval.GetValue)
          If lHasCoordinates Then
            ' When both header coordinates are numbers, they replace the first line's own
            ' coordinates for the first point.
            If Double.IsNaN(lProfilerLatitude) OrElse Double.IsNaN(lProfilerLongitude) Then
              lStorage.AddCoordinates(lToken(3), lToken(4))
            Else
              lStorage.AddCoordinates(lProfilerLatitude, lProfilerLongitude)
            End If
          End If
        ElseIf lLine IsNot Nothing Then
          Dim lInitialCapacity As Int32 = CountRows(lReader.BaseStream, 0, lLine.Length)
          lStorage = New DataStorage(lInitialCapacity, aFile.Profiles.Count, lHasCoordinates, System.Globalization.NumberFormatInfo.InvariantInfo, aFile.SampleInterval.GetValue)
          If lHasCoordinates Then
            lStorage.AddCoordinates(lProfilerLatitude, lProfilerLongitude)
          End If
        End If
        ' lStorage is Nothing when there was no data line; the loop below then exits at once,
        ' because ReadLine keeps returning Nothing at the end of the stream.
        lStorage?.AddLine(lToken)

        Do
          lLine = lReader.ReadLine
          If lLine Is Nothing Then Exit Do
          lCount = lSplitter.Split(lLine)
          ' Each later eight-field line adds its coordinates before its values, which keeps the
          ' distance rule in DataStorage aligned with the point index.
          If lCount = 8 Then
            lStorage.AddCoordinates(lToken(3), lToken(4))
          End If
          lStorage.AddLine(lToken)
        Loop

      End If

    End Using

    ' The timestamps and the milepost unit reset run even when no data was read.
    aFile.DateLastModified.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
    aFile.TimeLastModified.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
    aFile.DateImported.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
    aFile.TimeImported.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))

    aFile.StartMilepost.SetUnit(eUnit.Miles, False)
    aFile.StopMilepost.SetUnit(eUnit.Miles, False)

    ' No data lines, or a wheel path that added no profile, reads nothing.
    If lStorage Is Nothing OrElse aFile.Profiles.Count = 0 Then Return 0

    ' Profile1 fills the first profile and Profile2 the second, both in inches; Profile2 stays
    ' empty unless the file has two profiles.
    If lStorage.Profile1.Count > 0 Then
      aFile.Profiles.Item(0).Elevation.SetValues(lStorage.Profile1.AsSegment, LORDATIX.Units.eUnit.Inches)
    End If
    If lStorage.Profile2.Count > 0 Then
      aFile.Profiles.Item(1).Elevation.SetValues(lStorage.Profile2.AsSegment, LORDATIX.Units.eUnit.Inches)
    End If
    aFile.NumPoints.SetValue(lStorage.Length)
    ' Longitude becomes X and latitude becomes Y.
    If lStorage.Latitude.Count > 0 Then
      aFile.LoggedCoordinateX.SetValues(lStorage.Longitude.AsSegment)
      aFile.LoggedCoordinateY.SetValues(lStorage.Latitude.AsSegment)
      aFile.LoggedCoordinateDistance.SetValues(lStorage.PositionDistance.AsSegment)
    End If

    ' lRoot holds the index that opened the current run of nonzero event codes, or -1 outside a
    ' run. A run closed by a 0 becomes an Ignore section ending just before that 0, unless it is a
    ' single point. For codes 0,9,9,0,9,0, points 1 to 2 become Exclusion 1 and point 4 is
    ' dropped.
    lRoot = -1
    For lPointIndex As Int32 = 0 To lStorage.EventText.Count - 1
      If lStorage.EventText.SourceArray(lPointIndex) = 0 Then
        If lRoot <> -1 Then
          If lPointIndex = (lRoot + 1) Then
            'A single out of bounds point.  Ignore it.
            lRoot = -1
          Else
            lSectionID += 1
            Dim lSection As Section = aFile.Sections.Add("Exclusion " & lSectionID.ToString(CultureInfo.CurrentCulture))
            lSection.StartIndex = lRoot
            lSection.StopIndex = lPointIndex - 1
            lSection.Type.SetValue(eSectionType.Ignore)
            lRoot = -1
          End If
        End If
      ElseIf lRoot = -1 Then
        lRoot = lPointIndex
      End If
    Next
    ' A run still open at the last point becomes a section ending at that point, even when it is
    ' only one point long.
    If lRoot <> -1 Then
      lSectionID += 1
      Dim lSection As Section = aFile.Sections.Add("Exclusion " & lSectionID.ToString(CultureInfo.CurrentCulture))
      lSection.StartIndex = lRoot
      lSection.StopIndex = lStorage.Length - 1
      lSection.Type.SetValue(eSectionType.Ignore)
    End If

    ' The processor runs only on a file that was read and has its sections built.
    If aProcessor IsNot Nothing Then
      aProcessor.ProcessFile(aFile)
    End If

    Return 1

  End Function

End Class

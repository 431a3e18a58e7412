' Imports a delimited text file of route measurements into a DataFile. Read fills the file's
' metadata from the parameters and the file name, skips to the first data line, and uses CountRows
' to estimate how many rows follow so it can size a private DataStorage buffer. Each non-blank
' line is split by DelimitedTextParser and passed to DataStorage.AddLine, which sends each field
' to a per-channel list according to its configured column type and then advances a shared row
' counter. After the last line, Read copies the complete channels into profiles, coordinates, a
' logged distance array and event markers, sets the point count and can hand the file to a
' processor.
Imports System.Globalization
Imports LORDATIX.GeoFramework
''' <summary>Reads generic text data for a route.</summary>
Public NotInheritable Class GenericTextReader

   ''' <summary>Do not allow instances to be created.</summary>
   ''' <remarks>All methods should be shared.</remarks>
   Private Sub New()
   End Sub

#Region " Nested Classes "

   ''' <summary>Holds the imported data values.</summary>
   Private NotInheritable Class DataStorage

#Region " Constructors "

      ''' <summary>
      ''' Sizes every buffer to at least five rows up front. One extra list is created for each
      ''' UnknownLocation column, in column order, so AddLine can fill them using a running index.
      ''' </summary>
      Friend Sub New(ByVal aInitialCapacity As Integer, _
                     ByVal aColumnTypes As IList(Of eImportColumnType), _
                     ByVal aNumberFormat As NumberFormatInfo, _
                     ByVal aSampleInterval As Single)
         Me.Capacity = Math.Max(5, aInitialCapacity)

         _NumberFormat = aNumberFormat
         _ColumnTypes = aColumnTypes
         _SampleInterval = aSampleInterval

         _Left = New Collections.FixedList(Of Single)() With {.AutoExpand = True}
         _Center = New Collections.FixedList(Of Single)() With {.AutoExpand = True}
         _Right = New Collections.FixedList(Of Single)() With {.AutoExpand = True}
         _Latitude = New Collections.FixedList(Of Double)() With {.AutoExpand = True}
         _Longitude = New Collections.FixedList(Of Double)() With {.AutoExpand = True}
         _PositionDistance = New Collections.FixedList(Of Double)() With {.AutoExpand = True}
         _EventText = New Dictionary(Of Integer, String)()

         ' Counts the UnknownLocation entries; for example, column types Left, UnknownLocation,
         ' Right, UnknownLocation give 2.
         Dim anotherProfileCount As Integer = CType(ColumnTypes.LongCount(Function(ByVal item As eImportColumnType) item = eImportColumnType.UnknownLocation), Integer)

         _OtherProfiles = New List(Of Collections.FixedList(Of Single))(anotherProfileCount)
         ' The new list's capacity equals anotherProfileCount, so this loop adds exactly that many
         ' lists, and none when the count is zero.
         For i As Integer = 1 To OtherProfiles.Capacity
            Dim other As Collections.FixedList(Of Single) = New Collections.FixedList(Of Single)() With {.AutoExpand = True}
            OtherProfiles.Add(other)
         Next

         'All of the profile segments can grow automatically, but allocate the right amount to avoid the wasteful multiple internal array reallocations.
         Me.ResizeToCapacity()
      End Sub

#End Region

#Region " Functions "

      ''' <summary>
      ''' Called once per row after its values are stored. It grows the buffers when Length reaches
      ''' Capacity, so the next row fits without each list expanding on its own.
      ''' </summary>
      Private Sub Increment()
         If Length = Me.Capacity Then
            'Increase array capacity in anticipation of more rows being added.
            Me.Capacity = CType(Me.Capacity * 1.20R, Integer)
            Me.ResizeToCapacity()
         End If

         Length += 1
      End Sub

      Private Sub ResizeToCapacity()
         ' Center is resized only when a Center column exists; the other lists are resized whether
         ' or not their columns are configured.
         If ColumnTypes.Contains(eImportColumnType.Center) Then
            Center.Resize(Capacity)
         End If
         Left.Resize(Capacity)
         Right.Resize(Capacity)

         Latitude.Resize(Capacity)
         Longitude.Resize(Capacity)
         PositionDistance.Resize(Capacity)

         For Each other As Collections.FixedList(Of Single) In OtherProfiles
            other.Resize(Capacity)
         Next
      End Sub

      ''' <summary>
      ''' Stores one parsed row by sending each field to a list according to the column type at the
      ''' same position. Channel lists only grow for columns that are present, which is why Read
      ''' compares each list's Count with Length to decide whether a channel is complete.
      ''' </summary>
      Friend Sub AddLine(ByVal aData As IReadOnlyList(Of String))
         Dim hasPositions As Boolean
         Dim positionValue As Double

         Dim lOtherIndex As Integer = 0
         For iIndex As Integer = 0 To aData.Count - 1
            ' Column types not handled below contribute nothing for their field.
            Select Case ColumnTypes(iIndex)
               Case eImportColumnType.Center
                  ' Single.Parse throws on text that is not a number in NumberFormat, and the
                  ' exception leaves Read as well, whereas latitude and longitude fall back to NaN
                  ' instead.
                  Center.Add(Single.Parse(aData(iIndex), NumberFormat))
               Case eImportColumnType.EventMarker
                  If String.IsNullOrWhiteSpace(aData(iIndex)) Then
                     'Skip empty strings.
                  Else
                     ' Keyed by Length, which is still the zero-based index of the current row
                     ' because Increment runs only after the loop; for example, a marker on the
                     ' third data row gets key 2.
                     Me.EventText.Add(Length, aData(iIndex))
                  End If
               Case eImportColumnType.Latitude
                  'Assume invalid GPS values have already been converted to DoubleNaN.
                  If Double.TryParse(aData(iIndex), Globalization.NumberStyles.Float, NumberFormat, positionValue) = False Then
                     positionValue = Double.NaN
                  End If
                  Latitude.Add(positionValue)
                  hasPositions = True
               Case eImportColumnType.Left
                  Left.Add(Single.Parse(aData(iIndex), NumberFormat))
               Case eImportColumnType.Longitude
                  'Assume invalid GPS values have already been converted to DoubleNaN.
                  If Double.TryParse(aData(iIndex), Globalization.NumberStyles.Float, NumberFormat, positionValue) = False Then
                     positionValue = Double.NaN
                  End If
                  Longitude.Add(positionValue)
                  hasPositions = True
               Case eImportColumnType.Right
                  Right.Add(Single.Parse(aData(iIndex), NumberFormat))
               Case eImportColumnType.UnknownLocation
                  ' lOtherIndex advances only on UnknownLocation columns, so the n-th such column
                  ' always feeds the n-th list in OtherProfiles.
                  Me.OtherProfiles(lOtherIndex).Add(Single.Parse(aData(iIndex), NumberFormat))
                  lOtherIndex += 1
            End Select
         Next

         ' A distance is recorded only for rows that hold a latitude or longitude column, so
         ' PositionDistance stays empty when neither column is configured.
         If hasPositions Then
            ' The distance is the zero-based row index times the sample interval: with an interval
            ' of 0.5, the fourth row (Length 3) gets 1.5.
            positionValue = SampleInterval * Length
            Me.PositionDistance.Add(positionValue)
         End If

         Me.Increment()
      End Sub
#End Region

#Region " Properties "
      ''' <summary>
      ''' Filled by AddLine and read by Read once all lines are stored.
      ''' </summary>
      Friend ReadOnly Property Left() As Collections.FixedList(Of Single)
      Friend ReadOnly Property Center() As Collections.FixedList(Of Single)
      Friend ReadOnly Property Right() As Collections.FixedList(Of Single)
      Friend ReadOnly Property EventText() As Dictionary(Of Integer, String)
      Friend ReadOnly Property Latitude() As Collections.FixedList(Of Double)
      Friend ReadOnly Property Longitude() As Collections.FixedList(Of Double)
      Friend ReadOnly Property PositionDistance() As Collections.FixedList(Of Double)
      Friend ReadOnly Property OtherProfiles() As List(Of Collections.FixedList(Of Single))

      Private Property Capacity() As Integer
      Private ReadOnly Property ColumnTypes() As IList(Of eImportColumnType)
      Private ReadOnly Property NumberFormat() As NumberFormatInfo
      Private ReadOnly Property SampleInterval() As Single

      ''' <summary>
      ''' Backing field for Length. Only Increment changes it, once per stored row, so it equals the
      ''' number of non-blank data lines read.
      ''' </summary>
      Private _Length As Integer

      '''<summary>Count of valid data records.</summary>
      Friend Property Length() As Integer
         Get
            Return _Length
         End Get
         Private Set(ByVal value As Integer)
            _Length = value
         End Set
      End Property

#End Region
   End Class
#End Region

#Region " Functions "

   ''' <summary>Reads generic ASCII text data into a route file structure.</summary>
   Public Shared Function Read(ByVal aFile As DataFile, _
                               ByVal asFile As String, _
                               ByVal aoParams As GenericTextReaderParams, _
                               ByVal aProcessor As DataFileProcessor) As Integer
      ' Returns 0 without touching aFile when the parameters are missing or invalid; a return
      ' value of 1 means the file was read.
      If aoParams Is Nothing OrElse aoParams.IsValid = False Then
         Return 0
      End If

      Dim fileName As String

      Dim oParse As DelimitedTextParser
      ' The parser is given the decimal symbol and the number of configured columns.
      oParse = New DelimitedTextParser(aoParams.DecimalSymbolToString, aoParams.ColumnLocations.Count)

      Dim currentLineData As String
      Dim data As DataStorage = Nothing

      ' Creating a new CultureInfo from the invariant name gives a writable NumberFormatInfo whose
      ' separators can be changed below. For any other decimal symbol choice, the invariant period
      ' and comma stay in place.
      Dim oFormatInfo As NumberFormatInfo = New System.Globalization.CultureInfo(Globalization.CultureInfo.InvariantCulture.Name).NumberFormat
      If aoParams.DecimalSymbol = GenericTextReaderParams.eDecimalSymbol.Comma Then
         oFormatInfo.NumberDecimalSeparator = ","
         oFormatInfo.NumberGroupSeparator = "."
      ElseIf aoParams.DecimalSymbol = GenericTextReaderParams.eDecimalSymbol.Period Then
         oFormatInfo.NumberDecimalSeparator = "."
         oFormatInfo.NumberGroupSeparator = ","
      End If

      'Set properties that are specified on the ScanANS screen.
      aFile.DateLastModified.SetValue(System.DateTime.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
      aFile.TimeLastModified.SetValue(System.DateTime.Now.ToString("HHmmss", Globalization.CultureInfo.InvariantCulture))
      aFile.DateImported.SetValue(System.DateTime.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
      aFile.TimeImported.SetValue(System.DateTime.Now.ToString("HHmmss", Globalization.CultureInfo.InvariantCulture))

      ' The sample interval keeps the unit from the parameters. Mileposts and distances are fixed
      ' in miles, while profile locations are set to feet further down.
      aFile.SampleInterval.SetUnit(aoParams.SampleIntervalUnit, False)
      aFile.SampleInterval.SetValue(aoParams.SampleInterval)

      aFile.StartMilepost.SetUnit(Units.eUnit.Miles, False)
      aFile.StopMilepost.SetUnit(Units.eUnit.Miles, False)
      aFile.Distance.SetUnit(Units.eUnit.Miles, False)
      aFile.DistanceOffset.SetUnit(Units.eUnit.Miles, False)

      fileName = System.IO.Path.GetFileName(asFile)

      ' OriginalFile keeps the extension, while SectionTitle and Name use the name without it; for
      ' example, "route7.txt" gives "route7".
      aFile.OriginalFile.SetValue(fileName)
      fileName = System.IO.Path.GetFileNameWithoutExtension(fileName)
      aFile.SectionTitle.SetValue(fileName)

      aFile.Name = fileName

      'Loop through the file.
      Using reader As System.IO.StreamReader = New System.IO.StreamReader(asFile)

         'skip to the first data line
         currentLineData = Nothing
         ' Reads DataStartLine + 1 lines, so the last line read, at zero-based index
         ' DataStartLine, is the first data line and all earlier lines are discarded.
         For iIndex As Integer = 0 To aoParams.DataStartLine
            currentLineData = reader.ReadLine()
         Next

         ' Nothing means the file ended before the first data line; aFile keeps the metadata set
         ' above but receives no data.
         If currentLineData Is Nothing Then
            'It is an empty file (e.g. It has a File name but no other data).
            Return 0
         End If

         'count the number of data rows so that we can size the lists properly
         Dim rowCount As Integer = CountRows(reader.BaseStream, 0, currentLineData.Length + 2)

         ' rowCount is an estimate from CountRows: the whole stream's length (a zero argument
         ' means use the stream's own length), plus 20%, divided by the first data line's length
         ' plus two characters for a CR LF ending. DataStorage grows if more rows arrive.
         data = New DataStorage(rowCount, aoParams.ColumnLocations, oFormatInfo, aoParams.SampleInterval)

         'Loop through the rest of the file.
         While currentLineData IsNot Nothing
            ' Lines are trimmed and blank ones are skipped, so they add no row and do not advance
            ' Length.
            Dim data_line As String = currentLineData.Trim
            If data_line.Length > 0 Then
               Dim dataValues As IReadOnlyList(Of String)
               dataValues = oParse.Read(data_line)
               data.AddLine(dataValues)
            End If

            currentLineData = reader.ReadLine
         End While

         'Write the data storage items to the profiles
         If data.Center.Count = data.Length Then
            ' A standard channel becomes a profile only when its Count equals Length, that is,
            ' when every stored row supplied it. If no row was stored, both values are 0 and all
            ' three profiles are added empty.
            Dim profile As Profile = aFile.Profiles.Add()
            profile.Type.SetValue(eChannelType.Center)
            profile.Name.SetValue(ProfileLocation.ToString(eChannelType.Center))
            profile.Location.SetUnit(Units.eUnit.Feet, False)
            profile.Elevation.SetUnit(aoParams.ElevationUnit, False)
            profile.Elevation.SetValues(data.Center.AsSegment())
         End If
         If data.Left.Count = data.Length Then
            Dim profile As Profile = aFile.Profiles.Add()
            profile.Type.SetValue(eChannelType.Left)
            profile.Name.SetValue(ProfileLocation.ToString(eChannelType.Left))
            profile.Location.SetUnit(Units.eUnit.Feet, False)
            profile.Elevation.SetUnit(aoParams.ElevationUnit, False)
            profile.Elevation.SetValues(data.Left.AsSegment())
         End If
         If data.Right.Count = data.Length Then
            Dim profile As Profile = aFile.Profiles.Add()
            profile.Type.SetValue(eChannelType.Right)
            profile.Name.SetValue(ProfileLocation.ToString(eChannelType.Right))
            profile.Location.SetUnit(Units.eUnit.Feet, False)
            profile.Elevation.SetUnit(aoParams.ElevationUnit, False)
            profile.Elevation.SetValues(data.Right.AsSegment())
         End If
         ' Every UnknownLocation column gets a profile, without the completeness check used above.
         For Each other As Collections.FixedList(Of Single) In data.OtherProfiles
            Dim profile As Profile = aFile.Profiles.Add()
            profile.Type.SetValue(eChannelType.Undefined)
            ' The name uses the profile count after this Add, which is the profile's 1-based
            ' position among all profiles; after Center and Left, the first extra profile ends in
            ' 3.
            profile.Name.SetValue(Resources.Strings.Profile & " " & aFile.Profiles.Count.ToString(Globalization.CultureInfo.CurrentCulture))
            profile.Location.SetUnit(Units.eUnit.Feet, False)
            profile.Elevation.SetUnit(aoParams.ElevationUnit, False)
            profile.Elevation.SetValues(other.AsSegment())
         Next


         'Write the position items
         If data.Latitude.Count > 0 Then
            Dim segment As ArraySegment(Of Double)
            segment = data.Latitude.AsSegment
            ' Latitudes go to the route coordinates only when present on every row; a shorter list
            ' is stored as logged coordinates.
            If data.Latitude.Count = data.Length Then
               aFile.RouteCoordinateY.SetValues(segment)
            Else
               aFile.LoggedCoordinateY.SetValues(segment)
            End If
            ' Start and stop come from the first and last stored values, which are NaN when those
            ' fields did not parse.
            Dim startLatitude As Double = segment.First
            Dim stopLatitude As Double = segment.Last
            aFile.StartLatitude.SetValue(startLatitude)
            aFile.StopLatitude.SetValue(stopLatitude)
            ' The hemisphere is derived from the whole series, but only when both end values pass
            ' the validity check.
            If GeoUtils.IsValidLatitude(startLatitude) AndAlso GeoUtils.IsValidLatitude(stopLatitude) Then
               aFile.Hemisphere = GeoUtils.HemisphereFromLatitudes(segment)
            End If
         End If
         If data.Longitude.Count > 0 Then
            Dim segment As ArraySegment(Of Double)
            segment = data.Longitude.AsSegment
            If data.Longitude.Count = data.Length Then
               aFile.RouteCoordinateX.SetValues(segment)
            Else
               aFile.LoggedCoordinateX.SetValues(segment)
            End If
            Dim startLongitude As Double = segment.First
            Dim stopLongitude As Double = segment.Last
            aFile.StartLongitude.SetValue(startLongitude)
            aFile.StopLongitude.SetValue(stopLongitude)
            ' Follows the same pattern as latitude, except that a UTM zone string is derived from
            ' the longitudes.
            If GeoUtils.IsValidLongitude(startLongitude) AndAlso GeoUtils.IsValidLongitude(stopLongitude) Then
               Dim zone As String = GeoUtils.UTMZoneFromLongitudes(segment)
               aFile.UTMZone.SetValue(zone)
            End If
         End If
         'Use this distance array if lat/long are in different files.
         If data.PositionDistance.Count > 0 AndAlso data.PositionDistance.Count = aFile.LoggedCoordinateX.Length AndAlso _
               aFile.LoggedCoordinateX.Length = aFile.LoggedCoordinateY.Length Then
            ' Distances are attached only when their count matches the logged longitudes and the
            ' logged longitudes match the logged latitudes in length. Their unit follows the
            ' sample interval because each distance is a row index times that interval.
            aFile.LoggedCoordinateDistance.SetUnit(aoParams.SampleIntervalUnit, False)
            aFile.LoggedCoordinateDistance.SetValues(data.PositionDistance.AsSegment())
         End If

         ' Marker positions are the zero-based row indexes recorded by AddLine, and each marker
         ' gets event type None.
         For Each pair As KeyValuePair(Of Integer, String) In data.EventText
            aFile.EventMarkers.Add(pair.Key, pair.Value, eEventType.None)
         Next
      End Using

      ' Runs after the reader is disposed; data is set here because the only path that leaves it
      ' unset returns earlier.
      aFile.NumPoints.SetValue(data.Length)

      ' Optional post-processing runs last, on the fully populated file.
      If aProcessor IsNot Nothing Then
         aProcessor.ProcessFile(aFile)
      End If

      Return 1
   End Function

   ''' <summary>'Count the number of rows that are needed.
   ''' Make a generous count of the number of lines that might be in the file so that the FixedLists will be large enough without too many re-allocations.</summary>
   ''' <param name="aStream">Stream that holds the text.</param>
   ''' <param name="aStreamLength">Length of the stream. Zero to use the length of the stream itself.</param>
   ''' <param name="aLineLength">Length of each line.</param>
   Private Shared Function CountRows(ByVal aStream As System.IO.Stream, _
                                     ByVal aStreamLength As Long, _
                                     ByVal aLineLength As Integer) _
                                     As Integer

      Dim count As Integer

      If aStream Is Nothing Then
         Throw New ArgumentNullException("aStream")
      End If

      ' A nonzero aStreamLength overrides the stream's own length.
      If aStreamLength = 0 Then
         If aStream.CanSeek Then
            If aStream.Length = 0 Then
               count = 0
            Else
               ' Uses integer division after the 20% margin: 10,000 bytes with 40-character lines
               ' gives 12,000 \ 40 = 300 rows. A non-empty stream always yields at least 1.
               count = CType(1.2R * aStream.Length, Integer) \ aLineLength
               If count = 0 Then
                  count = 1
               End If
            End If
         Else
            ' Without seeking, the length is unknown, so a fixed 50,000 is used instead.
            count = 50000
         End If
      Else
         ' Here the conversion rounds the quotient rather than truncating it; for example, 1.2 ×
         ' 1000 / 30 gives 40.
         count = CType(1.2R * aStreamLength / aLineLength, Integer)
         If count = 0 Then
            count = 1
         End If
      End If

      Return count
   End Function
#End Region

End Class

' Loads a PPF profile file from a path or stream into a DataFile. The file starts with a 20-byte
' header whose version text selects the handling. A counted list of tagged metadata records
' follows, each decoded into a typed property, then one block of single-precision elevation
' samples per channel. The metadata is then turned into units, profiles, event markers, joints and
' thumbnail bitmaps, and version 1.05 files have their single-precision coordinates moved into
' double properties. The Read overloads funnel into the four-argument one, which returns 1 on
' success and 0 when the version is newer than 1.06 or a length or elevation unit is undefined.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units

''' <summary>
''' Responsible to reading Ttrac profile files from disk. It implements the IFileReader interface.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class PPFReader
    Implements IFileReader

    ''' <summary>
    ''' The two accepted header versions; Version105 additionally triggers
    ''' UpgradeLowPrecisionProperties after the metadata has been read.
    ''' </summary>
    Private Enum PpfVersion
        Version105
        Version106
    End Enum

    ''' <summary>
    ''' Reads given data for metadata from the given binary reader.
    ''' </summary>
    ''' <param name="aoProperty"></param>
    ''' <param name="aoBinaryReader"></param>
    ''' <param name="aiDataLength"></param>
    ''' <param name="aiArrayLength"></param>
    ''' <remarks></remarks>
    Private Sub ReadMetadataValue(ByVal aoProperty As IProperty, ByVal aoBinaryReader As BinaryReader, ByVal aiDataLength As Integer, ByVal aiArrayLength As Integer)

        ' Dispatches on the property's own data type, not on the type code in the record, so a
        ' property that already exists on the file decides how many bytes are consumed.
        Select Case (aoProperty.DataType)
            Case eDataType.DTDouble
                CType(aoProperty, TGDouble).SetValue(aoBinaryReader.ReadDouble)

            Case eDataType.DTDoubleArray

                ' An array length of 0 or -1 still consumes one element from the stream, which is
                ' discarded so the reader stays aligned with the next record.
                If (aiArrayLength = 0) OrElse (aiArrayLength = -1) Then
                    aoBinaryReader.ReadDouble()
                Else

                    ' The byte count is widened to Long before multiplying, so for example
                    ' 600,000,000 elements times 8 is rejected by EnsureAvailable instead of
                    ' wrapping negative; once it passes, the Integer product below fits.
                    EnsureAvailable(aoBinaryReader, CLng(aiArrayLength) * 8)
                    Dim loDoubleArrayData As Byte() = aoBinaryReader.ReadBytes(aiArrayLength * 8)
                    Dim loDoubleArray(aiArrayLength - 1) As Double

                    ' BlockCopy reinterprets the raw bytes as Doubles in the machine's byte order,
                    ' so 3 elements means 24 bytes filling a 3-element array.
                    System.Buffer.BlockCopy(loDoubleArrayData, 0, loDoubleArray, 0, loDoubleArrayData.Length)

                    loDoubleArrayData = Nothing

                    CType(aoProperty, TGDoubleArray).SetValues(loDoubleArray)

                End If


            Case eDataType.DTInt32
                CType(aoProperty, TGInt32).SetValue(aoBinaryReader.ReadInt32)

            Case eDataType.DTInt32Array
                If (aiArrayLength = 0) OrElse (aiArrayLength = -1) Then
                    aoBinaryReader.ReadInt32()
                Else

                    EnsureAvailable(aoBinaryReader, CLng(aiArrayLength) * 4)
                    Dim loByteArray As Byte() = aoBinaryReader.ReadBytes(aiArrayLength * 4)
                    Dim loInt32Array(aiArrayLength - 1) As Integer

                    System.Buffer.BlockCopy(loByteArray, 0, loInt32Array, 0, aiArrayLength * 4)
                    CType(aoProperty, TGInt32Array).SetValues(loInt32Array)

                End If

            Case eDataType.DTSingle
                CType(aoProperty, TGSingle).SetValue(aoBinaryReader.ReadSingle)

            Case eDataType.DTSingleArray
                If (aiArrayLength = 0) OrElse (aiArrayLength = -1) Then
                    aoBinaryReader.ReadSingle()
                Else

                    EnsureAvailable(aoBinaryReader, CLng(aiArrayLength) * 4)
                    Dim loSingleBytes As Byte() = aoBinaryReader.ReadBytes(aiArrayLength * 4)
                    Dim loFloatData(aiArrayLength - 1) As Single

                    System.Buffer.BlockCopy(loSingleBytes, 0, loFloatData, 0, aiArrayLength * 4)
                    CType(aoProperty, TGSingleArray).SetValues(loFloatData)

                End If

            ' Strings are stored with an explicit byte length (aiDataLength) rather than an
            ' element count, and are decoded as ASCII.
            Case eDataType.DTString
                EnsureAvailable(aoBinaryReader, aiDataLength)
                Dim loTextBytes As Byte() = aoBinaryReader.ReadBytes(aiDataLength)
                CType(aoProperty, TGString).SetValue(Encoding.ASCII.GetString(loTextBytes))

            Case eDataType.DTStringArray

                EnsureAvailable(aoBinaryReader, aiDataLength)
                Dim loTextBytes As Byte() = aoBinaryReader.ReadBytes(aiDataLength)
                Dim lsText As String = Encoding.ASCII.GetString(loTextBytes)

                loTextBytes = Nothing

                ' A string array is one ASCII block with elements separated by tab characters; for
                ' example "A<tab>B" becomes two elements.
                CType(aoProperty, TGStringArray).SetValues(Regex.Split(lsText, ControlChars.Tab))

            Case eDataType.DTByte
            ' Byte arrays need no reinterpretation, so the bytes read are passed to the property
            ' as they are.
            Case eDataType.DTByteArray
                If (aiArrayLength = 0) OrElse (aiArrayLength = -1) Then
                    aoBinaryReader.ReadByte()
                Else
                    EnsureAvailable(aoBinaryReader, aiArrayLength)
                    Dim loDataBytes As Byte() = aoBinaryReader.ReadBytes(aiArrayLength)
                    CType(aoProperty, TGByteArray).SetValues(loDataBytes)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rejects a length that is negative or larger than Int32.MaxValue and, on seekable streams,
    ''' one longer than what remains. For example, with Length 100 and Position 90, a request for 16
    ''' bytes throws. On non-seekable streams only the range is checked.
    ''' </summary>
    Private Shared Sub EnsureAvailable(ByVal aoBinaryReader As BinaryReader, ByVal alByteCount As Long)

        Dim loStream As Stream = aoBinaryReader.BaseStream

        If alByteCount < 0 OrElse alByteCount > Integer.MaxValue OrElse
           (loStream.CanSeek AndAlso alByteCount > loStream.Length - loStream.Position) Then
            Throw New InvalidDataException("The PPF file contains an invalid data length.")
        End If

    End Sub
    ''' <summary>
    ''' Opens the file for shared reading and delegates to the stream overload; the reader closes
    ''' the stream itself and the Using block disposes it again.
    ''' </summary>
    Public Function Read(aFile As DataFile, aPath As String, aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read


        Dim liReadResult As Integer


        Using loStream = File.Open(aPath, FileMode.Open, FileAccess.Read, FileShare.Read)

            liReadResult = Read(aFile, loStream, aProcessor)

        End Using

        If liReadResult = 1 Then
            ' The file name is taken only on success, for example "run7.ppf" becomes "run7".
            aFile.Name = Path.GetFileNameWithoutExtension(aPath)
        End If

        Return liReadResult

    End Function
    ''' <summary>
    ''' Keeps the profile keys stored in the file; use the four-argument overload to generate fresh
    ''' ones.
    ''' </summary>
    Public Function Read(aFile As DataFile, aStream As Stream, aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read

        Return Read(aFile, aStream, aProcessor, False)

    End Function
    ''' <summary>
    ''' Reads the whole PPF from aStream. The BinaryReader is closed in the Finally block, which
    ''' also closes aStream. Exit Try leaves with result 0 and still runs the Finally block.
    ''' Exceptions propagate after the Finally block has set Ready back to True.
    ''' </summary>
    Public Function Read(aFile As DataFile, aStream As Stream, aProcessor As DataFileProcessor, aCreateNewProfileKeys As Boolean) As Integer

        Dim loBinaryReader As BinaryReader = Nothing
        Dim loTextData As Byte()
        Dim lsTextData As String
        Dim lePPFVersion As PpfVersion
        Dim liReadResult As Integer

        Try

            aFile.Ready = False

            loBinaryReader = New BinaryReader(aStream)

            ' The header is 20 bytes; the version text occupies bytes 4 to 7, and the remaining
            ' bytes are read here but not examined.
            loTextData = loBinaryReader.ReadBytes(20)
            lsTextData = Encoding.ASCII.GetString(loTextData, 4, 4)

            ' Ordinal comparison of the four characters: "1.05" sorts below "1.06" and is handled
            ' as Version105, while anything sorting above, such as "1.07", is refused.
            Dim liVersionCompare As Integer =
                    String.Compare(lsTextData, "1.06", StringComparison.Ordinal)

            If liVersionCompare < 0 Then

                lePPFVersion = PpfVersion.Version105

            ElseIf liVersionCompare = 0 Then

                lePPFVersion = PpfVersion.Version106

            ElseIf liVersionCompare > 0 Then
                ' This file version is unsupported so exit.
                liReadResult = 0
                Exit Try

            End If

            Dim liOffsetToMetadata As Integer
            Dim liOffsetToBinary As Integer
            Dim liNumMetadata As Integer

            ' Three Int32 values follow the header: the metadata offset, the binary offset and the
            ' number of metadata records. The records are read sequentially from the current
            ' position, not by seeking to these offsets.
            liOffsetToMetadata = loBinaryReader.ReadInt32
            liOffsetToBinary = loBinaryReader.ReadInt32
            liNumMetadata = loBinaryReader.ReadInt32

            Dim loMetadataCollection As New Dictionary(Of Integer, LORDATIX.Properties.IProperty)

            For i As Integer = 1 To liNumMetadata

                Dim loProperty As LORDATIX.Properties.IProperty = Nothing
                Dim liMetadataKey As Integer
                Dim liDataType As Integer
                Dim liArrayLength As Integer
                Dim liDataLength As Integer
                Dim liDescLength As Integer

                ' Each record is five Int32 fields followed by the ASCII description, whose length
                ' is given by the fifth field, and then the value itself.
                liMetadataKey = loBinaryReader.ReadInt32
                liDataType = loBinaryReader.ReadInt32
                liArrayLength = loBinaryReader.ReadInt32
                liDataLength = loBinaryReader.ReadInt32
                liDescLength = loBinaryReader.ReadInt32

                If liDescLength > 0 Then

                    EnsureAvailable(loBinaryReader, liDescLength)
                    ReDim loTextData(liDescLength - 1)
                    loTextData = loBinaryReader.ReadBytes(liDescLength)
                    lsTextData = Encoding.ASCII.GetString(loTextData)

                Else

                    lsTextData = ""

                End If

                ' A key already known to the file is filled in place; only unknown keys get a new
                ' property, which is held in loMetadataCollection until the end of the read.
                loProperty = aFile.GetMetadataItem(liMetadataKey)

                ' If the metadata property does not exists then CREATE IT!
                If loProperty Is Nothing Then

                    ' Only type codes 3 (Int32), 4 (Single), 5 (Double) and 8 (String) create a
                    ' property. An array length of -1 selects the scalar class; any other length
                    ' selects the array class.
                    Select Case liDataType

                        Case 3
                            If liArrayLength = -1 Then
                                loProperty = New TGInt32(liMetadataKey, lsTextData)
                            Else
                                loProperty = New TGInt32Array(liMetadataKey, lsTextData)
                            End If

                        Case 4
                            If liArrayLength = -1 Then
                                loProperty = New TGSingle(liMetadataKey, lsTextData)
                            Else
                                loProperty = New TGSingleArray(liMetadataKey, lsTextData)
                            End If


                        Case 5
                            If liArrayLength = -1 Then
                                loProperty = New TGDouble(liMetadataKey, lsTextData)
                            Else
                                loProperty = New TGDoubleArray(liMetadataKey, lsTextData)
                            End If

                        Case 8
                            If liArrayLength = -1 Then
                                loProperty = New TGString(liMetadataKey, lsTextData)
                            Else
                                loProperty = New TGStringArray(liMetadataKey, lsTextData)
                            End If

                    End Select

                    loMetadataCollection.Add(liMetadataKey, loProperty)

                End If

                ReadMetadataValue(loProperty, loBinaryReader, liDataLength, liArrayLength)

            Next

            ' We don't have any original file name--PPF was created by the Ttrac translator.
            If aFile.OriginalFileKey.Length = 0 Then
                ' With no original file key, the file's own key is used in its place.
                aFile.OriginalFileKey.SetValue(aFile.Key.GetValue)
            End If

            ' If we don't have ANY coordinate system currently defined use the generic lat long.
            If aFile.CoordinateSystem = eCoordinateSystem.None Then
                aFile.CoordinateSystem = eCoordinateSystem.WGS84
            End If

            ' The length unit comes from the LongUnit metadata item; None means the units are
            ' inconsistent, and the read stops with 0 before any profiles are created.
            Dim leUnitSys As eUnit = CType(CType(aFile.Metadata(eMetadata.LongUnit), TGInt32).GetValue, eUnit)

            ' if the value is undefined the file is not opened.
            If leUnitSys = eUnit.None Then

                liReadResult = 0 '(user skipped opening this file because of inconsistencies with the units)

                Exit Try

            End If

            ' 20170428 required for conversion of some elevation data from original ttrac files
            aFile.DistanceOffset.SetUnit(leUnitSys, False)
            ' Passing False only sets the unit label on these distance values, as with the
            ' elevation units below, so the values read from disk are not converted.
            aFile.SampleInterval.SetUnit(leUnitSys, False)

            aFile.Distance.SetUnit(leUnitSys, False)
            aFile.StartMilepost.SetUnit(leUnitSys, False)
            aFile.StopMilepost.SetUnit(leUnitSys, False)
            aFile.LoggedCoordinateDistance.SetUnit(leUnitSys, False)

            ' In May of 2006 for T85 data we no longer export profile keys, so I
            ' added this upgrade step
            If aFile.ProfileKeys.Length = 0 Then
                ' Files without stored profile keys get the key array sized to the channel count,
                ' so that GetValue(i) below stays in range.
                aFile.ProfileKeys.Resize(aFile.NumLongChannels.GetValue, False)
            End If

            ' One profile per channel is created, keyed either by a fresh GUID string or by the
            ' stored key at the same index.
            For i As Integer = 0 To aFile.NumLongChannels.GetValue - 1

                Dim lsKey As String

                If aCreateNewProfileKeys Then
                    Dim key As Guid = Guid.NewGuid
                    lsKey = key.ToString()
                Else
                    lsKey = aFile.ProfileKeys.GetValue(i)
                End If

                aFile.Profiles.Add(lsKey)

            Next

            ' Read in elevation data
            If liOffsetToMetadata > -1 Then

                Dim liNumPoints As Integer = aFile.NumPoints.GetValue
                Dim loFloatArray As Single()

                ' The whole elevation block must remain in the stream: NumPoints times 4 bytes for
                ' each profile, for example 1,000 points for 2 profiles is 8,000 bytes.
                EnsureAvailable(loBinaryReader, CLng(liNumPoints) * 4 * aFile.Profiles.Count)
                If liNumPoints < 0 Then
                    EnsureAvailable(loBinaryReader, liNumPoints)
                End If

                ReDim loFloatArray(liNumPoints - 1)

                ' Channels are stored one after another, each as NumPoints Singles, in the same
                ' order the profiles were added above.
                For Each loProfile As Profile In aFile.Profiles

                    loTextData = loBinaryReader.ReadBytes(liNumPoints * 4)

                    System.Buffer.BlockCopy(
                        loTextData, 0, loFloatArray, 0, liNumPoints * 4)

                    loProfile.Elevation.SetValues(loFloatArray)

                Next

            End If

            ' An undefined elevation unit stops the read with 0 even though the profiles and
            ' elevations have already been filled.
            Dim leElevationUnit = CType(CType(aFile.Metadata(eMetadata.ElevationUnit), TGInt32).GetValue, eUnit)
            If leElevationUnit = eUnit.None Then
                liReadResult = 0
                Exit Try
            Else
                If leElevationUnit = eUnit.USFeet Then leElevationUnit = eUnit.USFeet

                For i As Integer = 0 To aFile.Profiles.Count - 1
                    Dim loProfile As Profile = aFile.Profiles(i)
                    ' when reading values from disk we do not want to convert since we already set the correct value
                    ' and there is no need to recompute.  Unit conversion will re-compute elevation, location, and distance   
                    If leElevationUnit = eUnit.USFeet Then
                        loProfile.Elevation.SetUnit(eUnit.None, True)
                    Else
                        loProfile.Elevation.SetUnit(leElevationUnit, False)
                    End If
                    loProfile.Location.SetUnit(CType(CType(aFile.Metadata(eMetadata.SensorSpacingUnit), TGInt32).GetValue, eUnit), False)
                    Dim loSpacing = CType(aFile.Metadata(eMetadata.LongSensorSpacing), TGSingleArray)
                    ' Sensor spacing supplies each profile's location only when the spacing array
                    ' reaches index i.
                    If i < loSpacing.Length Then loProfile.Location.SetValue(loSpacing.GetValue(i))

                    ' Set the Profile Name.
                    loProfile.Name.SetValue(aFile.LongSensorNames.GetValue(i))

                    ' Set the profile type (SIS vs. lines)
                    If i < aFile.ChannelType.Length Then
                        Dim profileType = aFile.ChannelType.GetValue(i)
                        loProfile.Type.SetValue(profileType)
                    End If

                Next

            End If

            ' EventMarkerType, EventMarkerLatitude and EventMarkerLongitude are padded to the
            ' length of EventMarkerIndex, so the marker loop below can index them with the same i.
            If aFile.EventMarkerIndex.Length > aFile.EventMarkerType.Length Then
                aFile.EventMarkerType.Resize(aFile.EventMarkerIndex.Length, False)
            End If

            If aFile.EventMarkerIndex.Length > aFile.EventMarkerLatitude.Length Then
                aFile.EventMarkerLatitude.Resize(aFile.EventMarkerIndex.Length, False)
                aFile.EventMarkerLongitude.Resize(aFile.EventMarkerIndex.Length, False)
            End If

            ' Optionally convert data from single to double if needed.
            If lePPFVersion = PpfVersion.Version105 Then

                ' This runs before the event markers are built, so marker latitudes and longitudes
                ' are taken from the double-precision arrays.
                UpgradeLowPrecisionProperties(aFile)

            End If


            For i As Integer = 0 To aFile.EventMarkerIndex.Length - 1

                Dim liIndex As Integer

                liIndex = aFile.EventMarkerIndex.GetValue(i)

                ' Markers pointing outside 0 to NumPoints-1 are dropped; with 500 points, an index
                ' of 500 or -1 produces no marker.
                If (liIndex < 0) OrElse (liIndex >= aFile.NumPoints.GetValue) Then
                    ' skip invalid event markers
                Else

                    Dim leEventType As eEventType = CType(aFile.EventMarkerType.GetValue(i), eEventType)


                    Dim loEventMarker = New EventMarker

                    loEventMarker.PointIndex.SetValue(liIndex)
                    loEventMarker.Text.SetValue(aFile.EventMarkerText.GetValue(i))
                    loEventMarker.Type.SetValue(leEventType)
                    loEventMarker.Latitude.SetValue(aFile.EventMarkerLatitude.GetValue(i))
                    loEventMarker.Longitude.SetValue(aFile.EventMarkerLongitude.GetValue(i))

                    aFile.EventMarkers.Add(loEventMarker)

                End If

            Next

            ' JointHelper receives the newly created metadata before the three keys below are
            ' removed, so it can still use them.
            JointHelper.Create(aFile, loMetadataCollection)

            ' remove various joint variables because they are obsolete
            loMetadataCollection.Remove(560)
            loMetadataCollection.Remove(559)
            loMetadataCollection.Remove(561)

            ' Set Thumbnail image
            If aFile.ThumbnailImage.Length > 0 Then
                ' The stored image bytes are decoded into a Bitmap through a MemoryStream over the
                ' byte array.
                Dim loMemoryStream As New MemoryStream(aFile.ThumbnailImage.GetValues)
                aFile.Thumbnail = New System.Drawing.Bitmap(loMemoryStream)
            End If

            If aFile.RouteImage.Length > 0 Then

                Dim loStreamData As New MemoryStream(aFile.RouteImage.GetValues)

                aFile.RouteThumbnail = New System.Drawing.Bitmap(loStreamData)

            End If

            ' Metadata that was not already known to the file is attached only now, after the
            ' joint keys have been removed.
            For Each loItem In loMetadataCollection

                aFile.Metadata.Add(loItem.Value)

            Next

            ' The optional processor sees the fully loaded file, and the result becomes 1 only
            ' after it returns without an exception.
            If (aProcessor IsNot Nothing) Then
                aProcessor.ProcessFile(aFile)
            End If

            liReadResult = 1

        Finally

            If Not (loBinaryReader Is Nothing) Then
                loBinaryReader.Close()
            End If

            ' Runs on every exit path, including the early returns with 0 and any exception.
            aFile.Ready = True

        End Try

        Return liReadResult

    End Function

    ''' <summary>
    ''' PPF files writer PI values in ENGLISH units regardless of the current unit system in use by the PPF.
    ''' </summary>
    ''' <param name="aFile"></param>
    Private Shared Sub UpgradeLowPrecisionProperties(aFile As DataFile)

        ' PI
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.EventMarkerLatitude), TGSingleArray), aFile.EventMarkerLatitude)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.EventMarkerLongitude), TGSingleArray), aFile.EventMarkerLongitude)

        ' Joints
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.LoggedCoordinateDistance), TGSingleArray), aFile.LoggedCoordinateDistance)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.LoggedCoordinateX), TGSingleArray), aFile.LoggedCoordinateX)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.LoggedCoordinateY), TGSingleArray), aFile.LoggedCoordinateY)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.RouteCoordinateX), TGSingleArray), aFile.RouteCoordinateX)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.RouteCoordinateY), TGSingleArray), aFile.RouteCoordinateY)

        ' Read Lat-Long values for the start and stop for a few profile cases.
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.StartLatitude), TGSingle), aFile.StartLatitude)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.StartLongitude), TGSingle), aFile.StartLongitude)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.StopLatitude), TGSingle), aFile.StopLatitude)
        UpgradeLowPrecisionProperty(CType(aFile.GetMetadataItem(eMetadata.StopLongitude), TGSingle), aFile.StopLongitude)

    End Sub
    ''' <summary>
    ''' Widens every Single into a new Double array, for example 0.1F becomes about
    ''' 0.100000001490116, and then empties the source so the value exists only in the target. A
    ''' source that is Nothing gives a length of 0 through CInt, so the call then does nothing.
    ''' </summary>
    Private Shared Sub UpgradeLowPrecisionProperty(aSource As TGSingleArray, aTarget As TGDoubleArray)

        Dim liLength As Integer = CInt(aSource?.Length)

        If liLength > 0 Then

            Dim lfSingleValues = aSource.GetValues()
            Dim lfDoubleValues = New Double(lfSingleValues.Length - 1) {}


            For li = 0 To lfSingleValues.Length - 1
                lfDoubleValues(li) = lfSingleValues(li)
            Next

            aSource.Resize(0, False)
            aTarget.SetValues(lfDoubleValues)

        End If

    End Sub
    ''' <summary>
    ''' Copies the scalar into the double property and marks the single-precision source as NaN.
    ''' </summary>
    Private Shared Sub UpgradeLowPrecisionProperty(aSource As TGSingle, aTarget As TGDouble)

        aTarget.SetValue(aSource.GetValue())
        aSource.SetValue(Single.NaN)

    End Sub

End Class

Imports System.IO
Imports System.Text
Imports LORDATIX.Profiles
Imports LORDATIX.Properties

Public NotInheritable Class PPFWriter
  Implements IFileWriter

  ''' <summary>
  ''' New writers produce version 1.06. Version 1.05 leaves out double and double-array metadata.
  ''' </summary>
  Public Sub New()
    Me.Version = PpfVersion.Version106
  End Sub

  Public Property Version As PpfVersion

  ''' <summary>
  ''' Header size in bytes is 4 + 4 + 8 + 4 + 4 + 4 = 28, and the metadata starts right after it.
  ''' </summary>
  Private Const MetadataOffset As Integer = 28
  ''' <summary>
  ''' Byte position of the longitudinal offset word. On a seekable target it is patched once the
  ''' elevations are written.
  ''' </summary>
  Private Const LongitudinalOffsetPosition As Integer = 20

  ''' <summary>
  ''' Write a <see cref="DataFile"/> to disk as a PPF file
  ''' </summary>
  Public Function Write(ByVal aSource As DataFile, ByVal aTarget As String) As Integer Implements IFileWriter.Write
    Dim result As Integer = 0
    ' Any failure to open or write, such as a locked file, is swallowed and reported as 0; 1 means
    ' the whole file was written. FileMode.Create truncates an existing file.
    Try
      Using ofsout As FileStream = File.Open(aTarget, FileMode.Create, FileAccess.Write, FileShare.Read)
        result = Me.Write(aSource, ofsout)
      End Using
    Catch
      ' file in use?
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Writes the file to a specified <see cref="Stream">stream</see>
  ''' </summary>
  Public Function Write(ByVal aSource As DataFile, ByVal aTarget As Stream) As Integer Implements IFileWriter.Write
    Dim result As Integer = 0
    Dim loWriter As System.IO.BinaryWriter = Nothing
    Dim memoryStreamUsed As Boolean
    Try
      ' make sure file's meta is in synch
      aSource.UpdateMetadata()

      ' The writer is only flushed, never disposed, because disposing a BinaryWriter would close
      ' the caller's stream.
      loWriter = New System.IO.BinaryWriter(aTarget)
      ' Header: "SPPF" (4 bytes), version text (4), "TGPRW506" (8), metadata offset (4),
      ' longitudinal offset at byte 20 (4), a -1 word (4).
      Dim bytes() As Byte = Encoding.ASCII.GetBytes("SPPF")
      loWriter.Write(bytes)


      If (Version = PpfVersion.Version105) Then
        bytes = Encoding.ASCII.GetBytes("1.05")
      ElseIf (Version = PpfVersion.Version106) Then
        bytes = Encoding.ASCII.GetBytes("1.06")
      End If
      loWriter.Write(bytes)

      bytes = Encoding.ASCII.GetBytes("TGPRW506")
      loWriter.Write(bytes)
      loWriter.Write(MetadataOffset)

      If loWriter.BaseStream.CanSeek Then
        ' Skip the longitudinal offset slot (bytes 20-23); it is patched at the end, once the
        ' elevation start is known.
        loWriter.Seek(4, SeekOrigin.Current)
        loWriter.Write(-1) ' temporaty longitudinal offset data
        WriteAllMetadata(aSource, loWriter)
      Else
        'Write metadata to memory stream to get/set the longitudinal offset
        Using metadataStream As MemoryStream = New MemoryStream(1000000)
          ' leaveOpen True keeps metadataStream usable after localWriter is disposed, so it can
          ' still be copied out below.
          Using localWriter As System.IO.BinaryWriter = New System.IO.BinaryWriter(metadataStream, Encoding.UTF8, True)
            WriteAllMetadata(aSource, localWriter)
          End Using

          ' longitudinal data starts right after the metadata
          Dim longitudinalOffset As Integer = CInt(MetadataOffset + metadataStream.Length)
          loWriter.Write(longitudinalOffset)
          loWriter.Write(-1)

          metadataStream.Position = 0
          metadataStream.CopyTo(loWriter.BaseStream)

          ' Tells the end of the method that the offset is already in place, so no seek back is
          ' needed.
          memoryStreamUsed = True
        End Using

      End If

      ' set longitudinal start location
      Dim controlPosition As Long
      ' With no profiles, the seekable path patches -1 as the offset.
      If aSource.Profiles.Count() = 0 Then
        controlPosition = -1
      Else
        controlPosition = loWriter.BaseStream.Position

        ' Every profile is written as exactly NumPoints singles of 4 bytes each, so 1000 points
        ' give 4000 bytes per profile. Both buffers are reused across profiles.
        Dim numPoints As Integer = aSource.NumPoints.GetValue
        Dim singleElevations(numPoints - 1) As Single
        Dim byteElevations(numPoints * 4 - 1) As Byte
        For Each prof As Profile In aSource.Profiles
          prof.Elevation.CopyTo(singleElevations, 0)
          Buffer.BlockCopy(singleElevations, 0, byteElevations, 0, aSource.NumPoints.GetValue * 4)
          loWriter.Write(byteElevations)
        Next

      End If

      ' "@@@" follows the last elevation block.
      bytes = Encoding.ASCII.GetBytes("@@@")
      loWriter.Write(bytes)

      ' if we didn't use a memory stream, then update the longitudinal offset
      If Not (memoryStreamUsed) Then
        ' Seeking to absolute position 20 assumes the header was written starting at stream
        ' position 0.
        loWriter.Seek(LongitudinalOffsetPosition, SeekOrigin.Begin)
        loWriter.Write(CInt(controlPosition))
      End If

      result = 1

    Catch ex As Exception
      ' Any exception returns 0, and the target may then hold a partial file.
      result = 0
    Finally
      If Not (loWriter Is Nothing) Then
        loWriter.Flush()
      End If
    End Try
    Return result
  End Function

  Private Sub WriteAllMetadata(ByVal aFile As DataFile, ByVal aWriter As System.IO.BinaryWriter)
    ' The count written first must equal the number of entries that follow. Three are added for
    ' joint entries, so this has to stay in step with PpfWriterHelpers.WriteJoints.
    Dim mdcount As Integer = 0
    For Each item As IProperty In aFile.Metadata
      If Me.WritesEntry(item) Then
        mdcount += 1
      End If
    Next
    'Create joint metadata
    If aFile.Profiles.Any(Function(item) item.Joints.Count > 0) Then
      mdcount += 3
    End If

    aWriter.Write(mdcount)
    For Each item As IProperty In aFile.Metadata
      Me.WriteProperty(aWriter, item)
    Next

    'Do Joint metadata writing
    PpfWriterHelpers.WriteJoints(aWriter, aFile.Profiles)

  End Sub

  ''' <summary>
  ''' True when <see cref="WriteProperty"/> writes an entry for the property with the current version.
  ''' </summary>
  Private Function WritesEntry(ByVal aProperty As IProperty) As Boolean
    Select Case aProperty.DataType
      Case eDataType.DTInheritedByte, eDataType.DTByte, eDataType.DTByteArray,
           eDataType.DTInt32, eDataType.DTInheritedInt32, eDataType.DTInt32Array,
           eDataType.DTSingle, eDataType.DTSingleArray,
           eDataType.DTString, eDataType.DTStringArray
        Return True
      Case eDataType.DTDouble, eDataType.DTDoubleArray
        Return Me.Version <> PpfVersion.Version105
      Case Else
        Return False
    End Select
  End Function

  ''' <summary>
  ''' Type code 5 with DL -1 marks a scalar, and the fourth field is the verification value 1.
  ''' </summary>
  Private Shared Sub WriteProperty(ByVal aWriter As BinaryWriter, ByVal aProperty As TGDouble)
    PpfWriterHelpers.WriteMetadataInfo(aWriter, aProperty.ID, 5, -1, 1, aProperty.Name)
    aWriter.Write(aProperty.GetValue)
  End Sub

  Private Shared Sub WriteProperty(ByVal aWriter As BinaryWriter, ByVal aProperty As TGDoubleArray)
    PpfWriterHelpers.WriteMetadataInfo(aWriter, aProperty.ID, 5, aProperty.Length, 1, aProperty.Name)
    ' An empty array still writes one 0.0 as its value, while DL stays 0.
    If aProperty.Length = 0 Then
      aWriter.Write(0.0)
    Else
      aProperty.CopyTo(aWriter.BaseStream)
    End If
  End Sub

  ''' <summary>
  ''' Each record holds the ID, the type code, and DL (-1 for a scalar, the element count for an
  ''' array). Next comes a fourth Int32 (1, or the text length for strings), then the name length
  ''' and ASCII name only for IDs above 1023 (otherwise 0), then the value. Types not listed here
  ''' write nothing.
  ''' </summary>
  Private Sub WriteProperty(ByVal aoBinaryWriter As BinaryWriter, ByVal aoProperty As LORDATIX.Properties.IProperty)

    Dim lbyText() As Byte
    Dim liDataLength As Integer
    Dim lsData As String

    Select Case aoProperty.DataType

      Case eDataType.DTInheritedByte, eDataType.DTByte

        Dim oByte As LORDATIX.Properties.TGByte = CType(aoProperty, LORDATIX.Properties.TGByte)

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(17)              ' write data type
        aoBinaryWriter.Write(-1)              ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            ' Name.Length is written as the byte count. ASCII encodes one byte per character, with
            ' non-ASCII characters becoming '?', so the two match.
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        aoBinaryWriter.Write(oByte.GetValue())  ' write the data value

      Case eDataType.DTByteArray

        Dim oByteArray As LORDATIX.Properties.TGByteArray = CType(aoProperty, LORDATIX.Properties.TGByteArray)

        liDataLength = oByteArray.Length

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(17)              ' write data type
        aoBinaryWriter.Write(liDataLength)    ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        If liDataLength > 0 Then
          aoBinaryWriter.Write(oByteArray.GetValues())  ' write the data values
        Else
          ' Empty arrays still write one zero element even though DL is 0.
          aoBinaryWriter.Write(CType(0, Byte))
        End If

      Case eDataType.DTDouble
        ' these are not allowed for PPF_105 files
        If Me.Version = PpfVersion.Version105 Then
          Exit Sub
        End If
        ' The cast selects the TGDouble overload; without it the call would resolve back to this
        ' method.
        WriteProperty(aoBinaryWriter, CType(aoProperty, TGDouble))


      Case eDataType.DTDoubleArray
        ' these are not allowed for PPF_105 files
        If Me.Version = PpfVersion.Version105 Then
          Exit Sub
        End If
        WriteProperty(aoBinaryWriter, CType(aoProperty, TGDoubleArray))

      Case eDataType.DTInt32, eDataType.DTInheritedInt32

        Dim oInt32 As LORDATIX.Properties.TGInt32 = CType(aoProperty, LORDATIX.Properties.TGInt32)

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(3)               ' write data type
        aoBinaryWriter.Write(-1)              ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        aoBinaryWriter.Write(oInt32.GetValue())  ' write the data value

      Case eDataType.DTInt32Array

        Dim oInt32Array As LORDATIX.Properties.TGInt32Array = CType(aoProperty, LORDATIX.Properties.TGInt32Array)

        liDataLength = oInt32Array.Length

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(3)               ' write data type
        aoBinaryWriter.Write(liDataLength)    ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        If liDataLength > 0 Then
          oInt32Array.CopyTo(aoBinaryWriter.BaseStream)
        Else
          aoBinaryWriter.Write(0)
        End If

      Case eDataType.DTSingle

        Dim oSingle As LORDATIX.Properties.TGSingle = CType(aoProperty, LORDATIX.Properties.TGSingle)

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(4)               ' write data type
        aoBinaryWriter.Write(-1)              ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        aoBinaryWriter.Write(oSingle.GetValue())  ' write the data value

      Case eDataType.DTSingleArray

        Dim oSingleArray As LORDATIX.Properties.TGSingleArray = CType(aoProperty, LORDATIX.Properties.TGSingleArray)

        liDataLength = oSingleArray.Length

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(4)               ' write data type
        aoBinaryWriter.Write(liDataLength)    ' write the DL
        aoBinaryWriter.Write(1)               ' verification value

        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        If liDataLength > 0 Then
          oSingleArray.CopyTo(aoBinaryWriter.BaseStream)
        Else
          aoBinaryWriter.Write(CType(0, Single))
        End If

      Case eDataType.DTString

        Dim oString As LORDATIX.Properties.TGString = CType(aoProperty, LORDATIX.Properties.TGString)

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(8)               ' write data type
        aoBinaryWriter.Write(-1)              ' write the DL
        ' For strings, the fourth field holds the text length instead of the verification value 1.
        aoBinaryWriter.Write(oString.GetValue.Length)   ' write the data length
        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        lbyText = Encoding.ASCII.GetBytes(oString.GetValue())
        aoBinaryWriter.Write(lbyText)  ' write the data value

      Case eDataType.DTStringArray

        Dim oStringArray As LORDATIX.Properties.TGStringArray = CType(aoProperty, LORDATIX.Properties.TGStringArray)

        liDataLength = oStringArray.Length

        aoBinaryWriter.Write(aoProperty.ID)   ' write the ID
        aoBinaryWriter.Write(8)               ' write data type
        aoBinaryWriter.Write(liDataLength)    ' write the DL

        If liDataLength > 0 Then
          ' Elements are joined with tabs, so an element containing a tab would read back as two.
          lsData = String.Join(ControlChars.Tab, oStringArray.GetValues)
        Else
          ' An empty array is written as a single space with length 1, so the value is never
          ' empty.
          lsData = " "
        End If

        aoBinaryWriter.Write(lsData.Length)   ' zdata length
        If aoProperty.ID > 1023 Then
          aoBinaryWriter.Write(aoProperty.Name.Length)   ' write the name length
          If aoProperty.Name.Length > 0 Then
            lbyText = Encoding.ASCII.GetBytes(aoProperty.Name)
            aoBinaryWriter.Write(lbyText)   ' write the name
          End If
        Else
          aoBinaryWriter.Write(0)
        End If

        lbyText = Encoding.ASCII.GetBytes(lsData)
        aoBinaryWriter.Write(lbyText)  ' write the data value

        ' **********************************************************************************
        ' the following properties are ignored:
        ' ppUnknown,
        ' ppVoidPtr,
        ' ppFilePtr,
        ' ppUnknownArray,
        ' ppVoidPtrArray,
        ' ppFilePtrArray
        ' **********************************************************************************

    End Select
  End Sub

End Class

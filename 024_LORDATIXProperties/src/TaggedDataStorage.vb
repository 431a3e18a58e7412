' Converts property values to and from a tagged binary layout using BinaryReader and BinaryWriter.
' Write emits, for each property, an ASCII marker, a header from WriteHeader (ID, type code, UTF-8
' name, unit ID) and a length-prefixed payload from WriteData. ReadSerialBlock and
' ReadSerialBlock2 read that header back, add the property to a PropertyCollection if its ID is
' new, and pass the rest to ReadSerialData, whose first Int32 is the header's unit field.
' ReadParallelData instead reads bare scalar values in the shape WriteData produces when
' abIsSerial is False. Each length that sizes a read passes through CheckedLength, and the readers
' clear a property's Ready flag while filling it.
Imports System.IO

Namespace Global.LORDATIX.Properties
   ''' <summary>
   ''' Has only shared members; the private constructor keeps it from being instantiated.
   ''' </summary>
   Public NotInheritable Class TaggedDataStorage
      ''' <summary>
      ''' Type codes stored in the header. TranslateDataTypeToTDS casts eDataType values straight
      ''' into this enum, so apart from the inherited kinds the stored code is the numeric eDataType
      ''' value.
      ''' </summary>
      Public Enum eTDSDataType
         TDSByte = 1
         TDSByteArray = 2
         TDSInt32 = 3
         TDSInt32Array = 4
         TDSSingle = 5
         TDSSingleArray = 6
         TDSDouble = 7
         TDSDoubleArray = 8
         TDSString = 9
         TDSStringArray = 10
         TDSDateTime = 11
         TDSDateTimeArray = 12
         TDSBoolean = 13
         TDSBooleanArray = 14
      End Enum

      ''' <summary>
      ''' Booleans are stored as one byte, 1 for True and 2 for False. When reading, any other byte
      ''' leaves the property's current value unchanged.
      ''' </summary>
      Private Const ciTrue As Byte = 1
      Private Const ciFalse As Byte = 2
      ''' <summary>
      ''' Shared encoders: ASCII is used for the Write marker and for string arrays, UTF-8 for names
      ''' and single strings.
      ''' </summary>
      Private Shared moASCIIEncoder As New System.Text.ASCIIEncoding
      Private Shared moUTF8Encoder As New System.Text.UTF8Encoding
      Private Sub New()
      End Sub
      ''' <summary>
      ''' Checks a byte count read from the stream before it is used. A negative count always
      ''' throws. On a seekable stream, a count larger than the bytes left also throws: with Length
      ''' 100 and Position 90, a count of 20 fails because only 10 remain. A non-seekable stream
      ''' gets only the sign check.
      ''' </summary>
      Private Shared Function CheckedLength(aoReader As BinaryReader, ByVal aiCount As Integer) As Integer
         Dim loStream As Stream = aoReader.BaseStream
         If aiCount < 0 OrElse (loStream.CanSeek AndAlso aiCount > loStream.Length - loStream.Position) Then
            Throw New InvalidDataException("Block length out of range.")
         End If
         Return aiCount
      End Function
      ''' <summary>
      ''' Pairs the check with BinaryReader.ReadBytes, so a bad length raises InvalidDataException
      ''' before any buffer is allocated.
      ''' </summary>
      Private Shared Function ReadCheckedBytes(aoReader As BinaryReader, ByVal aiCount As Integer) As Byte()
         Return aoReader.ReadBytes(CheckedLength(aoReader, aiCount))
      End Function
      ''' <summary>
      ''' Reads one unprefixed value into aoProperty, choosing the layout from the property's own
      ''' DataType. Only Boolean, DateTime, Double, Int32, Single and String are handled; for any
      ''' other type nothing is consumed. Strings alone carry an Int32 byte count, matching
      ''' WriteData, which writes that count even when abIsSerial is False.
      ''' </summary>
      Public Shared Sub ReadParallelData(aoReader As BinaryReader, ByVal aoProperty As IProperty)
         aoProperty.Ready = False
         Select Case aoProperty.DataType
            Case eDataType.DTBoolean
               Dim loBooleanValue As Byte
               Dim loProperty As TGBoolean = DirectCast(aoProperty, TGBoolean)
               ' A stored byte other than ciTrue or ciFalse consumes the byte but sets nothing.
               loBooleanValue = aoReader.ReadByte
               If loBooleanValue = ciTrue Then
                  loProperty.SetValue(True)
               ElseIf loBooleanValue = ciFalse Then
                  loProperty.SetValue(False)
               End If
            Case eDataType.DTDateTime
               Dim loProperty As TGDateTime = DirectCast(aoProperty, TGDateTime)
               ' DateTimes are stored as Int64 ticks, the form WriteData writes with Ticks.
               loProperty.SetValue(New DateTime(aoReader.ReadInt64))
            Case eDataType.DTDouble
               Dim loProperty As TGDouble = DirectCast(aoProperty, TGDouble)
               loProperty.SetValue(aoReader.ReadDouble)
            Case eDataType.DTInt32
               Dim loProperty As TGInt32 = DirectCast(aoProperty, TGInt32)
               loProperty.SetValue(aoReader.ReadInt32)
            Case eDataType.DTSingle
               Dim loProperty As TGSingle = DirectCast(aoProperty, TGSingle)
               loProperty.SetValue(aoReader.ReadSingle)
            Case eDataType.DTString
               Dim loProperty As TGString = DirectCast(aoProperty, TGString)
               Dim liCount As Integer = aoReader.ReadInt32
               ' The Integer is tested as a Boolean, so any nonzero count takes this branch. A
               ' negative count therefore throws in CheckedLength. Zero reads nothing and leaves
               ' the previous string in place.
               If liCount Then
                  Dim loBuffer As Byte() = ReadCheckedBytes(aoReader, liCount)
                  loProperty.SetValue(moUTF8Encoder.GetString(loBuffer))
               End If
         End Select
         ' This line is reached only if no read threw, so a failed read leaves Ready False.
         aoProperty.Ready = True
      End Sub
      ''' <summary>
      ''' Reads one block header: ID, type code, UTF-8 name length and name bytes. The reader must
      ''' already be past the four-byte marker that Write puts in front of each header, because
      ''' reading starts at the ID.
      ''' </summary>
      Public Shared Sub ReadSerialBlock(aoProperties As PropertyCollection, aoReader As BinaryReader)
         Dim liID As Integer
         Dim leDataType As eTDSDataType
         Dim lsName As String = Nothing
         Dim liLength As Integer

         lsName = ""
         liID = aoReader.ReadInt32
         ' Any Int32 is accepted here. A code not listed below adds no property.
         leDataType = CType(aoReader.ReadInt32, eTDSDataType)
         liLength = aoReader.ReadInt32

         ' A zero length keeps the empty name. A negative length is nonzero, so it reaches
         ' CheckedLength and throws.
         If liLength Then
            Dim loBuffer As Byte() = ReadCheckedBytes(aoReader, liLength)
            lsName = moUTF8Encoder.GetString(loBuffer, 0, liLength)
         End If

         ' An existing property keeps its own type. The block's type code is used only when a new
         ' property is created.
         If Not aoProperties.Contains(liID) Then
            Select Case leDataType
               Case eTDSDataType.TDSBoolean
                  aoProperties.Add(liID, lsName, eDataType.DTBoolean)
               Case eTDSDataType.TDSDateTime
                  aoProperties.Add(liID, lsName, eDataType.DTDateTime)
               Case eTDSDataType.TDSDateTimeArray
                  aoProperties.Add(liID, lsName, eDataType.DTDateTimeArray)
               Case eTDSDataType.TDSByte
                  aoProperties.Add(liID, lsName, eDataType.DTByte)
               Case eTDSDataType.TDSDouble
                  aoProperties.Add(liID, lsName, eDataType.DTDouble)
               Case eTDSDataType.TDSInt32
                  aoProperties.Add(liID, lsName, eDataType.DTInt32)
               Case eTDSDataType.TDSSingle
                  aoProperties.Add(liID, lsName, eDataType.DTSingle)
               Case eTDSDataType.TDSString
                  aoProperties.Add(liID, lsName, eDataType.DTString)
               Case eTDSDataType.TDSByteArray
                  aoProperties.Add(liID, lsName, eDataType.DTByteArray)
               Case eTDSDataType.TDSDoubleArray
                  aoProperties.Add(liID, lsName, eDataType.DTDoubleArray)
               Case eTDSDataType.TDSInt32Array
                  aoProperties.Add(liID, lsName, eDataType.DTInt32Array)
               Case eTDSDataType.TDSSingleArray
                  aoProperties.Add(liID, lsName, eDataType.DTSingleArray)
               Case eTDSDataType.TDSStringArray
                  aoProperties.Add(liID, lsName, eDataType.DTStringArray)
            End Select
         End If
         ' ReadSerialData chooses the layout from the collection's property, not from leDataType.
         ' It next reads the unit field that follows the name in the header.
         ReadSerialData(aoReader, aoProperties.Item(liID))
      End Sub
      ''' <summary>
      ''' Same header handling as ReadSerialBlock, plus one type conversion for stored data that no
      ''' longer matches the property's type.
      ''' </summary>
      Public Shared Sub ReadSerialBlock2(aoProperties As PropertyCollection, aoReader As BinaryReader)
         Dim liID As Integer
         Dim leDataType As eTDSDataType
         Dim lsName As String = Nothing
         Dim liLength As Integer

         lsName = ""
         liID = aoReader.ReadInt32
         leDataType = CType(aoReader.ReadInt32, eTDSDataType)
         liLength = aoReader.ReadInt32

         If liLength Then
            Dim loBuffer As Byte() = ReadCheckedBytes(aoReader, liLength)
            lsName = moUTF8Encoder.GetString(loBuffer, 0, liLength)
         End If

         If Not aoProperties.Contains(liID) Then
            Select Case leDataType
               Case eTDSDataType.TDSBoolean
                  aoProperties.Add(liID, lsName, eDataType.DTBoolean)
               Case eTDSDataType.TDSDateTime
                  aoProperties.Add(liID, lsName, eDataType.DTDateTime)
               Case eTDSDataType.TDSDateTimeArray
                  aoProperties.Add(liID, lsName, eDataType.DTDateTimeArray)
               Case eTDSDataType.TDSByte
                  aoProperties.Add(liID, lsName, eDataType.DTByte)
               Case eTDSDataType.TDSDouble
                  aoProperties.Add(liID, lsName, eDataType.DTDouble)
               Case eTDSDataType.TDSInt32
                  aoProperties.Add(liID, lsName, eDataType.DTInt32)
               Case eTDSDataType.TDSSingle
                  aoProperties.Add(liID, lsName, eDataType.DTSingle)
               Case eTDSDataType.TDSString
                  aoProperties.Add(liID, lsName, eDataType.DTString)
               Case eTDSDataType.TDSByteArray
                  aoProperties.Add(liID, lsName, eDataType.DTByteArray)
               Case eTDSDataType.TDSDoubleArray
                  aoProperties.Add(liID, lsName, eDataType.DTDoubleArray)
               Case eTDSDataType.TDSInt32Array
                  aoProperties.Add(liID, lsName, eDataType.DTInt32Array)
               Case eTDSDataType.TDSSingleArray
                  aoProperties.Add(liID, lsName, eDataType.DTSingleArray)
               Case eTDSDataType.TDSStringArray
                  aoProperties.Add(liID, lsName, eDataType.DTStringArray)
            End Select
         End If
         Dim loProp As IProperty = aoProperties.Item(liID)
         ' A block stored as a byte array whose property is now an Int32 array is first read into
         ' a temporary TGByteArray. The stored property is never given the byte layout directly.
         If leDataType = eTDSDataType.TDSByteArray AndAlso loProp.DataType = eDataType.DTInt32Array Then
            loProp = New TGByteArray(0)
            ReadSerialData(aoReader, loProp)
            Dim liValues() As Integer
            ' CopyTo fills liValues from the temporary bytes, and that array then replaces the
            ' values of the property held in the collection.
            CType(loProp, TGByteArray).CopyTo(liValues)
            CType(aoProperties.Item(liID), TGInt32Array).SetValues(liValues)
            liValues = Nothing
         Else
            ReadSerialData(aoReader, loProp)
         End If
      End Sub
      ''' <summary>
      ''' Reads the part of a serial block that follows the name. That is the unit Int32 written by
      ''' WriteHeader, then, for most types, the Int32 byte length WriteData writes when abIsSerial
      ''' is True, then the payload.
      ''' </summary>
      Private Shared Sub ReadSerialData(aoReader As BinaryReader, ByVal aoProperty As IProperty)
         Dim liCount As Integer
         aoProperty.Ready = False
         Select Case aoProperty.DataType
            Case eDataType.DTByte, eDataType.DTInheritedByte
               Dim loProperty As TGByte = DirectCast(aoProperty, TGByte)
               ' The first Int32 is the header's unit field, which this type discards. The second
               ' is the byte length, and the value is read only when that length is 1.
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32
               If liCount = 1 Then loProperty.SetValue(aoReader.ReadByte)
            Case eDataType.DTByteArray, eDataType.DTInheritedByteArray
               Dim loProperty As TGByteArray = DirectCast(aoProperty, TGByteArray)
               liCount = aoReader.ReadInt32
               ' The Int32 discarded here is the unit field. The payload length goes through
               ' CheckedLength, and SetValues then reads straight from the underlying stream.
               loProperty.SetValues(aoReader.BaseStream, CheckedLength(aoReader, aoReader.ReadInt32))
            Case eDataType.DTBoolean
               Dim loBooleanValue As Byte
               Dim loProperty As TGBoolean = DirectCast(aoProperty, TGBoolean)
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32
               If liCount = 1 Then
                  loBooleanValue = aoReader.ReadByte
                  If loBooleanValue = ciTrue Then
                     loProperty.SetValue(True)
                  ElseIf loBooleanValue = ciFalse Then
                     loProperty.SetValue(False)
                  End If
               End If
            Case eDataType.DTDateTime
               Dim loProperty As TGDateTime = DirectCast(aoProperty, TGDateTime)
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32
               ' The length is not checked here; eight bytes of ticks are always read.
               loProperty.SetValue(New DateTime(aoReader.ReadInt64))
            Case eDataType.DTDateTimeArray
               Const ciDateSize As Integer = 8
               Dim loProperty As TGDateTimeArray = DirectCast(aoProperty, TGDateTimeArray)
               Dim loBuffer As Byte()
               Dim loBytes(ciDateSize - 1) As Byte
               Dim loData As DateTime()
               Dim liIndex As Integer
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32  'Byte Length
               ' Converts the byte length into a count of whole dates, so 24 bytes gives 3 dates.
               liCount \= ciDateSize
               ' A negative byte length stays negative after integer division (-16 gives -2). It
               ' then reaches ReadCheckedBytes as -16 and throws.
               If liCount = 0 Then
                  ' A zero count empties the property instead of keeping its old values.
                  loProperty.Resize(0, False)
               Else
                  loBuffer = ReadCheckedBytes(aoReader, liCount * ciDateSize)
                  ReDim loData(liCount - 1)
                  For liIndex = 0 To liCount - 1
                     ' Each 8-byte slice is copied out and turned into ticks with BitConverter,
                     ' which uses the machine's byte order.
                     Buffer.BlockCopy(loBuffer, liIndex * ciDateSize, loBytes, 0, ciDateSize)
                     loData(liIndex) = New DateTime(BitConverter.ToInt64(loBytes, 0))
                  Next liIndex
                  loBuffer = Nothing
                  loProperty.SetValues(loData)
                  loData = Nothing
                  GC.Collect()
               End If
            Case eDataType.DTDouble
               Dim loProperty As TGDouble = DirectCast(aoProperty, TGDouble)
               ' For numeric types the header's unit field is applied instead of discarded.
               loProperty.SetUnit(CType(aoReader.ReadInt32, LORDATIX.Units.eUnit), False)
               liCount = aoReader.ReadInt32
               ' Any length other than 8 leaves the value unchanged and reads no payload bytes.
               If liCount = 8 Then loProperty.SetValue(aoReader.ReadDouble)
            Case eDataType.DTDoubleArray
               Dim loProperty As TGDoubleArray = DirectCast(aoProperty, TGDoubleArray)
               loProperty.SetUnit(CType(aoReader.ReadInt32, LORDATIX.Units.eUnit), False)
               loProperty.SetValues(aoReader.BaseStream, CheckedLength(aoReader, aoReader.ReadInt32))
            Case eDataType.DTInt32, eDataType.DTInheritedInt32
               Dim loProperty As TGInt32 = DirectCast(aoProperty, TGInt32)
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32
               ' As with Double, the value is read only when the stored length matches the 4-byte
               ' size.
               If liCount = 4 Then loProperty.SetValue(aoReader.ReadInt32)
            Case eDataType.DTInt32Array, eDataType.DTInheritedInt32Array
               Dim loProperty As TGInt32Array = DirectCast(aoProperty, TGInt32Array)
               loProperty.SetUnit(CType(aoReader.ReadInt32, LORDATIX.Units.eUnit), False)
               loProperty.SetValues(aoReader.BaseStream, CheckedLength(aoReader, aoReader.ReadInt32))
            Case eDataType.DTSingle
               Dim loProperty As TGSingle = DirectCast(aoProperty, TGSingle)
               loProperty.SetUnit(CType(aoReader.ReadInt32, LORDATIX.Units.eUnit), False)
               liCount = aoReader.ReadInt32
               If liCount = 4 Then loProperty.SetValue(aoReader.ReadSingle)
            Case eDataType.DTSingleArray
               Dim loProperty As TGSingleArray = DirectCast(aoProperty, TGSingleArray)
               loProperty.SetUnit(CType(aoReader.ReadInt32, LORDATIX.Units.eUnit), False)
               loProperty.SetValues(aoReader.BaseStream, CheckedLength(aoReader, aoReader.ReadInt32))
            Case eDataType.DTString
               Dim loProperty As TGString = DirectCast(aoProperty, TGString)
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32
               ' As in ReadParallelData, zero keeps the previous string and a negative count
               ' throws.
               If liCount Then
                  Dim loBuffer As Byte() = ReadCheckedBytes(aoReader, liCount)
                  loProperty.SetValue(moUTF8Encoder.GetString(loBuffer, 0, liCount))
               End If
            Case eDataType.DTStringArray
               Dim loProperty As TGStringArray = DirectCast(aoProperty, TGStringArray)
               Dim loBuffer As Byte()
               Dim lsString As String
               Dim loStrings() As String
               liCount = aoReader.ReadInt32
               liCount = aoReader.ReadInt32  'Byte Length
               If liCount = 0 Then
                  loProperty.Resize(0, False)
               Else
                  loBuffer = ReadCheckedBytes(aoReader, liCount)
                  ' Elements are stored as one ASCII text joined with tabs. A value containing a
                  ' tab therefore comes back as several elements, and characters outside ASCII do
                  ' not survive the round trip.
                  lsString = moASCIIEncoder.GetString(loBuffer, 0, liCount)
                  loBuffer = Nothing
                  loStrings = lsString.Split(vbTab)
                  loProperty.SetValues(loStrings)
                  loStrings = Nothing
                  GC.Collect()
               End If
         End Select
         aoProperty.Ready = True
      End Sub
      ''' <summary>
      ''' Writes every property in serial form, each preceded by the ASCII marker "DATS".
      ''' ReadSerialBlock expects that marker to be consumed before it is called.
      ''' </summary>
      Public Shared Sub Write(ByVal aoProperties As IEnumerable(Of IProperty), aoWriter As BinaryWriter)
         For Each loProp As IProperty In aoProperties
            aoWriter.Write(moASCIIEncoder.GetBytes("DATS"))
            WriteHeader(aoWriter, loProp, True)
            WriteData(aoWriter, loProp, True)
         Next loProp
      End Sub
      ''' <summary>
      ''' Writes only the value part. When abIsSerial is True, most types get an Int32 byte-length
      ''' prefix first, which ReadSerialData reads as the second Int32. Int32Array, SingleArray and
      ''' String write their length whatever abIsSerial is.
      ''' </summary>
      Public Shared Sub WriteData(aoBinaryWriter As BinaryWriter, ByVal aoProperty As IProperty, ByVal abIsSerial As Boolean)
         Dim loBytes As Byte()
         Select Case aoProperty.DataType
            Case eDataType.DTByte, eDataType.DTInheritedByte
               Dim loProperty As TGByte = DirectCast(aoProperty, TGByte)
               ' The literals 1, 4 and 8 are Integers, so each length prefix takes four bytes.
               If abIsSerial Then aoBinaryWriter.Write(1)
               aoBinaryWriter.Write(loProperty.GetValue)
            Case eDataType.DTByteArray, eDataType.DTInheritedByteArray
               Dim loProperty As TGByteArray = DirectCast(aoProperty, TGByteArray)
               ' The prefix is the element count, which for bytes equals the byte length that
               ' ReadSerialData passes to SetValues.
               If abIsSerial Then aoBinaryWriter.Write(loProperty.Length)
               loProperty.CopyTo(aoBinaryWriter.BaseStream)
            Case eDataType.DTBoolean
               Dim loProperty As TGBoolean = DirectCast(aoProperty, TGBoolean)
               If abIsSerial Then aoBinaryWriter.Write(1)
               If loProperty.GetValue Then
                  aoBinaryWriter.Write(ciTrue)
               Else
                  aoBinaryWriter.Write(ciFalse)
               End If
            Case eDataType.DTDateTime
               Dim loProperty As TGDateTime = DirectCast(aoProperty, TGDateTime)
               If abIsSerial Then aoBinaryWriter.Write(8)
               aoBinaryWriter.Write(loProperty.GetValue.Ticks)
            Case eDataType.DTDateTimeArray
               Dim loProperty As TGDateTimeArray = DirectCast(aoProperty, TGDateTimeArray)
               ' The prefix is in bytes, so three dates give 24, matching the reader's division by
               ' eight.
               If abIsSerial Then aoBinaryWriter.Write(loProperty.Length * 8)
               For liIndex As Integer = 0 To loProperty.UpperBound
                  aoBinaryWriter.Write(loProperty.GetValue(liIndex).Ticks)
               Next liIndex
            Case eDataType.DTDouble
               Dim loProperty As TGDouble = DirectCast(aoProperty, TGDouble)
               If abIsSerial Then aoBinaryWriter.Write(8)
               aoBinaryWriter.Write(loProperty.GetValue)
            Case eDataType.DTDoubleArray
               Dim loProperty As TGDoubleArray = DirectCast(aoProperty, TGDoubleArray)
               If abIsSerial Then aoBinaryWriter.Write(8 * loProperty.Length)
               loProperty.CopyTo(aoBinaryWriter.BaseStream)
            Case eDataType.DTInt32, eDataType.DTInheritedInt32
               Dim loProperty As TGInt32 = DirectCast(aoProperty, TGInt32)
               If abIsSerial Then aoBinaryWriter.Write(4)
               aoBinaryWriter.Write(loProperty.GetValue)
            Case eDataType.DTInt32Array, eDataType.DTInheritedInt32Array
               Dim loProperty As TGInt32Array = DirectCast(aoProperty, TGInt32Array)
               ' Written without checking abIsSerial. Four bytes per element gives 40 for a
               ' 10-element array.
               aoBinaryWriter.Write(4 * loProperty.Length)
               loProperty.CopyTo(aoBinaryWriter.BaseStream)
            Case eDataType.DTSingle
               Dim loProperty As TGSingle = DirectCast(aoProperty, TGSingle)
               If abIsSerial Then aoBinaryWriter.Write(4)
               aoBinaryWriter.Write(loProperty.GetValue)
            Case eDataType.DTSingleArray
               Dim loProperty As TGSingleArray = DirectCast(aoProperty, TGSingleArray)
               aoBinaryWriter.Write(4 * loProperty.Length)
               loProperty.CopyTo(aoBinaryWriter.BaseStream)
            Case eDataType.DTString
               Dim loProperty As TGString = DirectCast(aoProperty, TGString)
               ' An empty string is written as a zero count with no bytes. On reading, that leaves
               ' the target's existing value in place.
               If loProperty.Length = 0 Then
                  ReDim loBytes(-1)
               Else
                  loBytes = moUTF8Encoder.GetBytes(loProperty.GetValue)
               End If
               aoBinaryWriter.Write(loBytes.Length)
               aoBinaryWriter.Write(loBytes)
            Case eDataType.DTStringArray
               Dim loProperty As TGStringArray = DirectCast(aoProperty, TGStringArray)
               Dim lsString As String
               If loProperty.Length = 0 Then
                  ReDim loBytes(-1)
               Else
                  ' For example, ["a","b"] becomes "a", tab, "b", three ASCII bytes. A single
                  ' empty element also yields zero bytes and is read back as an empty array.
                  lsString = String.Join(vbTab, loProperty.GetValues)
                  loBytes = moASCIIEncoder.GetBytes(lsString)
                  lsString = Nothing
               End If
               If abIsSerial Then aoBinaryWriter.Write(loBytes.Length)
               aoBinaryWriter.Write(loBytes)
         End Select
         loBytes = Nothing
      End Sub
      ''' <summary>
      ''' Uses the function name as the return variable. It starts from a plain numeric cast, and
      ''' only the four inherited kinds are remapped to their base codes, so blocks read back create
      ''' ordinary property types.
      ''' </summary>
      Private Shared Function TranslateDataTypeToTDS(ByVal aiDataType As eDataType) As eTDSDataType
         TranslateDataTypeToTDS = CType(aiDataType, eTDSDataType)
         Select Case aiDataType
            Case eDataType.DTInheritedByte
               TranslateDataTypeToTDS = eTDSDataType.TDSByte
            Case eDataType.DTInheritedInt32
               TranslateDataTypeToTDS = eTDSDataType.TDSInt32
            Case eDataType.DTInheritedInt32Array
               TranslateDataTypeToTDS = eTDSDataType.TDSInt32Array
            Case eDataType.DTInheritedByteArray
               TranslateDataTypeToTDS = eTDSDataType.TDSByteArray
         End Select
      End Function
      ''' <summary>
      ''' Writes the block header. Any property reporting HasUnits must implement IPropertyNumeric,
      ''' or the cast below throws; properties without units write 0 in the unit field. In
      ''' non-serial form a fixed size Int32 follows for the scalar types listed in the Select, and
      ''' all other types write nothing more.
      ''' </summary>
      Public Shared Sub WriteHeader(aoBinaryWriter As BinaryWriter, ByVal aoProperty As IProperty, ByVal abIsSerial As Boolean)
         aoBinaryWriter.Write(aoProperty.ID)
         aoBinaryWriter.Write(CInt(TranslateDataTypeToTDS(aoProperty.DataType)))
         Dim loNameBytes As Byte() = moUTF8Encoder.GetBytes(aoProperty.Name)
         aoBinaryWriter.Write(loNameBytes.Length)
         If loNameBytes.Length > 0 Then
            aoBinaryWriter.Write(loNameBytes)
         End If
         If aoProperty.HasUnits Then
            aoBinaryWriter.Write(CInt(CType(aoProperty, IPropertyNumeric).Unit.ID))
         Else
            aoBinaryWriter.Write(0)
         End If
         ' Serial blocks get their size from the prefix WriteData writes, so this size field
         ' appears only in the non-serial layout.
         If Not abIsSerial Then
            Select Case aoProperty.DataType
               Case eDataType.DTBoolean : aoBinaryWriter.Write(4)
               Case eDataType.DTByte, eDataType.DTInheritedByte : aoBinaryWriter.Write(1)
               Case eDataType.DTDateTime : aoBinaryWriter.Write(19)
               Case eDataType.DTDouble : aoBinaryWriter.Write(8)
               Case eDataType.DTInt32, eDataType.DTInheritedInt32 : aoBinaryWriter.Write(4)
               Case eDataType.DTSingle : aoBinaryWriter.Write(4)
               Case eDataType.DTString : aoBinaryWriter.Write(0)
            End Select
         End If
      End Sub
   End Class
End Namespace

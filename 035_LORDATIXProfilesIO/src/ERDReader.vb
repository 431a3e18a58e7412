' Imports road profile channels from a text file with a keyword header, taking the samples either
' from the same text after the header or from a companion binary file. Read opens the text file
' and calls ReadHeaders, which checks the signature line and parses the count and format line.
' ReadHeaders then creates the channels and passes each keyword line to ConvertERDMetadata until
' an END line. The StorageFormat and DataFormat properties are set during header parsing and read
' by the data readers afterwards, so ReadHeaders must run before ReadTextParallel,
' ReadBinaryParallel or ReadBinarySerial. On success the file and section names are filled in, the
' optional processor runs, and the result is 1; any failed step gives 0.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text.RegularExpressions
Imports LORDATIX.Collections
Imports LORDATIX.Units

''' <summary>
''' Reads (imports) profile data from Ames Engineering Files (ERD).
''' </summary>
Public NotInheritable Class ERDReader
	Implements IFileReader

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ERDReader"/> class.
    ''' </summary>
    Public Sub New()
        ' An empty DataFormat makes a multi-channel text read split values by pattern rather than
        ' by fixed column width; ReadHeaders resets it again for each file.
        DataFormat = String.Empty
    End Sub

#End Region

#Region " Constants "

	''' <summary>
	''' Values match the fifth item of the second header line. Parallel stores channels interleaved
	''' per sample, and serial stores all points of one channel before the next. ReadHeaders rejects
	''' the 2-byte integer and serial text formats, and Read only acts on TextParallel and the two
	''' 4-byte single formats.
	''' </summary>
	Private Enum eStorageFormats
        Binary2ByteIntegerParallel = 0
        Binary4ByteSingleParallel = 1
        TextParallel = 5

        Binary2ByteIntegerSerial = 10
        Binary4ByteSingleSerial = 11
        TextSerial = 15
    End Enum

#End Region

#Region " Properties "

	''' <summary>
	''' Holds the raw text after the 8-character FORMAT keyword; GetDataWidth takes the column width
	''' from the digits just before its first '.'.
	''' </summary>
	Private Property DataFormat() As String

	Private Property StorageFormat() As eStorageFormats

#End Region

#Region " Methods "

	''' <summary>
	''' Checks for comma, then tab, then space, and returns the first one found at a position after
	''' the first character, so a delimiter at the very start does not count. Spaces are looked for
	''' in the trimmed text. Example: "1.5, 2.0" gives ','. With none found the result is the null
	''' character.
	''' </summary>
	Private Shared Function GetDelimiter(ByVal asText As String) As Char
		If asText.IndexOf(",", StringComparison.Ordinal) > 0 Then
			Return ","c
		ElseIf asText.IndexOf(ControlChars.Tab) > 0 Then
			Return ControlChars.Tab
		ElseIf asText.Trim().IndexOf(" ", StringComparison.Ordinal) > 0 Then
			Return " "c
		Else
			Return ControlChars.NullChar
		End If
	End Function

	''' <summary>
	''' The delimiter is used as a regular expression followed by "+", so a run of repeated
	''' delimiters counts as one split; "0.1   0.2" with a space delimiter gives two parts. The Char
	''' argument widens to a one-character String.
	''' </summary>
	Private Shared Function GetDelimitedText(ByVal asText As String, ByVal asDelimiter As String) As String()

		If asDelimiter.Length = 0 Then
			Return {asText}
		Else
			Return (Regex.Split(asText, asDelimiter & "+"))
		End If
	End Function

	''' <summary>
	''' Parses the one or two characters just before the first '.' as the width. Example: "F10.4"
	''' has '.' at index 3, so "10" gives width 10. With "F9.3", the two-character try "F9" fails,
	''' and the fallback "9" gives 9. No '.' at index 1 or later, or digits that fail to parse, give
	''' 0.
	''' </summary>
	Private Function GetDataWidth(ByVal aoFormat As System.Globalization.NumberFormatInfo) As Integer
		Dim liParsed, i, liWidth As Integer
		Dim ls As String

		i = DataFormat.IndexOf(".", StringComparison.Ordinal)

		If i > 0 Then
			ls = DataFormat.Substring(System.Math.Max(i - 2, 0), System.Math.Min(i, 2))
			If [Integer].TryParse(ls, Globalization.NumberStyles.Integer, aoFormat, liParsed) Then
				liWidth = liParsed
			Else
				ls = DataFormat.Substring(i - 1, 1)
				If [Integer].TryParse(ls, Globalization.NumberStyles.Integer, aoFormat, liParsed) Then
					liWidth = liParsed
				End If
			End If
		End If

		Return liWidth
	End Function

	''' <summary>
	''' Only the first 8 characters count, trimmed and upper-cased, so "  feet" gives USFeet.
	''' Unrecognized text gives None, which ConvertERDMetadata treats as a failed header line.
	''' </summary>
	Private Shared Function GetUnit(ByVal sUnitString As String) As eUnit
		Dim leUnit As eUnit

		Dim s As String
		If sUnitString.Length > 8 Then
			s = sUnitString.Substring(0, 8).Trim().ToUpperInvariant()
		Else
			s = sUnitString.Trim().ToUpperInvariant()
		End If

		Select Case s
			Case "FT", "FT.", "FEET" : leUnit = eUnit.USFeet
			Case "IN", "IN.", "INCH", "INCHES", "I" : leUnit = eUnit.Inches
			Case "SEC", "SEC." : leUnit = eUnit.Seconds
			Case "MIL", "MIL.", "MILS" : leUnit = eUnit.Mils
			Case "MM", "MM." : leUnit = eUnit.Millimeters
			Case "M", "M.", "METERS" : leUnit = eUnit.Meters
			Case "MI", "MI.", "MILES" : leUnit = eUnit.Miles
			Case "KM", "KM." : leUnit = eUnit.Kilometers
			Case Else : leUnit = eUnit.None
		End Select

		Return leUnit
	End Function

	''' <summary>
	''' Text data is read from the same reader the header left just past the END line. For the
	''' binary formats, the text file is closed first and the samples come from the file of the same
	''' name with a .bin extension. A missing .bin file makes FileStream throw rather than return 0,
	''' and parse errors in the header also propagate.
	''' </summary>
	Public Function Read(ByVal aFile As DataFile, ByVal aPath As String, ByVal aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read
		Dim lblnRead As Boolean
		Dim lblnHeader As Boolean
		Dim lsFileName As String

		Using loStream As Stream = File.Open(aPath, FileMode.Open, FileAccess.Read, FileShare.Read)

			Using loReader As New StreamReader(loStream)

				lblnHeader = ReadHeaders(aFile, loReader)
				If lblnHeader Then
					If StorageFormat = eStorageFormats.TextParallel Then
						lblnRead = ReadTextParallel(aFile, loReader)
					End If
				End If
			End Using

		End Using

		' See if the data was in text format
		If Not lblnRead AndAlso lblnHeader Then

			If StorageFormat = eStorageFormats.Binary4ByteSingleParallel Then

				' For example, "C:\data\run1.erd" becomes "C:\data\run1.bin".
				lsFileName = Path.ChangeExtension(aPath, ".bin")

				Using loStream As New FileStream(lsFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
					lblnRead = ReadBinaryParallel(aFile, loStream)
				End Using

			ElseIf StorageFormat = eStorageFormats.Binary4ByteSingleSerial Then

				lsFileName = Path.ChangeExtension(aPath, ".bin")

				Using loStream As New FileStream(lsFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
					lblnRead = ReadBinarySerial(aFile, loStream)
				End Using

			End If
		End If

		If lblnRead Then

			lsFileName = Path.GetFileName(aPath)

			' OriginalFile keeps the extension; Name and the fallback section title use the name
			' without it.
			aFile.OriginalFile.SetValue(lsFileName)

			lsFileName = Path.GetFileNameWithoutExtension(lsFileName)

			' A TITLE keyword in the header takes precedence over the file name.
			If aFile.SectionTitle.Length = 0 Then
				aFile.SectionTitle.SetValue(lsFileName)
			End If

			aFile.Name = lsFileName

			If aProcessor IsNot Nothing Then
				aProcessor.ProcessFile(aFile)
			End If

			Return 1

		Else

            Return 0

        End If

	End Function

	''' <summary>
	''' Only inline text data can be read from a stream, since there is no path from which to find a
	''' companion binary file. The file name fields are not set here. Disposing the StreamReader
	''' also closes aStream.
	''' </summary>
	Public Function Read(ByVal aFile As DataFile, ByVal aStream As Stream, ByVal aProcessor As DataFileProcessor) As Integer Implements IFileReader.Read

		Dim lblnRead As Boolean

		Using llrStreamReader As New StreamReader(aStream)
			If ReadHeaders(aFile, llrStreamReader) Then
				If StorageFormat = eStorageFormats.TextParallel Then
					lblnRead = ReadTextParallel(aFile, llrStreamReader)
				End If
			End If
		End Using

		If lblnRead Then
			If aProcessor IsNot Nothing Then
				aProcessor.ProcessFile(aFile)
			End If

            Return 1

        Else

            Return 0

        End If

	End Function

    Private Function ReadHeaders(ByVal aFile As DataFile, ByVal aReader As StreamReader) As Boolean
		Dim ls As String
        Dim lsParts As String()
		Dim lblnRead As Boolean
		Dim liNumPoints As Integer
		Dim liChannels As Integer
		Dim loFormat As System.Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.InvariantInfo

		DataFormat = String.Empty

		ls = aReader.ReadLine()
		' The null-conditional call yields Nothing on an empty input, which the If treats as
		' False, so an empty stream fails here without throwing.
		If ls?.StartsWith("ERDFILEV2.00", StringComparison.OrdinalIgnoreCase) Then
			lblnRead = True
		End If

		If lblnRead Then

			ls = aReader.ReadLine()

			If ls Is Nothing Then

				lblnRead = False

			Else

				' Comma-separated items: 0 is the channel count, 1 the point count, 4 the storage
				' format and 5 the sample interval. Too few items or non-numeric counts throw
				' instead of returning False.
				lsParts = ls.Split(","c)
				liChannels = [Integer].Parse(lsParts(0), loFormat)
				liNumPoints = [Integer].Parse(lsParts(1), loFormat)

                aFile.NumPoints.SetValue(liNumPoints)
                ' The cast does not check the value. An undefined format number passes this
                ' Select, but then matches no reader in Read, which returns 0.
                StorageFormat = CType(CInt(lsParts(4)), eStorageFormats)

                Select Case StorageFormat

					Case eStorageFormats.Binary2ByteIntegerParallel, eStorageFormats.Binary2ByteIntegerSerial, _
					 eStorageFormats.TextSerial
						lblnRead = False
				End Select

				' Zero points are allowed here; the text reader replaces the count with the rows
				' it actually reads.
				If liChannels < 1 OrElse liNumPoints < 0 Then
					lblnRead = False
				End If

			End If

		End If

		If lblnRead Then

			' A negative interval marks reverse travel and is stored as its magnitude: -0.25
			' becomes 0.25 with ProfilerDirection set to Reverse.
			aFile.SampleInterval.SetValue(Single.Parse(lsParts(5), loFormat))

			If aFile.SampleInterval.GetValue() < 0.0! Then
				aFile.ProfilerDirection = eDirectionOfTravel.Reverse
                aFile.SampleInterval.SetValue(System.Math.Abs(aFile.SampleInterval.GetValue()))
			End If

			' Both the modified and imported stamps are set to the time of import, as invariant
			' "yyyyMMdd" and "HHmmss" strings.
			aFile.DateLastModified.SetValue(DateTime.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
			aFile.TimeLastModified.SetValue(DateTime.Now.ToString("HHmmss", Globalization.CultureInfo.InvariantCulture))

			aFile.DateImported.SetValue(DateTime.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
			aFile.TimeImported.SetValue(DateTime.Now.ToString("HHmmss", Globalization.CultureInfo.InvariantCulture))

		End If

		If lblnRead Then
			' Channels must exist before the keyword lines, because OFFSET, GAIN, the name
			' keywords and UNITSNAM index into Profiles.
			aFile.CreateChannels(liChannels)
			' Lines of 8 characters or fewer have no value after the keyword and are skipped.
			' After a failed keyword line, reading continues to END, but the header still fails.
			' Reaching the end of input before END also fails the header. On exit, the reader
			' stands at the first data line.
			Do
				ls = aReader.ReadLine()
				If ls Is Nothing Then
					lblnRead = False
					Exit Do
				ElseIf ls.StartsWith("END", StringComparison.OrdinalIgnoreCase) Then
					Exit Do
				ElseIf ls.Length > 8 Then
					' A failed metadata line keeps the flag false.
					lblnRead = ConvertERDMetadata(aFile, ls, loFormat) AndAlso lblnRead
				End If
			Loop
		End If

        If lblnRead Then

            ' Default names are 1-based ("Channel 1", "Channel 2", ...) in Profiles order.
            Dim liIndex As Integer = 1

            ' Assign a default channel name if none has been provided.
            For Each loProfile As Profile In aFile.Profiles
                If loProfile.Name.GetValue().Length = 0 Then
                    loProfile.Name.SetValue(String.Format("Channel {0}", liIndex))
                End If

                ' Detection runs after default naming, and a "Channel n" name matches none of its
                ' patterns, so such channels keep an Undefined type.
                DetectChannelType(loProfile)

                liIndex += 1

            Next

        End If

        Return lblnRead

    End Function

#Region " Data Reading Methods "

	''' <summary>
	''' Estimates a row count to preallocate storage, with 20 percent added. Example: a seekable
	''' 70,000-byte stream with a line length of 14 gives CInt(84000) \ 14 = 6000. A non-seekable
	''' stream gets a fixed 50,000.
	''' </summary>
	Private Shared Function CountRows(ByVal aStream As Stream, ByVal aStreamLength As Long, ByVal aLineLength As Int32) As Integer
		If aStream Is Nothing Then
			Throw New ArgumentNullException("aStream")
		Else
			If aStreamLength = 0 Then
				' The number of rows is projected to increase by 20 percent while reading
				If aStream.CanSeek Then
					Return CInt(1.2 * aStream.Length) \ aLineLength
				Else
					Return 50000
				End If
			Else
				' The number of rows is projected to increase by 20 percent while reading
				Return CInt(1.2 * aStreamLength / aLineLength)
			End If
		End If
	End Function

	' Now look for the binary data.
	Private Shared Function ReadBinarySerial(ByVal aFile As DataFile, ByVal aStream As Stream) As Boolean
        ' Each channel in turn takes liNumPoints consecutive 4-byte singles. The first NaN stops
        ' the read: channels filled before it keep their data, but the result is False.
        Dim liNumPoints As Integer = aFile.NumPoints.GetValue()
		Dim lblnHasNaN As Boolean
		Dim llTotalBytes As Long = 4L * liNumPoints * aFile.Profiles.Count

		' Rejects a negative count or a per-channel byte size over Integer.MaxValue. For a
		' seekable stream it also rejects fewer remaining bytes than all channels need, e.g.
		' 12,000 bytes for 3 channels of 1,000 points.
		If liNumPoints < 0 OrElse 4L * liNumPoints > Integer.MaxValue OrElse _
		 (aStream.CanSeek AndAlso llTotalBytes > aStream.Length - aStream.Position) Then
			Return False
		End If

		Dim liBytes As Integer = 4 * liNumPoints

		For Each loProfile As Profile In aFile.Profiles

			' Get the data.
			Dim lafElevation((liNumPoints) - 1) As Single
            Arrays.CopyFrom(aStream, liBytes, lafElevation, 0)

            For liIndex As Integer = 0 To lafElevation.Length - 1
                If Single.IsNaN(lafElevation(liIndex)) Then
                    lblnHasNaN = True
                    Exit For
                End If
            Next

            If lblnHasNaN Then
                Exit For
            Else
                loProfile.Elevation.SetValues(lafElevation)
            End If

        Next

        Return Not lblnHasNaN

    End Function

	''' <summary>
	''' Samples are interleaved, so sample i of channel c sits at index i * channelCount + c. With
	''' two channels the order is L0 R0 L1 R1, and channel 1 takes indices 1, 3, 5 and so on. The
	''' whole block is checked for NaN before any channel is assigned, so a rejected file leaves
	''' every channel unchanged.
	''' </summary>
	Private Shared Function ReadBinaryParallel(ByVal aFile As DataFile, ByVal aStream As Stream) As Boolean
		Dim lblnHasNaN As Boolean
		Dim liNumPoints As Integer = aFile.NumPoints.GetValue()
		Dim llBytes As Long = 4L * liNumPoints * aFile.Profiles.Count

		' The guard keeps 4 times the total sample count within Integer range, which the array
		' size and the byte count passed below rely on.
		If liNumPoints < 0 OrElse llBytes > Integer.MaxValue OrElse _
		 (aStream.CanSeek AndAlso llBytes > aStream.Length - aStream.Position) Then
			Return False
		End If

        Dim lafElevation((liNumPoints * aFile.Profiles.Count) - 1) As Single
        Arrays.CopyFrom(aStream, 4 * lafElevation.Length, lafElevation, 0)

        For liIndex As Integer = 0 To lafElevation.Length - 1
            If Single.IsNaN(lafElevation(liIndex)) Then
                lblnHasNaN = True
                Exit For
            End If
        Next

        If lblnHasNaN = False Then

			Dim liChannelCount As Integer = aFile.Profiles.Count
			Dim lafNumbers((liNumPoints) - 1) As Single

			For liChannel As Int32 = 0 To aFile.Profiles.Count - 1

                Dim liRunningIndex As Int32 = liChannel
                For liNewIndex As Int32 = 0 To liNumPoints - 1
                    lafNumbers(liNewIndex) = lafElevation(liRunningIndex)
                    liRunningIndex += liChannelCount
                Next

                aFile.Profiles(liChannel).Elevation.SetValues(lafNumbers)
            Next

        End If

		Return Not lblnHasNaN

    End Function

	''' <summary>
	''' Parses the rows after the header in one of three ways. A single channel takes one value per
	''' line. Several channels with a FORMAT width use fixed-width columns. Otherwise numbers are
	''' matched by pattern. Blank lines are skipped, and a NaN value or a wrong value count stops
	''' the read with False. Values that are not numeric make Single.Parse throw.
	''' </summary>
	Private Function ReadTextParallel(ByVal aFile As DataFile, ByVal aReader As StreamReader) As Boolean

        Dim lblnHasNaN As Boolean
        Dim loData As DataStorage
        Dim liEstimatedRows As Integer
        Dim loNumberFormat As Globalization.NumberFormatInfo

        ' Assumes about 7 characters per value per row when sizing the storage.
        liEstimatedRows = CountRows(aReader.BaseStream, 0, aFile.Profiles.Count * 7)
        loData = New DataStorage(liEstimatedRows, aFile.Profiles.Count, Globalization.NumberFormatInfo.InvariantInfo)
        loNumberFormat = Globalization.NumberFormatInfo.InvariantInfo

        If aFile.Profiles.Count = 1 Then

            Dim ls As String

            Do
                ls = aReader.ReadLine()
                If ls Is Nothing Then
                    Exit Do
                ElseIf ls.Trim().Length = 0 Then
                    'skip it
                ElseIf loData.AddValue(ls) = False Then
                    lblnHasNaN = True
                    Exit Do
                End If
            Loop

        ElseIf DataFormat.Length > 0 Then

            Dim lsElevations(loData.Profiles.Count - 1) As String
            Dim liDataWidth As Integer
            Dim ls As String

            liDataWidth = GetDataWidth(loNumberFormat)

            Do
                ls = aReader.ReadLine()
                If ls Is Nothing Then
                    Exit Do
                ElseIf ls.Trim().Length = 0 Then
                    'skip it
                Else

                    For liIndex As Integer = 0 To loData.Profiles.Count - 1
                        ' Channel i occupies characters i*w to i*w+w-1. With width 10 and 3
                        ' channels, a line needs at least 30 characters, or Substring throws.
                        lsElevations(liIndex) = ls.Substring(liIndex * liDataWidth, liDataWidth)
                    Next

                    If loData.AddValues(lsElevations) = False Then
                        lblnHasNaN = True
                        Exit Do
                    End If

                End If
            Loop

        Else

            Dim loRegex As Regex
            Dim loMatches As MatchCollection
            Dim lsRead As String
            Dim lsElevations(aFile.Profiles.Count - 1) As String

            ' Any run of digits, '-', '.' or 'e'/'E' (optionally followed by a sign) counts as one
            ' value. Lines with no values are skipped, and any other count aborts the read.
            loRegex = New Regex("(?:[0123456789\-\.]|[eE][\-\+]?)+")

            Do

                lsRead = aReader.ReadLine()

                If lsRead Is Nothing Then
                    Exit Do
                Else

                    loMatches = loRegex.Matches(lsRead)
                    If loMatches.Count = 0 Then
                        'skip it
                    ElseIf loMatches.Count <> lsElevations.Length Then
                        lblnHasNaN = True
                        Exit Do
                    Else

                        For liIndex As Integer = 0 To lsElevations.Length - 1
                            lsElevations(liIndex) = loMatches(liIndex).Value
                        Next

                        If loData.AddValues(lsElevations) = False Then
                            lblnHasNaN = True
                            Exit Do
                        End If
                    End If

                End If
            Loop

        End If

        If lblnHasNaN Then

            Return False

        Else

            ' Channels are assigned only when at least one row was stored; an empty data section
            ' leaves them as they were.
            If loData.Length > 0 Then

                For liIndex As Int32 = 0 To loData.Profiles.Count - 1
                    aFile.Profiles(liIndex).Elevation.SetValues(loData.Profiles(liIndex).AsSegment())
                Next

            End If

            ' The header's point count is replaced by the number of rows actually read.
            aFile.NumPoints.SetValue(loData.Length)

            Return (loData.Length > 0)

        End If

    End Function

#End Region

#Region " Conversion Methods "

	''' <summary>
	''' The first 8 characters are the keyword and the rest is its value. Unknown keywords are
	''' ignored. Only UNITSNAM or XUNITS with an unrecognized unit return False, while malformed
	''' numbers for OFFSET, GAIN or XSTART throw.
	''' </summary>
	Private Function ConvertERDMetadata(ByVal aoProfile As DataFile, ByVal asText As String, ByVal aoFormat As Globalization.NumberFormatInfo) As Boolean
		Dim lsName As String = ""
		Dim lsData As String
		Dim lsToken As String
		Dim lblnOK As Boolean = True

		lsData = asText.Substring(8)
		lsToken = asText.Substring(0, 8).Trim().ToUpperInvariant()

		Select Case lsToken
			Case "XSTART"
				' Takes the first decimal number anywhere in the value; "  -12.5 ft" gives -12.5.
				Dim loMatch = Regex.Match(lsData, "[-+]?([0-9]*\.[0-9]+|[0-9]+)")
				If loMatch.Success Then
					aoProfile.DistanceOffset.SetValue(Single.Parse(loMatch.Value, aoFormat))
				End If

			Case "OFFSET"
				' One value per channel. When fewer values than channels are given, the extra
				' channels reuse the first one: "0.1,0.2" with 3 channels gives 0.1, 0.2, 0.1.
				Dim lasParts = GetDelimitedText(lsData.Trim(), GetDelimiter(lsData))
				For liIndex As Integer = 0 To aoProfile.Profiles.Count - 1
					If liIndex < lasParts.Length Then
						aoProfile.Profiles(liIndex).Offset.SetValue(Single.Parse(lasParts(liIndex), aoFormat))
					Else
						aoProfile.Profiles(liIndex).Offset.SetValue(Single.Parse(lasParts(0), aoFormat))
					End If
				Next

			Case "GAIN"
				Dim lasParts = GetDelimitedText(lsData.Trim(), GetDelimiter(lsData))
				For liIndex As Integer = 0 To aoProfile.Profiles.Count - 1
					If liIndex < lasParts.Length Then
						aoProfile.Profiles(liIndex).Gain.SetValue(Single.Parse(lasParts(liIndex), aoFormat))
					Else
						aoProfile.Profiles(liIndex).Gain.SetValue(Single.Parse(lasParts(0), aoFormat))
					End If
				Next

			Case "GENNAME"
				' Ignored.

			Case "LONGNAME"
				' Names are 32-character fields, one per channel, for at most ceil(length / 32)
				' channels. With a 70-character value and 3 channels, the fields are characters
				' 0–31, 32–63 and 64–69. LONGNAME always overwrites, so it wins over SHORTNAM in
				' either order, except that SHORTNAM coming later can fill a blank field.
				For liIndex As Integer = 0 To System.Math.Min(Convert.ToInt32(System.Math.Ceiling(lsData.Length / 32.0)), aoProfile.Profiles.Count) - 1
					If (liIndex * 32) <= (lsData.Length - 1) Then
						If ((liIndex * 32) + 32) <= (lsData.Length - 1) Then
							lsName = lsData.Substring(liIndex * 32, 32).Trim()
						Else
							lsName = lsData.Substring(liIndex * 32, lsData.Length - (liIndex * 32)).Trim()
						End If
					End If
					aoProfile.Profiles(liIndex).Name.SetValue(lsName)
				Next

			Case "SHORTNAM"
				If lsData.Length > 0 Then

					' Names are 8-character fields. Channels past the end of the value get an
					' empty string, and a name is set only where the channel has none yet.
					For liIndex As Integer = 0 To aoProfile.Profiles.Count - 1
						lsName = ""
						If (liIndex * 8) <= (lsData.Length - 1) Then
							If ((liIndex * 8) + 8) <= (lsData.Length - 1) Then
								lsName = lsData.Substring(liIndex * 8, 8).Trim()
							Else
								lsName = lsData.Substring(liIndex * 8).Trim()
							End If
						End If

						If aoProfile.Profiles(liIndex).Name.GetValue().Length = 0 Then
							aoProfile.Profiles(liIndex).Name.SetValue(lsName)
						End If
					Next

				End If

			Case "TITLE"
				aoProfile.SectionTitle.SetValue(lsData.Trim())

			Case "DISTRICT"
				Dim liNumber As Int32
				' A purely numeric value is stored as the number, and anything else is stored as
				' the trimmed name.
				If [Int32].TryParse(lsData, Globalization.NumberStyles.Integer, aoFormat, liNumber) Then
					aoProfile.AgencyNumber.SetValue(liNumber)
				Else
					aoProfile.AgencyName.SetValue(lsData.Trim())
				End If

			Case "COUNTY"
				Dim liNumber As Int32
				If [Int32].TryParse(lsData, Globalization.NumberStyles.Integer, aoFormat, liNumber) Then
					aoProfile.CountyNumber.SetValue(liNumber)
				Else
					aoProfile.CountyName.SetValue(lsData.Trim())
				End If

			Case "ROADID"
				aoProfile.Roadway.SetValue(lsData.Trim())

			Case "SECTID"
				aoProfile.LaneID.SetValue(lsData.Trim())

			Case "UNITSNAM"
				' Data point unit.
				Dim leUnit As eUnit = GetUnit(lsData)
				If leUnit = LORDATIX.Units.eUnit.None Then
					lblnOK = False
				Else
					For liIndex As Int32 = 0 To aoProfile.Profiles.Count - 1
						aoProfile.Profiles(liIndex).Elevation.SetUnit(leUnit, False)
						aoProfile.Profiles(liIndex).Offset.SetUnit(leUnit, False)
						aoProfile.Profiles(liIndex).Location.SetUnit(leUnit, False)
					Next
				End If

			Case "XUNITS"
				' The longitudinal unit.
				Dim leUnit As eUnit = GetUnit(lsData)
				If leUnit = LORDATIX.Units.eUnit.None Then
					lblnOK = False
				Else
					aoProfile.DistanceOffset.SetUnit(leUnit, False)
					aoProfile.SampleInterval.SetUnit(leUnit, False)
					aoProfile.Distance.SetUnit(leUnit, False)
					aoProfile.StartMilepost.SetUnit(leUnit, False)
					aoProfile.StopMilepost.SetUnit(leUnit, False)
				End If

			Case "XLABEL"
				' Ignored.

			Case "FORMAT"
				DataFormat = lsData

			Case "PROFINST"
				aoProfile.ProfilingInstrumentID.SetValue(lsData)

			Case "OPERATOR"
				aoProfile.ProfilerOperatorName.SetValue(lsData)

			Case "SPEEDMPH"
				' A speed that is not numeric is skipped rather than failing the header; a numeric
				' one is stored in MPH.
				If LORDATIX.Math.IsNumeric(lsData, Globalization.CultureInfo.InvariantCulture) Then
					aoProfile.VehicleSpeed.SetValue(Single.Parse(lsData, aoFormat), Units.eUnit.MPH)
				End If

			Case "HISTORY"
				' Each HISTORY line adds one history item, in file order.
				aoProfile.AddHistoryItem(lsData)
				' Ignore everything else
		End Select

		Return lblnOK
	End Function

#End Region

#Region " Helper Functions "

	''' <summary>
	''' Sets a type only on channels still Undefined, using case-sensitive substring matches checked
	''' in the order Left, Right, Center. A name containing both "Left" and "Right" becomes Left.
	''' "ight" matches both "Right" and "right", so "RWP Elev" and "Far right" become Right.
	''' </summary>
	Private Shared Sub DetectChannelType(ByVal aProfile As Profile)

		If aProfile.Type.GetValue() = eChannelType.Undefined Then

			Dim lsName As String = aProfile.Name.GetValue()

			If Regex.IsMatch(lsName, "Left|LElev|LWP") Then
				aProfile.Type.SetValue(eChannelType.Left)
			ElseIf Regex.IsMatch(lsName, "ight|RElev|RWP") Then
				aProfile.Type.SetValue(eChannelType.Right)
			ElseIf Regex.IsMatch(lsName, "Center|CElev") Then
				aProfile.Type.SetValue(eChannelType.Center)
			End If

		End If

	End Sub

#End Region

	''' <summary>
	''' Growable column storage for text rows, with one list per channel. Length counts complete
	''' rows, and Capacity is the preallocated size shared by every list, raised by 20 percent when
	''' Length reaches it.
	''' </summary>
	Private NotInheritable Class DataStorage

#Region " Fields "

		Friend Profiles As List(Of FixedList(Of Single))

		Private _Capacity As Int32
		Private _NumberFormat As Globalization.NumberFormatInfo
		Private _Length As Int32

#End Region

#Region " Constructors "

		Friend Sub New(ByVal aInitialCapacity As Int32, ByVal aNumProfiles As Integer, ByVal aNumberFormat As Globalization.NumberFormatInfo)
			Me.Capacity = aInitialCapacity
			_NumberFormat = aNumberFormat
			' The list is created with capacity aNumProfiles, so the loop below adds exactly one
			' column per channel.
			Me.Profiles = New List(Of FixedList(Of Single))(aNumProfiles)
			For liIndex As Int32 = 0 To Me.Profiles.Capacity - 1
				Me.Profiles.Add(New FixedList(Of Single))
			Next
			Me.ResizeToCapacity()
		End Sub

#End Region

#Region " Properties "

		Private Property Capacity As Int32
			Get
				Return _Capacity
			End Get
			Set(ByVal value As Int32)
				_Capacity = value
			End Set
		End Property

		Private ReadOnly Property NumberFormat As Globalization.NumberFormatInfo
			Get
				Return _NumberFormat
			End Get
		End Property

		Friend Property Length As Int32
			Get
				Return _Length
			End Get
			Private Set(ByVal value As Int32)
				_Length = value
			End Set
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' Example: when Length reaches a Capacity of 6000, every column is resized to 7200 before
		''' the row is counted.
		''' </summary>
		Private Sub Increment()
			If Me.Length = Me.Capacity Then
                Me.Capacity = CInt(1.2 * Me.Capacity)
                Me.ResizeToCapacity()
            End If
            Me.Length += 1
        End Sub

		Private Sub ResizeToCapacity()
			For Each laf In Me.Profiles
				laf.Resize(Me.Capacity)
			Next
		End Sub

		''' <summary>
		''' Values are added to their columns left to right. On a NaN value, such as the text "NaN",
		''' the columns already given that row's values keep them, but Length is not incremented.
		''' The caller then stops reading.
		''' </summary>
		Friend Function AddValues(ByVal aData As String()) As Boolean
			Dim lblnHasNaN As Boolean

			For liIndex As Int32 = 0 To aData.Length - 1
				Dim lfValue As Single
				lfValue = Single.Parse(aData(liIndex), Me.NumberFormat)
				If Single.IsNaN(lfValue) Then
					lblnHasNaN = True
					Exit For
				Else
					Me.Profiles(liIndex).Add(lfValue)
				End If
			Next

			Dim lblnOK As Boolean = Not lblnHasNaN

			If lblnHasNaN = False Then
				Me.Increment()
			End If

			Return lblnOK

		End Function

		''' <summary>
		''' Single-channel form of AddValues: it fills only the first column and counts the row only
		''' when the value is not NaN.
		''' </summary>
		Friend Function AddValue(ByVal aData As String) As Boolean

			Dim lfValue As Single = [Single].Parse(aData, Me.NumberFormat)

			If Single.IsNaN(lfValue) Then

				Return False

			Else

				Me.Profiles(0).Add(lfValue)
				Me.Increment()

				Return True

			End If

		End Function

#End Region

	End Class

#End Region

End Class

''' <summary>
''' Splits strings into the reusable buffer array and returns how many pieces were produced; Results
''' then holds those pieces at indexes 0 through count - 1. Entries past the count are left over
''' from earlier calls. Split assumes the buffer is already large enough and throws
''' IndexOutOfRangeException otherwise. SafeSplit doubles the buffer whenever it is full. There are
''' overloads for a single character, a multi-character string, or a set of characters, each with an
''' optional StringSplitOptions. With None, empty pieces are kept, so "a,,b" split on "," gives "a",
''' "", "b" (count 3). With RemoveEmptyEntries, the zero-length pieces are skipped but the scan
''' position still moves past each separator, so the same input gives "a", "b" (count 2). The text
''' after the last separator is always emitted as a final piece under None, so "a," yields "a" and
''' "".
''' </summary>
Public NotInheritable Class StringSplitter
	Public buffer() As String

	Public Sub New(bufferSize As Integer)
		ReDim buffer(bufferSize - 1)
	End Sub

	Public ReadOnly Property Results As String()
		Get
			Return buffer
		End Get
	End Property

	Public Function Split(value As String, separator As Char) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		' Each separator closes the piece from valueIndex up to, but not including, the separator.
		For i As Integer = 0 To value.Length - 1
			If value(i) = separator Then
				buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
				bufferIndex += 1
				valueIndex = i + 1
			End If
		Next
		' The tail after the last separator, or the whole string if no separator appeared.
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		bufferIndex += 1
		Return bufferIndex
	End Function

	Public Function SafeSplit(value As String, separator As Char) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			If value(i) = separator Then
				' The buffer grows by doubling just before the slot that would overflow.
				If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
				buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
				bufferIndex += 1
				valueIndex = i + 1
			End If
		Next
		If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		' bufferIndex is not incremented after this store, so adding one gives the count.
		Return bufferIndex + 1
	End Function

	Public Function Split(value As String, separator As String) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		' The scan stops at the last position where a full separator still fits. For example, for
		' "a--b" with "--", i runs from 0 to 2.
		For i As Integer = 0 To value.Length - separator.Length
			Dim match As Boolean = True
			For m As Integer = 0 To separator.Length - 1
				If m + i < value.Length Then
					If value(i + m) <> separator(m) Then
						match = False
						Exit For
					End If
				End If
			Next
			If match Then
				' The length expression reduces to i - valueIndex, which is the text before the
				' match.
				buffer(bufferIndex) = value.Substring(valueIndex, i + separator.Length - valueIndex - separator.Length)
				bufferIndex += 1
				valueIndex = i + separator.Length
				' Jumping past the matched separator (the For adds the final 1) stops overlapping
				' matches from being found. For example, "a--b" yields "a" at i=1, then scanning
				' resumes at i=3.
				i += separator.Length - 1
			End If
		Next
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		Return bufferIndex + 1
	End Function

	Public Function SafeSplit(value As String, separator As String) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		' Same matching as the string Split, with the buffer grown as needed.
		For i As Integer = 0 To value.Length - separator.Length
			Dim match As Boolean = True
			For m As Integer = 0 To separator.Length - 1
				If m + i < value.Length Then
					If value(i + m) <> separator(m) Then
						match = False
						Exit For
					End If
				End If
			Next
			If match Then
				If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
				buffer(bufferIndex) = value.Substring(valueIndex, i + separator.Length - valueIndex - separator.Length)
				bufferIndex += 1
				valueIndex = i + separator.Length
				i += separator.Length - 1
			End If
		Next
		If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		Return bufferIndex + 1
	End Function

	''' <summary>
	''' A character that matches any entry in separators ends the current piece.
	''' </summary>
	Public Function Split(value As String, separators() As Char) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			Dim match As Boolean = False
			For d As Integer = 0 To separators.Length - 1
				If value(i) = separators(d) Then
					match = True
					Exit For
				End If
			Next
			If match Then
				buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
				bufferIndex += 1
				valueIndex = i + 1
			End If
		Next
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		bufferIndex += 1
		Return bufferIndex
	End Function

	Public Function SafeSplit(value As String, separators() As Char) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			Dim match As Boolean = False
			For d As Integer = 0 To separators.Length - 1
				If value(i) = separators(d) Then
					match = True
					Exit For
				End If
			Next
			If match Then
				If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
				buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
				bufferIndex += 1
				valueIndex = i + 1
			End If
		Next
		If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
		buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
		bufferIndex += 1
		Return bufferIndex
	End Function

	''' <summary>
	''' Under RemoveEmptyEntries, a piece is stored only if it is non-empty, and valueIndex still
	''' advances either way.
	''' </summary>
	Public Function Split(value As String, separator As Char, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			If value(i) = separator Then
				If options = StringSplitOptions.None OrElse i - valueIndex > 0 Then
					buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
					bufferIndex += 1
				End If
				valueIndex = i + 1
			End If
		Next
		' A separator at the very end leaves a zero-length tail, which is dropped unless options
		' is None.
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function

	Public Function SafeSplit(value As String, separator As Char, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			If value(i) = separator Then
				If options = StringSplitOptions.None OrElse i - valueIndex > 0 Then
					If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
					buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
					bufferIndex += 1
				End If
				valueIndex = i + 1
			End If
		Next
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function

	''' <summary>
	''' The length test at the match equals i - valueIndex &gt; 0, which is the same emptiness rule
	''' as the character overloads.
	''' </summary>
	Public Function Split(value As String, separator As String, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - separator.Length
			Dim match As Boolean = True
			For m As Integer = 0 To separator.Length - 1
				If m + i < value.Length Then
					If value(i + m) <> separator(m) Then
						match = False
						Exit For
					End If
				End If
			Next
			If match Then
				If options = StringSplitOptions.None OrElse i + separator.Length - valueIndex - separator.Length > 0 Then
					buffer(bufferIndex) = value.Substring(valueIndex, i + separator.Length - valueIndex - separator.Length)
					bufferIndex += 1
				End If
				valueIndex = i + separator.Length
				i += separator.Length - 1
			End If
		Next
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function

	''' <summary>
	''' Multi-character separator with emptiness filtering; the buffer doubles before each store
	''' into a full buffer.
	''' </summary>
	Public Function SafeSplit(value As String, separator As String, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - separator.Length
			Dim match As Boolean = True
			For m As Integer = 0 To separator.Length - 1
				If m + i < value.Length Then
					If value(i + m) <> separator(m) Then
						match = False
						Exit For
					End If
				End If
			Next
			If match Then
				If options = StringSplitOptions.None OrElse i + separator.Length - valueIndex - separator.Length > 0 Then
					If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
					buffer(bufferIndex) = value.Substring(valueIndex, i + separator.Length - valueIndex - separator.Length)
					bufferIndex += 1
				End If
				valueIndex = i + separator.Length
				i += separator.Length - 1
			End If
		Next
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function

	''' <summary>
	''' Any-of-characters split with emptiness filtering.
	''' </summary>
	Public Function Split(value As String, separators() As Char, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			Dim match As Boolean = False
			For d As Integer = 0 To separators.Length - 1
				If value(i) = separators(d) Then
					match = True
					Exit For
				End If
			Next
			If match Then
				If options = StringSplitOptions.None OrElse i - valueIndex > 0 Then
					buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
					bufferIndex += 1
				End If
				valueIndex = i + 1
			End If
		Next
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function

	''' <summary>
	''' Same as the previous overload, but the buffer grows instead of overflowing.
	''' </summary>
	Public Function SafeSplit(value As String, separators() As Char, options As StringSplitOptions) As Integer
		Dim bufferIndex As Integer = 0
		Dim valueIndex As Integer = 0
		For i As Integer = 0 To value.Length - 1
			Dim match As Boolean = False
			For d As Integer = 0 To separators.Length - 1
				If value(i) = separators(d) Then
					match = True
					Exit For
				End If
			Next
			If match Then
				If options = StringSplitOptions.None OrElse i - valueIndex > 0 Then
					If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
					buffer(bufferIndex) = value.Substring(valueIndex, i - valueIndex)
					bufferIndex += 1
				End If
				valueIndex = i + 1
			End If
		Next
		If options = StringSplitOptions.None OrElse value.Length - valueIndex > 0 Then
			If buffer.Length = bufferIndex Then Array.Resize(buffer, buffer.Length * 2)
			buffer(bufferIndex) = value.Substring(valueIndex, value.Length - valueIndex)
			bufferIndex += 1
		End If
		Return bufferIndex
	End Function
End Class

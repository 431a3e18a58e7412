Imports LORDATIX.Units
Imports System.IO.MemoryMappedFiles
Imports System.Runtime.InteropServices

''' <summary>
''' Represents an array of 32-bit integers.
''' </summary>
Public NotInheritable Class TGInt32Array
	Inherits IPropertyNumericArray
	Implements IEnumerable(Of Integer)

	''' <summary>
	''' Backing store used only when the array is not memory mapped; mapped arrays read and
	''' write through moAccessor at byte offset Index * 4.
	''' </summary>
	Private miValues As Integer()

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer)
		Me.New(aiID, String.Empty)
	End Sub

	''' <summary>
	'''  Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String)
		' Starts as an empty array rather than Nothing, so copying and enumeration have an
		' array to work on before any values are set.
		miValues = Array.Empty(Of Integer)
		Me.ID = aiID
		Me.Name = asName
		Me.DataType = eDataType.DTInt32Array
		Me.IsArray = True
		moReady.Push(True)
	End Sub

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String,
				   ByVal asDiskMapPath As String)
		miValues = Array.Empty(Of Integer)
		Me.ID = aiID
		Me.Name = asName
		Me.DataType = eDataType.DTInt32Array
		Me.IsArray = True
		' Each element occupies 4 bytes, so element 10 starts at byte 40 of the mapped view.
		Me.ElementByteSize = 4
		' Without a disk map path the values live only in managed memory and finalization is
		' suppressed; only mapped instances keep their finalizer.
		If String.IsNullOrEmpty(asDiskMapPath) Then
			GC.SuppressFinalize(Me)
		Else
			Me.IsMapped = True
			Me.msDiskMapPath = asDiskMapPath
		End If
		moReady.Push(True)
	End Sub

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		' Cleared after the base class has disposed so the managed copy is released as well.
		miValues = Nothing
	End Sub

	''' <summary>
	''' Gets the value of the specified index in this array.
	''' </summary>
	Public Function GetValue(ByVal Index As Integer) As Integer
		If Me.IsMapped Then Return moAccessor.ReadInt32(Index * 4)
		Return miValues(Index)
	End Function

	''' <summary>
	''' Returns the values to the calling program without applying the
	''' current unit.
	''' </summary>
	Public Function GetValues() As Integer()
		' An empty array returns the shared empty instance instead of allocating.
		If Length = 0 Then Return Array.Empty(Of Integer)
		Dim liValues(UpperBound) As Integer
		If IsMapped Then
			moAccessor.ReadArray(0, liValues, 0, Length)
		Else
			miValues.CopyTo(liValues, 0)
		End If
		Return liValues
	End Function

	''' <summary>
	''' Returns the requested values to the calling program without applying 
	''' the current unit.
	''' </summary>
	Public Function GetValues(ByVal aiIndexes As Integer()) As Integer()
		If Length = 0 Then Return Array.Empty(Of Integer)
		Dim liValues() As Integer = Nothing
		ReDim liValues(aiIndexes.Length - 1)
		If IsMapped Then
			' Fewer than 900000 requested indexes are read one by one from the view; at or
			' above that, the whole array is read once and indexed in memory. The threshold
			' counts requested indexes, not the array length.
			If aiIndexes.Length < 900000 Then
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					liValues(liIndex) =
						moAccessor.ReadInt32(aiIndexes(liIndex) * 4)
				Next
			Else
				Dim liSource(UpperBound) As Integer
				moAccessor.ReadArray(0, liSource, 0, Length)
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					' Indexes need not be sorted or unique; a repeated index copies the same
					' value again.
					liValues(liIndex) = liSource(aiIndexes(liIndex))
				Next
				liSource = Nothing
			End If
		Else
			For liIndex As Integer = 0 To aiIndexes.Length - 1
				liValues(liIndex) = miValues(aiIndexes(liIndex))
			Next
		End If
		Return liValues
	End Function

	''' <summary>
	''' Gets the values between the start index and the stop index (inclusive)
	''' without applying the current unit.
	''' </summary>
	Public Function GetValues(ByVal aiStartIndex As Integer,
							  ByVal aiStopIndex As Integer) As Integer()
		If Length = 0 Then Return Array.Empty(Of Integer)
		Dim liValues(aiStopIndex - aiStartIndex) As Integer
		If IsMapped Then
			moAccessor.ReadArray(aiStartIndex * 4, liValues, 0, liValues.Length)
		Else
			Array.Copy(miValues, aiStartIndex, liValues, 0, liValues.Length)
		End If
		Return liValues
	End Function

	''' <summary>
	''' Copies part or all of the source array to a target array without 
	''' applying any units to the source.
	''' </summary>
	Public Sub CopyTo(ByVal aiTargetArray As Integer(),
					  ByVal aiTargetIndex As Integer)
		If Me.IsMapped Then
			moAccessor.ReadArray(0, aiTargetArray, aiTargetIndex, Me.Length)
		Else
			Array.Copy(miValues, 0, aiTargetArray, aiTargetIndex, Length)
		End If
	End Sub

	''' <summary>
	''' Copies the bytes of this array into the supplied stream without
	''' applying any units to the source.
	''' </summary>
	Public Sub CopyTo(ByVal aoTarget As System.IO.Stream)
		' An empty array writes nothing to the stream.
		If Length = 0 Then Return
		If Me.IsMapped Then
			Try
				' Rewinds the view stream so the copy always starts at element 0.
				moMMFStream.Seek(0, IO.SeekOrigin.Begin)
				moMMFStream.CopyTo(aoTarget)
			Catch ex As Exception
				Throw
			End Try
		Else
			Dim lbyBuffer() As Byte = Nothing
			' The buffer holds 4 bytes per element, e.g. 250 elements give 1000 bytes, copied
			' raw in machine byte order.
			ReDim lbyBuffer(4 * Length - 1)
			Buffer.BlockCopy(miValues, 0, lbyBuffer, 0, lbyBuffer.Length)
			aoTarget.Write(lbyBuffer, 0, lbyBuffer.Length)
			lbyBuffer = Nothing
		End If
	End Sub

	''' <summary>
	''' Adds the additional values to the end of the array.
	''' </summary>
	Public Overloads Sub Add(ByVal Values As Integer())
		Me.Add(Of Integer)(miValues, Values)
	End Sub

	''' <summary>
	''' Overwrites the value of the array at the specified index.
	''' </summary>
	Public Sub SetValue(ByVal Value As Integer, ByVal Index As Integer)
		If IsMapped Then
			moAccessor.Write(Index * 4, Value)
		Else
			miValues(Index) = Value
		End If
		' Index names the single changed element; whole-array changes pass -1 instead.
		OnArrayValueChanged(Index)
	End Sub

	''' <summary>
	''' Overwrites all of the values of the array.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Integer())
		' Nothing or an empty input shrinks the array to zero and still raises a whole-array
		' change.
		If Values Is Nothing OrElse Values.Length = 0 Then
			Me.Resize(0, False)
			OnArrayValueChanged(-1)
			Return
		End If
		' Resized without preserving first so the store holds exactly Values.Length elements
		' before copying from index 0.
		Me.Resize(Values.Length, False)
		SetValues(Values, 0)
	End Sub

	''' <summary>
	''' Overwrites all of the values of the array
	''' </summary>
	''' <param name="Segment"></param>
	Public Overloads Sub SetValues(Segment As ArraySegment(Of Integer))
		If Segment.Count = 0 Then
			Me.Resize(0, False)
			OnArrayValueChanged(-1)
			Return
		End If
		Me.Resize(Segment.Count, False)
		Me.SetValues(Of Integer)(miValues, Segment, 0)
	End Sub

	''' <summary>
	''' Sets the value of the array beginning at the supplied target index.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Integer(), ByVal aiTargetIndex As Integer)
		Me.SetValues(Of Integer)(miValues, Values, aiTargetIndex)
	End Sub

	''' <summary>
	''' Overwrites the data portion of the array with the data portion of the 
	''' array in a packet.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Byte())
		' Length is assigned first because UpperBound in the ReDim below derives from it.
		Me.Length = Values.Length \ 4
		If Me.IsMapped Then
			Resize(Me.Length, False)
			' A mapped array of zero length has nothing to write and raises no change.
			If Me.Length = 0 Then Exit Sub
			moAccessor.WriteArray(0, Values, 0, Values.Length)
		Else
			ReDim miValues(UpperBound)
			Buffer.BlockCopy(Values, 0, miValues, 0, Values.Length)
		End If
		OnArrayValueChanged(-1)
	End Sub

	''' <summary>
	''' Overwrites the data portion of the array with the data from the stream.
	''' </summary>
	''' <param name="aiByteLength">The number of bytes in the stream to use.</param>
	Friend Overloads Sub SetValues(ByVal aoStream As System.IO.Stream, ByVal aiByteLength As Integer)
		If aiByteLength = 0 Then
			Resize(0, False)
			Return
		End If
		' Kept so that a failed read can put the previous length back.
		Dim liCurrentLength As Integer = Length
		' The element count comes from the byte count, e.g. 400 bytes give 100 elements.
		Resize(aiByteLength \ 4, False)
		If Me.IsMapped Then
			If WriteToMemoryMappedFile(aoStream, aiByteLength) = True Then
				OnArrayValueChanged(-1)
			Else
				' A failed write restores the previous length and raises no change.
				Resize(liCurrentLength, False)
			End If
		Else
			Dim lbyBuffer() As Byte = Nothing
			ReDim lbyBuffer(aiByteLength - 1)
			Dim liRead As Integer = ReadBytes(aoStream, lbyBuffer, aiByteLength)
			Try
				If liRead < aiByteLength Then Throw New IO.EndOfStreamException()
				Buffer.BlockCopy(lbyBuffer, 0, miValues, 0, aiByteLength)
				OnArrayValueChanged(-1)
			Catch ex As Exception
				'if we somehow exceeded the length of the target array
				Resize(liCurrentLength, False)
			End Try
			lbyBuffer = Nothing
		End If
	End Sub

	''' <summary>
	''' Returns the element at the supplied index as a string WITHOUT 
	''' applying the current units to the value.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Integer) As String
		' DisplayFormat is changed in place, so later formatting through it on this instance
		' also uses zero decimals.
		DisplayFormat.NumberDecimalDigits = 0
		Return GetValue(Index).ToString("n", DisplayFormat)
	End Function

	Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(
	  Of Integer) Implements System.Collections.Generic.IEnumerable(Of Int32).GetEnumerator
		If Me.IsMapped Then
			' Mapped arrays enumerate straight from the view over Length * 4 bytes.
			Return New MMFInt32Enumerator(Me.moAccessor, Me.Length * 4)
		Else
			Return CType(miValues, IEnumerable(Of Integer)).GetEnumerator
		End If
	End Function

	Private Function GetEnumeratorNonGeneric() As System.Collections.IEnumerator _
	Implements System.Collections.IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

	''' <summary>
	''' Resizes the array.
	''' </summary>
	''' <param name="aiLength">The new length.</param>
	''' <param name="abPreserve">If True the current contents of the array
	''' are not lost: only default values are placed in additional elements.
	''' </param>
	Public Overloads Overrides Function Resize(ByVal aiLength As Integer,
								   ByVal abPreserve As Boolean) As Boolean
		Return Me.Resize(Of Int32)(miValues, aiLength, abPreserve)
	End Function

	''' <summary>
	''' Each entry of aiSortedIndexes is the source index for that target position, e.g. values
	''' {30,10,20} with indexes {1,2,0} become {10,20,30}.
	''' </summary>
	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
		If Me.Length = 0 Then Return
		Dim values = Me.GetValues(aiSortedIndexes)
		SetValues(values)
		values = Nothing
	End Sub

End Class

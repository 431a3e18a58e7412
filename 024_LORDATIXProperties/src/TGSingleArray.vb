Imports LORDATIX.Units
Imports System.IO.MemoryMappedFiles

''' <summary>
''' Represents an array of short-precision floating point numbers.
''' </summary>
Public NotInheritable Class TGSingleArray
	Inherits IPropertyNumericArray
	Implements IEnumerable(Of Single)


	''' <summary>
	''' Backing store for in-memory arrays; SetUnit also borrows it briefly for mapped arrays
	''' and clears it afterwards.
	''' </summary>
	Private mfValues As Single()

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer)
		Me.New(aiID, String.Empty, String.Empty)
	End Sub

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String)
		Me.New(aiID, asName, String.Empty)
	End Sub

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	''' <param name="asDiskMapPath">The optional disk already memory mapped
	''' disk path. If supplied, the mapped path is used to back the storage
	''' for the array.</param>
	''' <remarks></remarks>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String, ByVal asDiskMapPath As String)
		Me.ID = aiID
		Me.Name = asName
		Me.DataType = eDataType.DTSingleArray
		Me.IsArray = True
		Me.ElementByteSize = 4
		If String.IsNullOrEmpty(asDiskMapPath) Then
			' Without a disk map path the values live only in managed memory and finalization
			' is suppressed; only mapped instances keep their finalizer.
			GC.SuppressFinalize(Me)
		Else
			Me.IsMapped = True
			Me.msDiskMapPath = asDiskMapPath
		End If
		moReady.Push(True)
	End Sub

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		mfValues = Nothing
	End Sub

	''' <summary>
	''' Returns the last value in the array without applying the units.
	''' </summary>
	Public ReadOnly Property LastValue() As Single
		Get
			' An empty array returns Nothing, which is 0 for a Single.
			If Length = 0 Then Return Nothing
			Return GetValue(UpperBound)
		End Get
	End Property

	''' <summary>
	''' Gets the value of the specified index without applying the units.
	''' </summary>
	Public Function GetValue(ByVal Index As Integer) As Single
		If Me.IsMapped Then Return moAccessor.ReadSingle(Index * 4)
		Return mfValues(Index)
	End Function

	''' <summary>
	''' Returns the value in the specified unit. The units stored in the array
	''' are bypassed.
	''' </summary>
	Public Function GetValue(ByVal Index As Integer, ByVal aiUnitID As eUnit) As Single
		Dim lfValue As Single
		If UnitConversion.ConvertScalar(Me.GetValue(Index), lfValue, Me.Unit.ID, aiUnitID) = True Then
			Return lfValue
		End If
	End Function

	''' <summary>
	''' Copies part or all of the source array to a target array without 
	''' applying any units to the source.
	''' </summary>
	Public Sub CopyTo(afTargetArray As Single(), aiTargetIndex As Integer)
		If Me.IsMapped Then
			moAccessor.ReadArray(0, afTargetArray, aiTargetIndex, Me.Length)
		Else
			Array.Copy(mfValues, 0, afTargetArray, aiTargetIndex, Me.Length)
		End If
	End Sub

	''' <summary>
	''' Copies the bytes of this array into the supplied stream without
	''' applying any units to the source.
	''' </summary>
	Public Sub CopyTo(ByVal aoTarget As System.IO.Stream)
		If Length = 0 Then Return
		If Me.IsMapped Then
			Try
				moMMFStream.Seek(0, IO.SeekOrigin.Begin)
				moMMFStream.CopyTo(aoTarget)
			Catch ex As Exception
				Throw
			End Try
		Else
			Dim lbyBuffer() As Byte = Nothing
			ReDim lbyBuffer(4 * Length - 1)
			Buffer.BlockCopy(mfValues, 0, lbyBuffer, 0, lbyBuffer.Length)
			aoTarget.Write(lbyBuffer, 0, lbyBuffer.Length)
			lbyBuffer = Nothing
		End If
	End Sub

	''' <summary>
	''' Returns the Index that is nearest to the supplied value. If the value is 
	''' in the middle of the values, then the lesser index is returned.
	''' </summary>
	Public Function FindNearestIndex(ByVal afValue As Single) As Integer
		Dim lbDescending As Boolean = False
		Dim lfValues() As Single = GetValues()
		' Works on a copy that must be sorted. A descending array is detected by comparing its
		' ends and reversed so the binary search sees ascending order. First throws on an
		' empty array.
		If lfValues.First > lfValues.Last Then
			lbDescending = True
			Array.Reverse(lfValues)
		End If
		Dim liIndex As Integer = Array.BinarySearch(lfValues, afValue)
		If liIndex < 0 Then
			' The complement of a negative result is the position of the first larger element,
			' e.g. {1,3,5} searched for 4 gives 2.
			liIndex = Not liIndex
			If liIndex >= Length Then
				liIndex = UpperBound
			ElseIf liIndex <> 0 Then
				' Steps down only when the lower neighbour is strictly closer, so an exact tie
				' keeps the later position in the ascending copy, e.g. {1,3} searched for 2
				' gives 1.
				If Math.Abs(lfValues(liIndex) - afValue) > Math.Abs(afValue - lfValues(liIndex - 1)) Then
					liIndex -= 1
				End If
			End If
		End If
		If lbDescending Then
			' Maps a position in the reversed copy back to the stored order, e.g. with length
			' 5 position 1 becomes 3.
			liIndex = UpperBound - liIndex
		End If
		Return liIndex
	End Function

	''' <summary>
	''' Returns the values of the array without applying the units.
	''' </summary>
	Public Overloads Function GetValues() As Single()
		If Length = 0 Then Return Array.Empty(Of Single)
		Dim lafValues(UpperBound) As Single
		If IsMapped Then
			' Mapped values are read through the view stream as Length * 4 bytes, e.g. 1000
			' elements read 4000 bytes, then block-copied into the result.
			Dim lbyBuffer(Length * ElementByteSize - 1) As Byte
			moMMFStream.Seek(0, IO.SeekOrigin.Begin)
			moMMFStream.Read(lbyBuffer, 0, Length * ElementByteSize)
			Buffer.BlockCopy(lbyBuffer, 0, lafValues, 0, Length * ElementByteSize)
		Else
			mfValues.CopyTo(lafValues, 0)
		End If
		Return lafValues
	End Function

	''' <summary>
	''' Returns the values of the array from the specified start index to the
	''' end of the array.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiStartIndex As Integer) As Single()
		Return GetValues(aiStartIndex, UpperBound)
	End Function

	''' <summary>
	''' Returns the values of the array from the specified start index to the
	''' specified stop index (inclusive).
	''' </summary>
	Public Overloads Function GetValues(ByVal aiStartIndex As Integer,
						ByVal aiStopIndex As Integer) As Single()
		If Length = 0 Then Return Array.Empty(Of Single)
		Dim lfValues(aiStopIndex - aiStartIndex) As Single
		If IsMapped Then
			moAccessor.ReadArray(aiStartIndex * 4, lfValues, 0, lfValues.Length)
		Else
			Array.Copy(mfValues, aiStartIndex, lfValues, 0, lfValues.Length)
		End If
		Return lfValues
	End Function

	''' <summary>
	''' Returns the values of the array in the specified unit.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiUnitID As eUnit) As Single()
		If aiUnitID = 0 Then Return GetValues()
		Dim lfValues() As Single = GetValues()
		' Converted in place on the copy; a failed conversion returns an empty array, not the
		' unconverted values.
		If UnitConversion.ConvertArray(lfValues, lfValues, Unit.ID, aiUnitID) = True Then Return lfValues
		Return Array.Empty(Of Single)
	End Function

	''' <summary>
	''' Returns the values of the array from the specified start index to the
	''' specified stop index (inclusive) in the specified unit.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiStartIndex As Integer,
						ByVal aiStopIndex As Integer,
						ByVal aiUnitID As eUnit) As Single()
		Dim lfValues() As Single = GetValues(aiStartIndex, aiStopIndex)
		If UnitConversion.ConvertArray(lfValues, Unit.ID, aiUnitID) = True Then
			Return lfValues
		End If
	End Function

	''' <summary>
	''' Returns the values of the array in the specified unit.
	''' </summary>
	Public Overloads Function GetValues(ByVal aoUnit As Unit) As Single()
		If aoUnit Is Nothing Then Return GetValues()
		Return GetValues(aoUnit.ID)
	End Function

	''' <summary>
	''' Returns the values of requested indexes in the specified unit.
	''' </summary>
	''' <param name="aiIndexes">A sorted array of indexes to return</param>
	''' <param name="aiUnitID">The unit to convert the values to.</param>
	Public Overloads Function GetValues(ByVal aiIndexes() As Integer,
										ByVal aiUnitID As eUnit) As Single()
		If Length = 0 Then Return Array.Empty(Of Single)
		Dim lfValues() As Single = Nothing
		ReDim lfValues(aiIndexes.Length - 1)
		If Me.IsMapped Then
			' Fewer than 900000 requested indexes are read one by one from the view; at or
			' above that, the whole array is read once. The overload without a unit switches
			' at 500000 instead.
			If aiIndexes.Length < 900000 Then
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = moAccessor.ReadSingle(aiIndexes(liIndex) * 4)
				Next
			Else
				Dim lfSource(UpperBound) As Single
				moAccessor.ReadArray(0, lfSource, 0, Length)
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = lfSource(aiIndexes(liIndex))
				Next
			End If
		Else
			For liIndex As Integer = 0 To aiIndexes.Length - 1
				lfValues(liIndex) = mfValues(aiIndexes(liIndex))
			Next
		End If
		' No conversion is done when the requested unit already matches the stored unit.
		If Me.Unit.ID <> aiUnitID Then
			If UnitConversion.ConvertArray(lfValues, Me.Unit.ID, aiUnitID) = False Then Return Array.Empty(Of Single)
		End If
		Return lfValues
	End Function

	''' <summary>
	''' Returns the values of requested indexes without applying any units
	''' </summary>
	''' <param name="aiIndexes">A sorted array of indexes to return</param>
	Public Overloads Function GetValues(ByVal aiIndexes() As Integer) As Single()
		If Length = 0 Then Return Array.Empty(Of Single)
		Dim lfValues() As Single = Nothing
		ReDim lfValues(aiIndexes.Length - 1)
		If Me.IsMapped Then
			If aiIndexes.Length < 500000 Then
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = moAccessor.ReadSingle(aiIndexes(liIndex) * Me.ElementByteSize)
				Next
			Else
				Dim lfSource() As Single = GetValues()
				moAccessor.ReadArray(0, lfSource, 0, Length)
				For liIndex As Integer = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = lfSource(aiIndexes(liIndex))
				Next
			End If
		Else
			For liIndex As Integer = 0 To aiIndexes.Length - 1
				lfValues(liIndex) = mfValues(aiIndexes(liIndex))
			Next
		End If
		Return lfValues
	End Function

	''' <summary>
	''' Returns the index of an item in the array using a standard binary search
	''' algorithm.
	''' </summary>
	''' <param name="afValue">The value for which to search.</param>
	''' <returns>The index where the value was found or the index of the next
	''' larger value in the array</returns>
	Public Function BinarySearchStandard(ByVal afValue As Single) As Integer
		' The values must be in ascending order. The result is the index of a match or, when
		' there is none, the index of the first larger value, so it is never negative. An
		' empty array throws.
		If Me.Length = 0 Then Throw New ArgumentNullException("afValue")
		Dim liLow As Integer = 0
		Dim liHigh As Integer = Me.UpperBound
		While liLow <= liHigh
			' The midpoint is taken as low plus half the span so the sum cannot overflow. The
			' division gives a fraction that CInt rounds to even, e.g. low 0 and high 3 give
			' 1.5, which becomes 2.
			Dim liMiddle As Integer = CInt(liLow + (liHigh - liLow) / 2)
			Dim liCompare As Integer = afValue.CompareTo(Me.GetValue(liMiddle))
			If (liCompare = 0) Then
				Return liMiddle
			ElseIf liCompare < 0 Then
				liHigh = liMiddle - 1
			Else
				liLow = liMiddle + 1
			End If
		End While
		Return liLow
	End Function

	''' <summary>
	''' Returns the index of an item in the array using a standard binary search
	''' algorithm, but also finding the closest preceding or following point
	''' when the specified value does not exist in the array.
	''' </summary>
	''' <param name="afValue">The value for which to search.</param>
	''' <returns>The index where the value was found or the next closer point
	''' of if the point is not in the array.</returns>
	Public Function BinarySearch(ByVal afValue As Single) As Integer
		Dim liIndex As Integer = BinarySearchStandard(afValue)
		If liIndex < 0 Then
			liIndex = Not liIndex
		End If

		' Compares the found position with both neighbours and returns the closest; any tie
		' returns the found position.
		If liIndex > 0 AndAlso liIndex < UpperBound Then
			Dim lfLow, lfMid, lfHigh As Single
			lfLow = Math.Abs(afValue - GetValue(liIndex - 1))
			lfMid = Math.Abs(afValue - GetValue(liIndex))
			lfHigh = Math.Abs(afValue - GetValue(liIndex + 1))
			If lfLow < lfMid And lfLow < lfHigh Then
				Return liIndex - 1
			ElseIf lfMid < lfLow And lfMid < lfHigh Then
				Return liIndex
			ElseIf lfHigh < lfLow And lfHigh < lfMid Then
				Return liIndex + 1
			Else
				Return liIndex
			End If

		ElseIf liIndex = 0 AndAlso Me.Length > 1 Then
			Dim lfMid, lfHigh As Single
			lfHigh = Math.Abs(afValue - GetValue(liIndex + 1))
			lfMid = Math.Abs(afValue - GetValue(liIndex))
			If lfHigh < lfMid Then
				Return liIndex + 1
			Else
				Return liIndex
			End If

		ElseIf liIndex = Me.UpperBound AndAlso Me.Length > 1 Then
			Dim lfLow, lfMid As Single
			lfLow = Math.Abs(afValue - GetValue(liIndex - 1))
			lfMid = Math.Abs(afValue - GetValue(liIndex))
			If lfLow < lfMid Then
				Return liIndex - 1
			Else
				Return liIndex
			End If

		ElseIf liIndex = Me.Length Then
			Return Me.UpperBound
		End If
	End Function

	''' <summary>
	''' Reverses the index of the array.
	''' </summary>
	''' <remarks></remarks>
	Public Sub Reverse()
		If Length > 0 Then
			If IsMapped Then
				' Mapped arrays are reversed through a managed copy that is written back;
				' in-memory arrays are reversed in place, and that branch raises no change
				' notification.
				Dim values() As Single = GetValues()
				Array.Reverse(values)
				SetValues(values)
			Else
				Array.Reverse(mfValues)
			End If
		End If
	End Sub

	''' <summary>
	''' Sets the current unit of this property. If Convert is True, any current
	''' values of the property will be converted to the new unit.
	''' </summary>
	Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
		' For mapped arrays mfValues temporarily holds the source values and is cleared
		' afterwards, so no managed copy stays behind.
		If abConvert AndAlso Length > 0 Then
			Dim lfNewValues() As Single = New Single(UpperBound) {}
			If IsMapped Then
				mfValues = GetValues()
				If UnitConversion.ConvertArray(mfValues, lfNewValues, Unit.ID, aiNewUnit) = True Then
					SetValues(lfNewValues)
				End If
				mfValues = Nothing
			Else
				If UnitConversion.ConvertArray(mfValues, lfNewValues, Unit.ID, aiNewUnit) = True Then
					mfValues = lfNewValues
				End If
			End If
			lfNewValues = Nothing
		End If
		Me.SetUnit(aiNewUnit)
	End Sub

	''' <summary>
	''' Adds the additional values to the end of the array.
	''' </summary>
	Public Overloads Sub Add(ByVal Values As Single())
		Me.Add(Of Single)(mfValues, Values)
	End Sub

	''' <summary>
	''' Overwrites the value of the array at the specified index
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Single, ByVal Index As Integer)
		If IsMapped Then
			moAccessor.Write(Index * 4, Value)
		Else
			mfValues(Index) = Value
		End If
		OnArrayValueChanged(Index)
	End Sub

	''' <summary>
	''' Overwrites the value of the array at the specified index
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Single, ByVal Index As Integer, ByVal aiUnit As eUnit)
		Dim lfValue As Single
		If UnitConversion.ConvertScalar(Value, lfValue, aiUnit, Me.Unit.ID) = True Then
			Me.SetValue(lfValue, Index)
		End If
	End Sub

	''' <summary>
	''' Overwrites all of the values of the array
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Single())
		' Values must not be Nothing, because its Length is read directly.
		Me.Resize(Values.Length, False)
		SetValues(Values, 0)
	End Sub

	''' <summary>
	''' Overwrite the values of this array beginning at the supplied target index.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Single(), ByVal aiTargetIndex As Integer)
		Me.SetValues(Of Single)(mfValues, Values, aiTargetIndex)
	End Sub

	''' <summary>
	'''  Overwrites all of the values of the array
	''' </summary>
	Public Overloads Sub SetValues(Values As Single(), aiUnit As eUnit)
		' Converts into a fresh mfValues; a mapped array then writes that buffer through to
		' the view and drops it.
		Dim lfConverted(Values.GetUpperBound(0)) As Single
		If UnitConversion.ConvertArray(Values, lfConverted, aiUnit, Unit.ID) = True Then
			mfValues = lfConverted
			If Me.IsMapped Then
				SetValues(mfValues)
				mfValues = Nothing
			End If
			Me.Length = Values.Length
			OnArrayValueChanged(-1)
		End If
	End Sub

	''' <summary>
	''' Overwrites the data portion of the array with the data array in a packet.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values As Byte())
		' Length is assigned first because UpperBound in the ReDim below derives from it.
		Me.Length = Values.Length \ 4
		If Me.IsMapped Then
			Resize(Me.Length, False)
			If Me.Length = 0 Then Exit Sub
			moAccessor.WriteArray(0, Values, 0, Values.Length)
		Else
			ReDim mfValues(UpperBound)
			Buffer.BlockCopy(Values, 0, mfValues, 0, Values.Length)
		End If
		OnArrayValueChanged(-1)
	End Sub

	''' <summary>
	''' Overwrites the data portion of the array with the data array in a stream.
	''' </summary>
	Friend Overloads Sub SetValues(ByVal aoStream As System.IO.Stream, ByVal aiByteLength As Integer)
		If aiByteLength = 0 Then
			Me.Resize(0, False)
			Exit Sub
		End If
		Dim liCurrentLength As Integer = Me.Length
		' The element count comes from the byte count, e.g. 400 bytes give 100 elements.
		Me.Resize(aiByteLength \ 4, False)
		If Me.IsMapped Then
			If WriteToMemoryMappedFile(aoStream, aiByteLength) = True Then
				OnArrayValueChanged(-1)
			Else
				Me.Resize(liCurrentLength, False)
			End If
		Else
			Dim lbyBuffer() As Byte = Nothing
			ReDim lbyBuffer(aiByteLength - 1)
			Dim liTemp As Integer = ReadBytes(aoStream, lbyBuffer, aiByteLength)
			Try
				If liTemp < aiByteLength Then Throw New IO.EndOfStreamException()
				Buffer.BlockCopy(lbyBuffer, 0, mfValues, 0, aiByteLength)
				OnArrayValueChanged(-1)
			Catch ex As Exception
				'if somehow we exceeded the length of the target array
				Me.Resize(liCurrentLength, False)
				Throw
			End Try
		End If
	End Sub

	''' <summary>
	''' Overwrites all of the values of the array
	''' </summary>
	''' <param name="Segment"></param>
	Public Overloads Sub SetValues(ByVal Segment As ArraySegment(Of Single))
		If Segment.Count = 0 Then
			Me.Resize(0, False)
			Exit Sub
		End If
		Me.Resize(Segment.Count, False)
		Me.SetValues(Of Single)(mfValues, Segment, 0)
	End Sub

	''' <summary>
	'''  Overwrites all of the values of the array
	''' </summary>
	Public Overloads Sub SetValues(Segment As ArraySegment(Of Single), aUnit As eUnit)
		If Segment.Count = 0 Then
			Me.Resize(0, False)
			Exit Sub
		End If
		' When the units match, the segment is stored directly; otherwise it is first copied
		' so the caller's array is not converted in place.
		If aUnit = Unit.ID Then
			Me.Resize(Segment.Count, False)
			SetValues(Segment)
			Exit Sub
		End If
		Dim lfValues(Segment.Count - 1) As Single
		Array.Copy(Segment.Array, Segment.Offset, lfValues, 0, Segment.Count)
		If UnitConversion.ConvertArray(lfValues, aUnit, Unit.ID) Then
			SetValues(lfValues)
		End If
	End Sub

	''' <summary>
	''' Returns the Index element as a string WITH the current units applied.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Integer) As String
		' With units, the decimal count is NumberDecimalDigits, or the unit's count when that
		' is -1. Without units, -1 gives two decimals, e.g. 3.14159 becomes "3.14", and 3
		' gives the pattern "0.000".
		If HasUnits Then
			If Me.NumberDecimalDigits = -1 Then
				DisplayFormat.NumberDecimalDigits = Me.Unit.DecimalDigits
			Else
				DisplayFormat.NumberDecimalDigits = Me.NumberDecimalDigits
			End If
			Return GetValue(Index).ToString("n", DisplayFormat)
		Else
			If Me.NumberDecimalDigits = -1 Then
				Return GetValue(Index).ToString("0.00", System.Globalization.CultureInfo.CurrentCulture)
			Else
				Return GetValue(Index).ToString("0." & New String("0"c, NumberDecimalDigits), System.Globalization.CultureInfo.CurrentCulture)
			End If
		End If
	End Function

	''' <summary>
	''' Returns the Index element in the specified unit as a string.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Integer, ByVal aiUnitID As eUnit) As String
		Dim lfValue As Single
		If UnitConversion.ConvertScalar(Me.GetValue(Index), lfValue, Me.Unit.ID, aiUnitID) Then
			' The decimal count follows the target unit, not the stored one.
			DisplayFormat.NumberDecimalDigits = UnitConversion.Units(aiUnitID).DecimalDigits
			Return lfValue.ToString("n", DisplayFormat)
		End If
	End Function

	Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Single) _
		Implements System.Collections.Generic.IEnumerable(Of Single).GetEnumerator
		If Me.IsMapped Then
			Return New MMFSingleEnumerator(Me.moAccessor, Me.Length * 4)
		Else
			Return CType(Me.mfValues, IEnumerable(Of Single)).GetEnumerator
		End If
	End Function

	Private Function GetEnumeratorNonGeneric() As System.Collections.IEnumerator _
		Implements System.Collections.IEnumerable.GetEnumerator
		Return Me.GetEnumerator()
	End Function

	''' <summary>
	''' Resizes the array.
	''' </summary>
	''' <param name="aiLength">The new length.</param>
	''' <param name="abPreserve">If True the current contents of the array are 
	''' not lost: only default values are placed in additional elements.
	''' </param>
	Public Overloads Overrides Function Resize(ByVal aiLength As Integer,
											   ByVal abPreserve As Boolean) As Boolean
		Return Me.Resize(Of Single)(mfValues, aiLength, abPreserve)
	End Function

	''' <summary>
	''' Each entry of aiSortedIndexes is the source index for that target position; the values
	''' are gathered first and then written back as a whole.
	''' </summary>
	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
		If Me.Length = 0 Then Return
		SetValues(Me.GetValues(aiSortedIndexes))
	End Sub

End Class

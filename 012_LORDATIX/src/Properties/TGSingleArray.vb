Namespace Properties

''' <summary>
''' Single-precision array kept either in memory or in a memory-mapped file, using 4 bytes per
''' element.
''' </summary>
Public NotInheritable Class TGSingleArray
	Inherits IPropertyNumericArray
	Implements IEnumerable(Of Single)

#Region " Enumerations  "


#End Region ' Enumerations  

#Region " Event Handlers  "


#End Region ' Event Handlers  

#Region " Private Declarations  "
	Private mfValues() As Single
#End Region ' Private Declarations

#Region " Public Methods  "

	'Constructor
	''' <summary>
	''' Creates a new instance of TGSingleArray
	''' </summary>
	''' <param name="aiID">aiD for this property</param>
	''' <param name="asName">Name you prefer to use when referring to this property</param>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String)
		Me.New(aiID, asName, "")
	End Sub
	''' <summary>
	''' Creates a new mapped instance of TGSingleArray
	''' </summary>
	''' <param name="aiID">aiD for this property</param>
	''' <param name="asName">Name you prefer to use when referring to this property</param>
	''' <remarks>If the system runs out of memory, it will use the disk instead.</remarks>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String, asDiskMapPath As String)
		MyBase.ID = aiID
		MyBase.Name = asName
		MyBase.DataType = eDataType.DTSingleArray
		MyBase.IsArray = True
		MyBase.ElementByteSize = 4
		If String.IsNullOrEmpty(asDiskMapPath) Then
			' Without a disk map path the values stay in memory and no finalizer runs. Only mapped
			' instances keep their finalizer.
			GC.SuppressFinalize(Me)	'Keeps the garbage collector from calling the finalizer of this object
		Else
			MyBase.IsMapped = True
			msDiskMapPath = asDiskMapPath
		End If
		moReady.Push(True)
	End Sub


	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		mfValues = Nothing
	End Sub

	''' <summary>
	''' Returns the last value in the array, or zero if the array is empty.
	''' </summary>
	Public ReadOnly Property LastValue As Single
		Get
			' An empty array reports 0 instead of reading past the end.
			If MyBase.Length <> 0 Then Return GetValue(MyBase.UpperBound)
			Return 0
		End Get
	End Property

	''' <summary>
	''' Used to return a single value.
	''' </summary>
	''' <param name="Index">The array index of the value to return.</param>
	''' <returns></returns>
	Public Function GetValue(ByVal Index As Integer) As Single
		If MyBase.IsMapped Then
			Return moAccessor.ReadSingle(Index * 4)
		Else
			Return mfValues(Index)
		End If
	End Function
	''' <summary>
	''' Used to return a single value.
	''' </summary>
	''' <param name="Index">The array index of the value to return.</param>
	''' <returns></returns>
	Public Function GetValue(ByVal Index As Integer, ByVal aiUnitID As eUnit) As Single
		Dim lfValue As Single
		' If the conversion fails, the function returns the default value of 0.
		If ConvertUnit(GetValue(Index), lfValue, MyBase.Unit.ID, aiUnitID) Then Return lfValue
	End Function
	''' <summary>
	''' Copies the contents of this array to the specified target array
	''' </summary>
	''' <param name="afTargetArray">The array to copy to.</param>
	''' <param name="aiTargetIndex">This value will be added the the index for the
	''' values being copied. If zero, then the first value will be placed at afTargetArray(0)</param>
	''' <remarks>This method provides a way to copy this array's contents space
	''' to a managed array without having to resize it. The array should already be sized to
	''' accept the contents of this array.</remarks>
	Public Sub CopyTo(ByVal afTargetArray() As Single, ByVal aiTargetIndex As Integer)
		If MyBase.IsMapped Then
			moAccessor.ReadArray(0, afTargetArray, aiTargetIndex, MyBase.Length)
		Else
			Array.Copy(mfValues, 0, afTargetArray, aiTargetIndex, MyBase.Length)
		End If
	End Sub
	Public Sub CopyTo(ByVal aoTarget As IO.Stream)
		If MyBase.Length = 0 Then Exit Sub
		If MyBase.IsMapped Then
			Try
				moMMFStream.Seek(0, IO.SeekOrigin.Begin)
				moMMFStream.CopyTo(aoTarget)
			Catch ex As Exception
				' The file is probably too large to fit in memory. 
				Throw
			End Try
		Else
			Dim lySource() As Byte = Nothing
			Array.Resize(lySource, MyBase.Length * 4)
			Buffer.BlockCopy(mfValues, 0, lySource, 0, lySource.Length)
			aoTarget.Write(lySource, 0, lySource.Length)
			lySource = Nothing
		End If

	End Sub

	''' <summary>
	''' Used to locate the array index location closest to the value assigned to afValue
	''' </summary>
	''' <param name="afValue">The value for which to find the nearest index</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function FindNearestIndex(ByVal afValue As Single) As Integer
		Dim lbDescending As Boolean
		Dim lafValues() As Single = GetValues()
		' A descending array is reversed so that Array.BinarySearch can work on ascending data.
		' The index found is mapped back at the end.
		If lafValues.First > lafValues.Last Then
			lbDescending = True
			Array.Reverse(lafValues)
		End If


		Dim liResults As Integer = Array.BinarySearch(lafValues, afValue)

		If liResults < 0 Then
			' A negative result is the complement of the insertion point. Xor -1 recovers it. For
			' example, searching 4 in {1,3,7} gives -3, which becomes 2.
			liResults = liResults Xor -1
			If liResults >= MyBase.Length Then
				' Values beyond the last element clamp to the last index.
				liResults = MyBase.UpperBound
			Else
				' The lower neighbour is chosen only when it is strictly closer. For example,
				' searching 4 in {1,3,7} picks index 1, while an exact midpoint such as 5 keeps
				' the upper index 2.
				If liResults <> 0 AndAlso Math.Abs(lafValues(liResults) - afValue) > Math.Abs(afValue - lafValues(liResults - 1)) Then liResults -= 1
			End If
		End If
		lafValues = Nothing
		' An index i in the reversed copy is UpperBound - i in the stored order.
		If lbDescending Then liResults = MyBase.UpperBound - liResults
		Return liResults
	End Function
	''' <summary>
	''' Used to return all values in this array.
	''' </summary>
	''' <returns></returns>
	Public Overloads Function GetValues() As Single()
		If MyBase.Length = 0 Then Return {}
		Dim lfValues(MyBase.UpperBound) As Single
		If MyBase.IsMapped Then
			Dim lyValues() As Byte = Nothing
			' The mapped data is read as raw bytes through the stream and then block-copied into
			' the Single array.
			ReDim lyValues(MyBase.Length * MyBase.ElementByteSize - 1)
			moMMFStream.Seek(0, IO.SeekOrigin.Begin)
			moMMFStream.Read(lyValues, 0, MyBase.Length * MyBase.ElementByteSize)
			Buffer.BlockCopy(lyValues, 0, lfValues, 0, MyBase.Length * MyBase.ElementByteSize)
			lyValues = Nothing
		Else
			mfValues.CopyTo(lfValues, 0)
		End If
		Return lfValues
	End Function

	''' <summary>
	''' Used to return all values from aiStartIndex to the end of the array.
	''' </summary>
	''' <returns></returns>
	Public Overloads Function GetValues(ByVal aiStartIndex As Integer) As Single()
		' The range runs from aiStartIndex to the last element, inclusive.
		Return GetValues(aiStartIndex, MyBase.UpperBound)
	End Function

	Public Overloads Function GetValues(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer) As Single()
		If MyBase.Length = 0 Then Return {}
		' The stop index is inclusive, so the result holds stop - start + 1 values.
		Dim lfValues(aiStopIndex - aiStartIndex) As Single

		If MyBase.IsMapped Then
			moAccessor.ReadArray(aiStartIndex * 4, lfValues, 0, lfValues.Length)
		Else
			Array.Copy(mfValues, aiStartIndex, lfValues, 0, lfValues.Length)
		End If
		Return lfValues

	End Function

	''' <summary>
	''' Used to convert and return all values in this array.
	''' </summary>
	''' <param name="aiUnitID">Units to convert to.</param>
	''' <returns></returns>
	Public Overloads Function GetValues(ByVal aiUnitID As eUnit) As Single()
		' NoUnits returns the stored values without converting them.
		If aiUnitID = eUnit.NoUnits Then Return GetValues()
		Dim lafValues() As Single = GetValues()
		If ConvertUnitArray(lafValues, lafValues, MyBase.Unit, aiUnitID, False) Then Return lafValues
		' If the conversion fails, an empty array is returned, not Nothing.
		Return {}
	End Function
	Public Overloads Function GetValues(aiStartIndex As Integer, aiStopIndex As Integer, ByVal aiUnitID As eUnit) As Single()
		Dim lfValues() As Single = Me.GetValues(aiStartIndex, aiStopIndex)
		' If the conversion fails, the function returns Nothing.
		If ConvertUnitArray(lfValues, lfValues, MyBase.Unit, aiUnitID, False) Then Return lfValues
	End Function

	''' <summary>
	''' Used to return all values in this array using the specified units
	''' </summary>
	''' <returns></returns>
	Public Overloads Function GetValues(ByVal aoUnit As Unit) As Single()

		' A Nothing unit returns the stored values without converting them.
		If aoUnit Is Nothing Then Return GetValues()
		Return GetValues(aoUnit.ID)

	End Function
	''' <summary>
	''' Used to retrieve specified items from this array.
	''' </summary>
	''' <param name="aiIndexes">An array of item indexes to retrieve.</param>
	''' <param name="aiUnitID">The units to convert the retrieved values to.</param>
	''' <returns>The values at the requested indexes.</returns>
	''' <remarks>The length of the returned array will be equal to the length of 
	''' the list of requested indexes.</remarks>
	Public Overloads Function GetValues(ByVal aiIndexes() As Integer, ByVal aiUnitID As eUnit) As Single()
		If MyBase.Length = 0 Then Return {}
		Dim lafResults() As Single
		Array.Resize(lafResults, aiIndexes.Length)

		If MyBase.IsMapped Then
			' Up to this many indexes, each value is read from the file on its own. Above it, the
			' whole file is read once into memory and indexed there.
			If aiIndexes.Length < 900000 Then
				For i As Integer = 0 To aiIndexes.Length - 1
					lafResults(i) = moAccessor.ReadSingle(aiIndexes(i) * 4)
				Next
			Else
				Dim lfValues(MyBase.UpperBound) As Single
				moAccessor.ReadArray(0, lfValues, 0, MyBase.Length)
				For i As Integer = 0 To aiIndexes.Length - 1
					lafResults(i) = CSng(lfValues(aiIndexes(i)))
				Next
				lfValues = Nothing
			End If
		Else
			For i As Integer = 0 To aiIndexes.Length - 1
				lafResults(i) = mfValues(aiIndexes(i))
			Next
		End If

		' The conversion runs only when the requested unit differs from the stored unit.
		If MyBase.Unit.ID <> aiUnitID Then Call ConvertUnitArray(lafResults, lafResults, MyBase.Unit.ID, aiUnitID, False)

		Return lafResults

	End Function
	''' <summary>
	''' Used to retrieve specified items from this array.
	''' </summary>
	''' <param name="aiIndexes">An array of item indexes to retrieve.</param>
	''' <returns>The values at the requested indexes.</returns>
	''' <remarks>The length of the returned array will be equal to the length of 
	''' the list of requested indexes.</remarks>
	Public Overloads Function GetValues(ByVal aiIndexes() As Integer) As Single()
		If MyBase.Length = 0 Then Return {}
		Dim lafResults() As Single
		Array.Resize(lafResults, aiIndexes.Length)

		If MyBase.IsMapped Then
			If aiIndexes.Length < 500000 Then
				For i As Integer = 0 To aiIndexes.Length - 1
					lafResults(i) = moAccessor.ReadSingle(aiIndexes(i) * MyBase.ElementByteSize)
				Next
			Else
				Dim lfValues() As Single = GetValues()
				moAccessor.ReadArray(0, lfValues, 0, MyBase.Length)
				For i As Integer = 0 To aiIndexes.Length - 1
					lafResults(i) = CSng(lfValues(aiIndexes(i)))
				Next
				lfValues = Nothing
			End If
		Else
			For i As Integer = 0 To aiIndexes.Length - 1
				lafResults(i) = mfValues(aiIndexes(i))
			Next
		End If
		Return lafResults
	End Function
	''' <summary>
	''' Performs binary search to locate the index of the element matching the value passed in afValue.
	''' </summary>
	''' <param name="afValue">The value to match.</param>
	''' <returns>The index of the nearest matching value.</returns>
	Public Overloads Function BinarySearchStandard(ByVal afValue As Single) As Integer
		' An empty array throws instead of returning an index.
		If MyBase.Length = 0 Then Throw New ArgumentNullException(NameOf(afValue))
		Dim liMin As Integer = 0
		Dim liMax As Integer = MyBase.UpperBound
		While liMin <= liMax
			' The / operator is floating-point division and CInt rounds halves to even, so for 0
			' to 3 the midpoint is 2. It always stays between liMin and liMax.
			Dim liMid As Integer = CInt(liMin + (liMax - liMin) / 2)
			Dim liCompare As Integer = afValue.CompareTo(Me.GetValue(liMid))
			If liCompare = 0 Then Return liMid
			If liCompare < 0 Then
				liMax = liMid - 1
			Else
				liMin = liMid + 1
			End If
		End While
		' When there is no exact match, this is the insertion point, from 0 to Length. It is never
		' negative.
		Return liMin
	End Function
	''' <summary>
	''' Performs binary reach to locate the index of the element matching the value passed in afValue.
	''' </summary>
	''' <param name="afValue">The value to match.</param>
	''' <returns>The index of the nearest matching value.</returns>
	''' <remarks></remarks>
	Public Overloads Function BinarySearch(ByVal afValue As Single) As Integer

		Dim liResults = BinarySearchStandard(afValue)
		If liResults < 0 Then liResults = Not liResults
		Dim lfLess, lfAct, lfMore As Single
		' For an inner index, the closest of the three neighbours wins. Ties keep the index found
		' by the search.
		If liResults > 0 AndAlso liResults < MyBase.UpperBound Then
			lfLess = CSng(Math.Abs(afValue - Me.GetValue(liResults - 1)))
			lfAct = CSng(Math.Abs(afValue - Me.GetValue(liResults)))
			lfMore = CSng(Math.Abs(afValue - Me.GetValue(liResults + 1)))
			If lfLess < lfAct And lfLess < lfMore Then
				Return liResults - 1
			ElseIf lfAct < lfLess And lfAct < lfMore Then
				Return liResults
			ElseIf lfMore < lfLess And lfMore < lfAct Then
				Return liResults + 1
			Else
				Return liResults
			End If
		ElseIf liResults = 0 AndAlso MyBase.Length > 1 Then
			lfMore = Math.Abs(afValue - Me.GetValue(liResults + 1))
			lfAct = Math.Abs(afValue - Me.GetValue(liResults))
			If lfMore < lfAct Then
				Return liResults + 1
			Else
				Return liResults
			End If
		ElseIf liResults = MyBase.UpperBound AndAlso MyBase.Length > 1 Then
			lfLess = Math.Abs(afValue - Me.GetValue(liResults - 1))
			lfAct = Math.Abs(afValue - Me.GetValue(liResults))
			If lfLess < lfAct Then
				Return liResults - 1
			Else
				Return liResults
			End If
		ElseIf liResults = MyBase.Length Then
			Return MyBase.UpperBound
		End If
	End Function
	Public Sub Reverse()
		If MyBase.Length = 0 Then Exit Sub
		If MyBase.IsMapped Then
			' Mapped data is reversed through a managed copy and written back as a whole array.
			Dim lfValues() As Single = Me.GetValues
			Array.Reverse(lfValues)
			Me.SetValues(lfValues)
			lfValues = Nothing
		Else
			Array.Reverse(mfValues)
		End If
	End Sub

	''' <summary>
	''' Used to change the unit designation for this property.
	''' </summary>
	''' <param name="aiNewUnit">New units.</param>
	''' <param name="abConvert">Specify true to convert values to the new units..</param>
	Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)

		' The values are converted before MyBase.SetUnit, so MyBase.Unit is still the source unit
		' here.
		If abConvert AndAlso MyBase.Length > 0 Then
			Dim lfNewValues() As Single
			ReDim lfNewValues(MyBase.UpperBound)
			If MyBase.IsMapped Then
				' mfValues serves as a temporary buffer for mapped data and is set back to Nothing
				' afterwards.
				mfValues = GetValues()
				If ConvertUnitArray(mfValues, lfNewValues, MyBase.Unit, aiNewUnit, True) Then
					SetValues(lfNewValues)
				End If
				mfValues = Nothing
			Else
				If ConvertUnitArray(mfValues, lfNewValues, MyBase.Unit, aiNewUnit, True) Then
					mfValues = lfNewValues
				End If
			End If
			lfNewValues = Nothing
		End If
		MyBase.SetUnit(aiNewUnit)

	End Sub
	''' <summary>
	''' Add elements to the end of the array. Resizes preserving existing data.
	''' </summary>
	''' <param name="Values"></param>
	''' <remarks>It is more efficient to predefine the array and use the SetValues() method to initially populate it.</remarks>
	Public Overloads Sub Add(ByVal Values() As Single)
		Me.Add(mfValues, Values)
	End Sub

	''' <summary>
	''' Used to update a single value in the array.
	''' </summary>
	''' <param name="Value">New value.</param>
	''' <param name="Index">The array index of the value to modify.</param>
	''' <remarks></remarks>
	Public Sub SetValue(ByVal Value As Single, ByVal Index As Integer)
		If MyBase.IsMapped Then
			moAccessor.Write(Index * 4, Value)
		Else
			mfValues(Index) = Value
		End If
		MyBase.OnArrayValueChanged(Index)
	End Sub
	''' <summary>
	''' Used to update a single value in the array.
	''' </summary>
	''' <param name="Value">New value.</param>
	''' <param name="Index">The array index of the value to modify.</param>
	''' <param name="aiUnit">Units of measure.</param>
	''' <remarks></remarks>
	Public Sub SetValue(ByVal Value As Single, ByVal Index As Integer, ByVal aiUnit As eUnit)
		Dim lfValue As Single
		If ConvertUnit(Value, lfValue, aiUnit, MyBase.Unit) Then SetValue(lfValue, Index)

	End Sub
	''' <summary>
	''' Used to update the entire array.
	''' </summary>
	''' <param name="Values">New values. If the array is mapped to disk then the array
	''' returned by GetValues() should be modified before calling this method.</param>
	''' <remarks></remarks>
	Public Overloads Sub SetValues(ByVal Values() As Single)
		Resize(Values.Length, False)
		SetValues(Values, 0)
	End Sub
	''' <summary>
	''' Used to update the entire array.
	''' </summary>
	''' <param name="Values">New values. If the array is mapped to disk then the array
	''' returned by GetValues() should be modified before calling this method.</param>
	''' <remarks></remarks>
	Public Overloads Sub SetValues(ByVal Values() As Single, aiTargetIndex As Integer)
		Me.SetValues(mfValues, Values, aiTargetIndex)
	End Sub
	''' <summary>
	''' Used to update the entire array.
	''' </summary>
	''' <param name="Values">New values. If the array is mapped to disk then the array
	''' returned by GetValues() should be modified before calling this method.</param>
	''' <param name="aiUnit">Units of measure.</param>
	''' <remarks></remarks>
	Public Overloads Sub SetValues(ByVal Values() As Single, ByVal aiUnit As eUnit)
		' The converted values are built in a separate buffer first. For a mapped array, that buffer
		' is written to the file; otherwise it replaces mfValues.
		Dim lfNewValues(Values.GetUpperBound(0)) As Single
		If ConvertUnitArray(Values, lfNewValues, aiUnit, MyBase.Unit, True) Then
			If MyBase.IsMapped Then
				SetValues(lfNewValues)
			Else
				mfValues = lfNewValues
			End If
			' The length and the change event are applied only after a successful conversion.
			MyBase.Length = Values.Length
			MyBase.OnArrayValueChanged(-1)
		End If
	End Sub
	Public Overloads Sub SetValues(Values() As Byte)
		' The element count is the byte count divided by 4. For example, 12 bytes give 3 values.
		MyBase.Length = Values.Length \ 4
		If MyBase.IsMapped Then
			Resize(MyBase.Length, False)
			If MyBase.Length Then
				moAccessor.WriteArray(Of Byte)(0, Values, 0, Values.Length)
			End If
		Else
			mfValues = New Single(MyBase.UpperBound) {}
			Buffer.BlockCopy(Values, 0, mfValues, 0, Values.Length)
		End If
		MyBase.OnArrayValueChanged(-1)
	End Sub

	''' <summary>
	''' Read array values from a stream
	''' </summary>
	''' <param name="aoStream">The stream supplied</param>
	''' <param name="aiByteLength">Contains the number of bytes being added</param>
	''' <remarks></remarks>
	Friend Overloads Sub SetValues(aoStream As IO.Stream, ByVal aiByteLength As Integer)
		' A zero byte count clears the array without raising a change event.
		If aiByteLength = 0 Then
			Resize(0, False)
			Exit Sub
		End If
		' The length is saved first so that a failed read puts the array back to its former
		' length.
		Dim liOriginalLength As Integer = MyBase.Length
		Resize(aiByteLength \ 4, False)
		If MyBase.IsMapped Then
			If MyBase.WriteToMemoryMappedFile(aoStream, aiByteLength) Then
				OnArrayValueChanged(-1)
			Else
				Resize(liOriginalLength, False)
			End If
		Else
			Dim lyValues(aiByteLength - 1) As Byte
			Dim liRead As Integer = 0
			Do While liRead < aiByteLength
				Dim liCount As Integer = aoStream.Read(lyValues, liRead, aiByteLength - liRead)
				If liCount = 0 Then Exit Do
				liRead += liCount
			Loop
			Try
				If liRead < aiByteLength Then Throw New IO.EndOfStreamException()
				Buffer.BlockCopy(lyValues, 0, mfValues, 0, aiByteLength)
				OnArrayValueChanged(-1)
			Catch ex As Exception
				Resize(liOriginalLength, False)
			End Try
			lyValues = Nothing
		End If
	End Sub

#End Region ' Public Methods

#Region " Formatting Methods	"

	''' <summary>
	''' Used to convert a single value to it's string representation
	''' </summary>
	''' <param name="Index">The array index of the value to convest.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overloads Function ToString(ByVal Index As Integer) As String
		If HasUnits Then
			If NumberDecimalDigits = -1 Then
				' A NumberDecimalDigits of -1 means the unit's DecimalDigits decides the
				' precision.
				DisplayFormat.NumberDecimalDigits = Me.Unit.DecimalDigits
			Else
				DisplayFormat.NumberDecimalDigits = NumberDecimalDigits
			End If
			Return GetValue(Index).ToString("n", DisplayFormat)
		Else
			If NumberDecimalDigits = -1 Then
				' Without units, a fixed pattern is used with no group separators. The default is
				' two decimals.
				Return GetValue(Index).ToString("0.00", System.Globalization.CultureInfo.CurrentCulture)
			Else
				' For example, a NumberDecimalDigits of 3 builds the pattern "0.000".
				Return GetValue(Index).ToString("0." & New String("0"c, NumberDecimalDigits), System.Globalization.CultureInfo.CurrentCulture)
			End If
		End If

	End Function
	''' <summary>
	''' Used to convert a single value to it's string representation
	''' </summary>
	''' <param name="Index">The array index of the value to convest.</param>
	''' <param name="aiUnitID">Units to convert to.</param>
	''' <returns></returns>
	Public Overloads Function ToString(ByVal Index As Integer, ByVal aiUnitID As eUnit) As String
		Dim lfValue As Single
		If ConvertUnit(GetValue(Index), lfValue, MyBase.Unit.ID, aiUnitID) Then
			' The decimals follow the target unit, not the stored unit. If the conversion fails,
			' the function returns Nothing.
			DisplayFormat.NumberDecimalDigits = UnitConversion.Unit(aiUnitID).DecimalDigits
			Return lfValue.ToString("n", DisplayFormat)
		End If
	End Function

#End Region ' Formatting Methods

#Region " Public Enumerator "

	'''<Summary>Support For Each enumeration of the File.</Summary>
	Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Single) Implements System.Collections.Generic.IEnumerable(Of Single).GetEnumerator

		If MyBase.IsMapped Then
			Return New MMFSingleEnumerator(moAccessor, MyBase.Length * 4)
		Else
			Return CType(mfValues, IEnumerable(Of Single)).GetEnumerator
		End If
	End Function

	Private Overloads Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return Me.GetEnumerator()
	End Function

#End Region ' Public Enumerator

#Region " Maintenance Methods "

	''' <summary>
	''' Used to update the length and upper bound of the array.
	''' </summary>
	''' <param name="aiLength">New array length.</param>
	''' <param name="abPreserve">Set true to preserve the content of the array.</param>
	''' <remarks></remarks>
	Public Overrides Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean
		Return MyBase.Resize(mfValues, aiLength, abPreserve)
	End Function

	''' <summary>
	''' Each entry of aiSortedIndexes is the old index of the value that moves to that position. For
	''' example, values {3,1,2} with indexes {1,2,0} become {1,2,3}.
	''' </summary>
	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
		If MyBase.Length = 0 Then Exit Sub
		Dim lafSortedValues() As Single = Me.GetValues(aiSortedIndexes)
		Me.SetValues(lafSortedValues)
		lafSortedValues = Nothing
	End Sub

#End Region ' Maintenance Methods

End Class
End Namespace

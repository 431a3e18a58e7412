Namespace Properties

	''' <summary>
	''' Fixed-width integer array kept either in a managed array or in a memory-mapped file. Every
	''' mapped read and write uses a byte offset of index * 4.
	''' </summary>
	Public NotInheritable Class TGInt32Array
		Inherits IPropertyNumericArray
		Implements IEnumerable(Of Integer)

#Region " Event Handlers  "

#End Region ' Event Handlers  "

#Region " Private Declarations  "
		''' <summary>
		''' Starts as an empty array, not Nothing, so in-memory reads and copies work before any
		''' value is set.
		''' </summary>
		Private miValues(-1) As Integer
#End Region ' Private Declarations

#Region " Public Methods  "

		''' <summary>
		''' Creates a new instance of TGInt32Array
		''' </summary>
		''' <param name="aiID">Usually passed by a defined enumeration.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal aiID As Integer)
			Me.New(aiID, "")
		End Sub
		''' <summary>
		''' Creates a new instance of TGInt32Array
		''' </summary>
		''' <param name="aiID">Usually passed by a defined enumeration.</param>
		''' <param name="asName">The name may be the same or different from the Id.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal aiID As Integer, asName As String)

			MyBase.ID = aiID
			MyBase.Name = asName
			MyBase.DataType = eDataType.DTInt32Array
			MyBase.IsArray = True
			moReady.Push(True)

		End Sub

		''' <summary>
		''' Creates a new mapped instance of TGInt32Array
		''' </summary>
		''' <param name="aiID">Usually passed by a defined enumeration.</param>
		''' <param name="asName">The name may be the same or different from the Id.</param>
		''' <remarks>If the system runs out of memory, it will use the disk instead.</remarks>
		Public Sub New(ByVal aiID As Integer, asName As String, asDiskMapPath As String)
			MyBase.ID = aiID
			MyBase.Name = asName
			MyBase.DataType = eDataType.DTInt32Array
			MyBase.IsArray = True
			MyBase.ElementByteSize = 4
			If String.IsNullOrEmpty(asDiskMapPath) Then
				' Without a disk map path the values stay in memory and no finalizer runs. Only
				' mapped instances keep their finalizer.
				GC.SuppressFinalize(Me)	'Keeps the garbage collector from calling the finalizer of this object
			Else
				MyBase.IsMapped = True
				msDiskMapPath = asDiskMapPath
			End If
			moReady.Push(True)
		End Sub

		''' <summary>
		''' The base cleanup runs first, then the managed buffer is released.
		''' </summary>
		Protected Overrides Sub Dispose(disposing As Boolean)
			MyBase.Dispose(disposing)
			miValues = Nothing
		End Sub

		''' <summary>
		''' Used to return a single value.
		''' </summary>
		''' <param name="Index">The array index of the value to return.</param>
		''' <returns></returns>
		Public Function GetValue(Index As Integer) As Integer
			If MyBase.IsMapped Then
				Return moAccessor.ReadInt32(Index * 4)
			End If
			Return miValues(Index)
		End Function
		''' <summary>
		''' Used to return an array of values.
		''' </summary>
		''' <returns></returns>
		Public Overloads Function GetValues() As Integer()
			' An empty property returns a new zero-length array, never Nothing.
			If MyBase.Length = 0 Then Return {}
			Dim liValues(MyBase.UpperBound) As Integer
			If MyBase.IsMapped Then
				moAccessor.ReadArray(Of Integer)(0, liValues, 0, MyBase.Length)
			Else
				miValues.CopyTo(liValues, 0)
			End If
			Return liValues
		End Function
		''' <summary>
		''' Used to retrieve specified items from this array.
		''' </summary>
		''' <param name="aiIndexes">An array of item indexes to retrieve.</param>
		''' <returns>The values at the requested indexes.</returns>
		''' <remarks>The length of the returned array will be equal to the length of 
		''' the list of requested indexes.</remarks>
		Public Overloads Function GetValues(ByVal aiIndexes() As Integer) As Integer()
			' The result has one entry per requested index, in request order. Duplicate indexes
			' are allowed and give repeated values.
			If MyBase.Length = 0 Then Return {}
			Dim liResults() As Integer
			Array.Resize(liResults, aiIndexes.Length)

			If MyBase.IsMapped Then
				' Up to this many indexes, each value is read from the file on its own. Above it,
				' the whole file is read once into memory and indexed there.
				If aiIndexes.Length < 900000 Then
					For i As Integer = 0 To aiIndexes.Length - 1
						liResults(i) = moAccessor.ReadInt32(aiIndexes(i) * 4)
					Next
				Else
					Dim liValues(MyBase.UpperBound) As Integer
					moAccessor.ReadArray(Of Integer)(0, liValues, 0, MyBase.Length)
					For i As Integer = 0 To aiIndexes.Length - 1
						liResults(i) = CInt(liValues(aiIndexes(i)))
					Next
					liValues = Nothing
				End If
			Else
				For i As Integer = 0 To aiIndexes.Length - 1
					liResults(i) = CInt(miValues(aiIndexes(i)))
				Next
			End If
			Return liResults
		End Function

		''' <summary>
		'''     Used to retrieve a range of values
		''' </summary>
		''' <param name="aiStartIndex"> Start Index </param>
		''' <param name="aiStopIndex"> Length of number of elements to retrieve </param>
		''' <returns> Retrieves a subset of the elements in this array </returns>
		''' <remarks> </remarks>
		Public Overloads Function GetValues(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer) As Integer()
			If MyBase.Length = 0 Then Return {}
			' The stop index is inclusive. For example, start 2 and stop 5 return 4 values.
			Dim liResults(aiStopIndex - aiStartIndex) As Integer
			If MyBase.IsMapped Then
				moAccessor.ReadArray(Of Integer)(aiStartIndex * 4, liResults, 0, liResults.Length)
			Else
				Array.Copy(miValues, aiStartIndex, liResults, 0, liResults.Length)
			End If
			Return liResults
		End Function



		''' <summary>
		''' Copies the contents of this array to the specified target array
		''' </summary>
		''' <param name="aiTargetArray">The array to copy to.</param>
		''' <param name="aiTargetIndex">This value will be added the the index for the
		''' values being copied. If zero, then the first value will be placed at aiTargetArray(0)</param>
		''' <remarks>This method provides a way to copy this array's contents space
		''' to a managed array without having to resize it. The array should already be sized to
		''' accept the contents of this array.</remarks>
		Public Sub CopyTo(ByVal aiTargetArray() As Integer, ByVal aiTargetIndex As Integer)
			If MyBase.IsMapped Then
				moAccessor.ReadArray(Of Integer)(0, aiTargetArray, aiTargetIndex, MyBase.Length)
			Else
				Array.Copy(miValues, 0, aiTargetArray, aiTargetIndex, MyBase.Length)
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
				' The byte count is the element count times 4. For example, 3 values give 12
				' bytes, copied raw in machine byte order.
				Array.Resize(lySource, MyBase.Length * 4)
				Buffer.BlockCopy(miValues, 0, lySource, 0, lySource.Length)
				aoTarget.Write(lySource, 0, lySource.Length)
				lySource = Nothing
			End If

		End Sub
		''' <summary>
		''' Add elements to the end of the array. Resizes preserving existing data.
		''' </summary>
		''' <param name="Values"></param>
		''' <remarks>It is more efficient to predefine the array and use the SetValues() method to initially populate it.</remarks>
		Public Overloads Sub Add(ByVal Values() As Integer)
			Me.Add(miValues, Values)
		End Sub
		''' <summary>
		''' Used to update a single value in the array.
		''' </summary>
		''' <param name="Value">New value.</param>
		''' <param name="Index">The array index of the value to modify.</param>
		''' <remarks></remarks>
		Public Sub SetValue(ByVal Value As Integer, Index As Integer)
			If MyBase.IsMapped Then
				moAccessor.Write(Index * 4, CType(Value, Int32))
			Else
				miValues(Index) = Value
			End If

			MyBase.OnArrayValueChanged(Index)
		End Sub
		''' <summary>
		''' Used to update the entire array.
		''' </summary>
		''' <param name="Values">New values. If the array is mapped to disk then the array
		''' returned by GetValues() should be modified before calling this method.</param>
		''' <remarks></remarks>
		Public Overloads Sub SetValues(ByVal Values() As Integer)
			' Nothing and an empty array both clear the property and still raise a whole-array
			' change (-1).
			If Values Is Nothing OrElse Values.Length = 0 Then
				Resize(0, False)
				MyBase.OnArrayValueChanged(-1)
			Else
				Resize(Values.Length, False)
				SetValues(Values, 0)
			End If

		End Sub
		Public Overloads Sub SetValues(ByVal Segment As ArraySegment(Of Integer))
			If Segment.Count = 0 Then
				Resize(0, False)
				MyBase.OnArrayValueChanged(-1)
			Else
				Resize(Segment.Count, False)
				Me.SetValues(miValues, Segment, 0)
			End If

		End Sub

		Public Overloads Sub SetValues(Values() As Integer, aiTargetIndex As Integer)
			Me.SetValues(miValues, Values, aiTargetIndex)
		End Sub

		Public Overloads Sub SetValues(Values() As Byte)
			' The element count is the byte count divided by 4. For example, 12 bytes give 3
			' values.
			MyBase.Length = Values.Length \ 4
			If MyBase.IsMapped Then
				Resize(MyBase.Length, False)
				' A nonzero Length converts to True here, so nothing is written for an empty
				' buffer.
				If MyBase.Length Then moAccessor.WriteArray(Of Byte)(0, Values, 0, Values.Length)
			Else
				miValues = New Integer(MyBase.UpperBound) {}
				Buffer.BlockCopy(Values, 0, miValues, 0, Values.Length)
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
			Dim liOriginalLength As Integer = Length
			Resize(aiByteLength \ 4, False)
			If IsMapped Then
				If WriteToMemoryMappedFile(aoStream, aiByteLength) Then
					OnArrayValueChanged(-1)
				Else
					Resize(liOriginalLength, False)
				End If
			Else
				Dim lyValues(aiByteLength - 1) As Byte
				Dim liRead As Integer = 0
				Dim liCount As Integer
				Do
					liCount = aoStream.Read(lyValues, liRead, aiByteLength - liRead)
					liRead += liCount
				Loop While liCount > 0 AndAlso liRead < aiByteLength
				Try
					If liRead < aiByteLength Then Throw New IO.EndOfStreamException()
					Buffer.BlockCopy(lyValues, 0, miValues, 0, aiByteLength)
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
			' Whole numbers are shown with group separators and no decimals.
			DisplayFormat.NumberDecimalDigits = 0
			Return GetValue(Index).ToString("n", DisplayFormat)
		End Function

#End Region ' Formatting Methods

#Region " Public Enumerator "

		'''<Summary>Support For Each enumeration of the File.</Summary>
		Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Integer) Implements System.Collections.Generic.IEnumerable(Of Integer).GetEnumerator

			If MyBase.IsMapped Then
				' The enumerator is given the byte length of the data, not the element count.
				Return New MMFInt32Enumerator(moAccessor, MyBase.Length * 4)
			Else
				Return CType(miValues, IEnumerable(Of Integer)).GetEnumerator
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
			Return MyBase.Resize(miValues, aiLength, abPreserve)
		End Function

		''' <summary>
		''' Each entry of aiSortedIndexes is the old index of the value that moves to that position.
		''' For example, values {30,10,20} with indexes {1,2,0} become {10,20,30}.
		''' </summary>
		Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
			If MyBase.Length = 0 Then Exit Sub
			Dim liSortedValues() As Integer = Me.GetValues(aiSortedIndexes)
			Me.SetValues(liSortedValues)
			liSortedValues = Nothing
		End Sub
#End Region ' Maintenance Methods


	End Class
End Namespace

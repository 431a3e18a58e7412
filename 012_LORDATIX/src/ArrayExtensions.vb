''' <summary>
''' Contains methods to simplify operations on arrays
''' </summary>
''' <remarks>
''' Two methods that allow the manipulation of values in a one-dimensional array based on values
''' in another array.
''' 
''' <example>
''' <code>
''' Public Class SetAllValuesExample
'''     Public Shared Sub Run()
'''         Dim aoArray(99) as String
'''         SetAllValues(aoArray, "This is the value")
'''
'''         'Iterate through the array and print the contents to the screen
'''         For Each asValue As String in aoArray
'''             Console.WriteLine(asValue)
'''         Next
'''     End Sub
''' End Class
''' 
''' Public Class SetValuesExample
'''     Public Shared Sub Run()
'''         Dim aoArray(99) as String
'''         Dim aoIndexes(23) as Integer
'''         For liIndex As Integer = 0 to 23
'''             aoIndexes(liIndex) = liIndex * 2
'''         Next
'''
'''         ' Return the values stored in the even elements of 
'''         ' the original array.
'''         Dim aoValues as String()
'''         aoValues = GetValues(aoArray, aoIndexes)
'''
'''         ' Iterate throughthe array and print the contents to the screen.
'''         For Each asValue As String in aoValues
'''             Console.WriteLine(asValue)
'''         Next
'''     End Sub
''' End Class
''' </code>
''' </example>
''' </remarks>
Public Module ArrayExtensions

	''' <summary>
	''' Allow user to set all values to specified value or object
	''' </summary>
	''' <typeparam name="T">Object type.</typeparam>
	''' <param name="aoArray">Target array.</param>
	''' <param name="aoValue">Value to place into array</param>
	Public Sub SetAllValues(Of T)(ByVal aoArray() As T, ByVal aoValue As T)

		' For a reference type every slot receives the same object, not a copy, so a change
		' made through one slot shows in all of them. A Nothing array throws here.
		For liIndex As Integer = 0 To aoArray.Length - 1
			aoArray(liIndex) = aoValue
		Next

	End Sub

	''' <summary>
	''' Allow user to set all values to specified value or object for
	''' a specified range of indexes (inclusve).
	''' </summary>
	''' <typeparam name="T">Object type.</typeparam>
	''' <param name="aoArray">Target array.</param>
	''' <param name="aoValue">Value to place into array.</param>
	''' <param name="aiStartIndex">Array zero-based start index.</param>
	''' <param name="aiStopIndex">
	''' Array zero-based stop index.
	''' </param>
	Public Sub SetAllValues(Of T)(ByVal aoArray() As T, ByVal aoValue As T, ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer)

		' Both bounds are inclusive. If aiStopIndex is below aiStartIndex nothing is written,
		' and a bound outside the array throws after any earlier slots have been set.
		For liIndex As Integer = aiStartIndex To aiStopIndex
			aoArray(liIndex) = aoValue
		Next

	End Sub

	''' <summary>
	''' Copy values from an array to another array based on another array holding index values.
	''' </summary>
	''' <typeparam name="T">Object type.</typeparam>
	''' <param name="aoArray">Source array.</param>
	''' <param name="aoIndexes">Array with index values of array to be copied.</param>
	''' <returns>Array.</returns>
	''' <remarks>
	''' <para>This allows one to extract a subset (or group) of values from an array,
	''' based on that subset being represented by values stored in another array.</para>
	''' <para>Example: Extract values from a one-dimensional array where those values are
	''' stored within the odd elements of the original array. This method would be called
	''' with the original array, the second array containing index values to the original
	''' array pointing to the odd elements.</para>
	''' </remarks>
	''' <example>
	''' <code>
	''' Public Class SetAllValuesExample
	'''     Public Shared Sub Run()
	'''         Dim aoArray(99) as String
	'''         SetAllValues(aoArray, "This is the value")
	'''
	'''         'Iterate through the array and print the contents to the screen
	'''         For Each asValue As String in aoArray
	'''             Console.WriteLine(asValue)
	'''         Next
	'''     End Sub
	''' End Class
	''' 
	''' Public Class SetValuesExample
	'''     Public Shared Sub Run()
	'''         Dim aoArray(99) as String
	'''         Dim aoIndexes(23) as Integer
	'''         For liIndex As Integer = 0 to 23
	'''             aoIndexes(liIndex) = liIndex * 2
	'''         Next
	'''
	'''         ' Return the values stored in the even elements of 
	'''         ' the original array.
	'''         Dim aoValues as String()
	'''         aoValues = GetValues(aoArray, aoIndexes)
	'''
	'''         ' Iterate throughthe array and print the contents to the screen.
	'''         For Each asValue As String in aoValues
	'''             Console.WriteLine(asValue)
	'''         Next
	'''     End Sub
	''' End Class
	''' </code>
	''' </example>
	Public Function GetValues(Of T)(ByVal aoArray() As T,
									ByVal aoIndexes() As Integer) As T()

		' The result has one slot per index, so an empty index array gives an empty result.
		' Indexes may repeat and come in any order: source {"a","b","c","d"} with indexes
		' {3,0,3} gives {"d","a","d"}.
		Dim aoValues(aoIndexes.Length - 1) As T
		For i As Integer = 0 To aoIndexes.Length - 1
			' An index outside aoArray throws and no partial result is returned. Reference
			' values are shared with aoArray, not copied.
			aoValues(i) = aoArray(aoIndexes(i))
		Next

		Return aoValues

	End Function

End Module

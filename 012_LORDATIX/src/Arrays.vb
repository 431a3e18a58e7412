''' <summary>
''' Class to simplify complex operations on arrays of values.
''' </summary>
Public NotInheritable Class Arrays

	''' <summary>
	''' Private so the class cannot be created; every member is Shared.
	''' </summary>
	Private Sub New()
	End Sub

	''' <summary>
	''' Add two arrays.
	''' </summary>
	Public Shared Function AddArrays(ByVal afSource1 As Single(),
									 ByVal afSource2 As Single(),
									 ByRef afTarget As Single()) As Boolean

		' All three arrays must have the same length, because that one length is passed to the
		' native routine as the element count. A mismatch skips the call and returns the
		' default False. A Nothing array throws here, outside the Try.
		If afSource1.Length = afSource2.Length And afSource1.Length = afTarget.Length Then
			Try
				' Only a status of 1 counts as success, and any other status also ends in the
				' default False. A failure to load or call the native library is caught and
				' reported as False.
				If array1d_add(afTarget.Length, afSource1, afSource2, afTarget) = 1 Then Return True
			Catch loEx As Exception
				Return False
			End Try
		End If

	End Function

	''' <summary>
	''' Overload of AddScalar. Adds specified single-precision value to each element of the 1D data array. 
	''' </summary>
	''' <param name="afValue">Single-precision value to add.</param>
	''' <param name="afArray">Array to which the scalar is added to. Performed in place.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function AddScalar(ByVal afValue As Single,
			 ByRef afArray As Single()) As Boolean

		' The sum goes into a new array that then replaces the caller's variable, so other
		' references to the old array keep the old values. On failure afArray still points at
		' the original array.
		Dim lfResults(afArray.Length - 1) As Single

		'Perform math
		If AddScalar(afValue, afArray, lfResults) = True Then

			'Pass data
			afArray = lfResults

			'Return status
			Return True

		Else

			Return False

		End If

	End Function

	''' <summary>
	''' Adds specified single-precision value to each element of the 1D source data array,
	''' placing the result in the target array.
	''' </summary>
	''' <param name="afValue">Single-precision value to add.</param>
	''' <param name="afSource">Source array.</param>
	''' <param name="afTarget">Target array.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function AddScalar(ByVal afValue As Single,
			 ByVal afSource() As Single,
			 ByRef afTarget() As Single) As Boolean
		' A length mismatch, a status other than 1 and any exception all give False. A Nothing
		' array throws before the Try.
		If afSource.Length = afTarget.Length Then
			Try
				If array1d_addscalar(afTarget.Length, afValue, afSource, afTarget) = 1 Then Return True
			Catch loEx As Exception
				Return False
			End Try
		End If
	End Function

	''' <summary>
	''' Overload of AddScalar. Adds specified double-precision value to each element 
	''' of the 1D data array. 
	''' </summary>
	''' <param name="afValue">Double-precision value to add.</param>
	''' <param name="afArray">Array to which the scalar is added to. Performed in place.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function AddScalar(ByVal afValue As Double,
			 ByRef afArray As Double()) As Boolean

		' Works like the single-precision overload: the caller's variable is pointed at a new
		' array only on success.
		Dim lfResults(afArray.Length - 1) As Double

		'Perform math
		If AddScalar(afValue, afArray, lfResults) = True Then

			'Pass data
			afArray = lfResults

			'Return status
			Return True

		Else

			Return False

		End If

	End Function

	''' <summary>
	''' Adds specified double-precision value to each element of the 1D source data array,
	''' placing the result in the target array.
	''' </summary>
	''' <param name="afValue">Double-precision value to add.</param>
	''' <param name="afSource">Source array.</param>
	''' <param name="afTarget">Target array.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function AddScalar(ByVal afValue As Double,
			 ByVal afSource() As Double,
			 ByRef afTarget() As Double) As Boolean
		If afSource.Length = afTarget.Length Then
			Try
				If array1d_addscalar_dp(afTarget.Length, afValue, afSource, afTarget) = 1 Then Return True
			Catch loEx As Exception
				Return False
			End Try
		End If
	End Function

	''' <summary>
	''' Adds specified integer to each element of the array.
	''' </summary>
	''' <param name="aiValue">Integer value to add.</param>
	''' <param name="aiArray">Array of integers.</param>
	''' <returns>True if successful.</returns>
	Public Shared Function AddScalar(ByVal aiValue As Integer,
			 ByVal aiArray() As Integer) As Boolean

		' Arrays are reference types, so even though aiArray is ByVal, its elements are
		' changed in the caller's array. Always returns True.
		For i As Integer = 0 To aiArray.Length - 1
			aiArray(i) += aiValue
		Next

		Return True

	End Function

	''' <summary>
	''' Adds source array to target array. Results placed in source array.
	''' </summary>
	Public Shared Function AddTo(ByRef afSource1 As Single(),
								 ByVal afSource2 As Single()) As Boolean

		' Unlike AddArrays, the native routine writes the sum back into afSource1 itself
		' through its In/Out parameter. The variable is not pointed elsewhere, so every
		' reference to that array sees the new values.
		If Not afSource1.Length = afSource2.Length Then Return False

		Try
			If array1d_add2(afSource1.Length, afSource1, afSource2) = 1 Then Return True
		Catch loEx As Exception
			Return False
		End Try

	End Function

	''' <summary>
	''' Combines the source elements of the target array with the source elements of the source array. Values in the target array are then overwritten.
	''' </summary>
	''' <param name="asSource1">Array of strings, values of which are added to.</param>
	''' <param name="asSource2">Source array of strings.</param>
	''' <param name="abAllowResize">If true, and Target array is smaller than the Source array, the Target array will be redimensioned to fit the combined arrays.</param>
	''' <remarks>This is not a straight add. If values are numeric, they will not be added together, but rather, they will be concatentated.</remarks>
	Public Shared Sub AddTo(ByRef asSource1() As String,
							ByVal asSource2() As String,
							ByVal abAllowResize As Boolean)

		Dim lasNewArray() As String

		' The result takes asSource2's length only when asSource2 is longer and resizing is
		' allowed; otherwise it keeps asSource1's length.
		If asSource2.Length > asSource1.Length And abAllowResize Then
			ReDim lasNewArray(asSource2.Length - 1)
		Else
			ReDim lasNewArray(asSource1.Length - 1)
		End If

		' Indexes present in both arrays are combined, and every other slot of the new array
		' keeps the element of whichever array has one. So {"a","b","c"} with {"x"} gives
		' {"ax","b","c"}, and {"a","b"} with {"x","y","z"} and resizing gives {"ax","by","z"}.
		For i As Integer = 0 To lasNewArray.GetUpperBound(0)
			' A Nothing element joins as an empty string. Numeric text is concatenated, so "1"
			' and "2" give "12".
			If i > asSource2.GetUpperBound(0) Then
				lasNewArray(i) = asSource1(i)
			ElseIf i > asSource1.GetUpperBound(0) Then
				lasNewArray(i) = asSource2(i)
			Else
				lasNewArray(i) = asSource1(i) & asSource2(i)
			End If
		Next
		asSource1 = lasNewArray

	End Sub

	''' <summary>
	''' Combines the source elements of the target array with the source elements of the source array. Values in the target array are then overwritten.
	''' </summary>
	''' <param name="asSource1">Array of strings, values of which are added to.</param>
	''' <param name="asSource2">Source array of strings.</param>
	''' <param name="abAllowResize">If true, and Target array is smaller than the Source array, the Target array will be redimensioned to fit the combined arrays.</param>
	''' <remarks>This is not a straight add. If values are numeric, they will not be added together, but rather, they will be concatentated.</remarks>
	Public Shared Sub AddTo(ByRef asSource1() As String,
							ByVal asSource2() As String,
							ByVal abAllowResize As Boolean,
							ByVal asSeparator As String)

		Dim lasNewArray() As String

		If asSource2.Length > asSource1.Length And abAllowResize Then
			ReDim lasNewArray(asSource2.Length - 1)
		Else
			ReDim lasNewArray(asSource1.Length - 1)
		End If

		' Same sizing and index rules as the overload above. The separator sits between the
		' two parts, so "a", ", " and "x" give "a, x".
		For i As Integer = 0 To lasNewArray.GetUpperBound(0)
			If i > asSource2.GetUpperBound(0) Then
				lasNewArray(i) = asSource1(i)
			ElseIf i > asSource1.GetUpperBound(0) Then
				lasNewArray(i) = asSource2(i)
			Else
				lasNewArray(i) = asSource1(i) & asSeparator & asSource2(i)
			End If
		Next
		asSource1 = lasNewArray

	End Sub

	''' <summary>
	''' Compute average of values stored in the array.
	''' </summary>
	''' <param name="afSource">Source array.</param>
	''' <param name="afValue">Returned average value.</param>
	''' <returns>Boolean indicating success (true) or failure.</returns>
	Public Shared Function Average(ByVal afSource() As Single,
			 ByRef afValue As Single) As Boolean

		Try
			' Only a status of 1 counts as success. Here the Length read is inside the Try, so
			' a Nothing array also returns False.
			If array1d_average(afSource.Length, afSource, afValue) = 1 Then Return True
		Catch loEx As Exception
			Return False
		End Try

		Return False

	End Function

	''' <summary>
	''' Compare two arrays.
	''' </summary>
	''' <param name="aoArray1">First array.</param>
	''' <param name="aoArray2">Second array.</param>
	''' <returns>Boolean indicating a perfect match (true) or not (false).</returns>
	Public Shared Function Compare(ByVal aoArray1() As Byte, _
								   ByVal aoArray2() As Byte) As Boolean

		' A Nothing array throws. Two empty arrays compare equal.
		If Not aoArray1.Length = aoArray2.Length Then Return False

		For i As Integer = 0 To aoArray1.Length - 1
			If Not aoArray1(i) = aoArray2(i) Then Return False
		Next

		Return True

	End Function

	''' <summary>
	''' Find all data in the array that are considered local peaks.
	''' </summary>
	Public Shared Function FindInflectionPoints(ByVal afSource() As Single) As Integer()

		Dim liIndex As Integer = -1
		Dim liInflections() As Integer

		' The first and last elements are never tested, because each test needs both
		' neighbours. Arrays shorter than three elements skip the loop.
		For i As Integer = 1 To afSource.Length - 2

			' Comparisons are strict, so a point equal to a neighbour is not reported.
			' Example: {1,3,2,2,4} gives {1}, since index 2 equals index 3.
			If afSource(i) > afSource(i - 1) And afSource(i) > afSource(i + 1) Then

				'Local Maxima
				liIndex += 1
				ReDim Preserve liInflections(liIndex)
				liInflections(liIndex) = i

			ElseIf afSource(i) < afSource(i - 1) And afSource(i) < afSource(i + 1) Then

				'Local Minima
				liIndex += 1
				ReDim Preserve liInflections(liIndex)
				liInflections(liIndex) = i

			End If

		Next

		' Returns Nothing, not an empty array, when no peak or trough is found. Indexes come
		' in ascending order, with maxima and minima mixed.
		Return liInflections

	End Function

	''' <summary>
	''' Return minimum value and its associated array index of a specified data array.
	''' </summary>
	''' <typeparam name="T">Datatype.</typeparam>
	''' <param name="aoSource">Array to parse.</param>
	''' <returns>Minimum value and index location in a MinimumMaximum structure. If no array is specified, function returns a -1 in the Index properety of the MinimumMaximum.</returns>
	Public Shared Function Minimum(Of T As IComparable(Of T))(ByVal aoSource() As T) As ArrayExtreme(Of T)

		' Setting the function-name variable sets what Exit Function returns. Index -1 with
		' the default Value of T marks no data.
		Minimum.Index = -1

		If aoSource Is Nothing OrElse aoSource.Length = 0 Then Exit Function

		Return Minimum(Of T)(aoSource, aoSource.GetLowerBound(0), aoSource.GetUpperBound(0))

	End Function

	''' <summary>
	''' Return minimum value and its associated array index of a specified data array.
	''' </summary>
	''' <typeparam name="T">Datatype.</typeparam>
	''' <param name="aoSource">Array to parse.</param>
	''' <param name="aiStart">Start index.</param>
	''' <param name="aiStop">Stop index.</param>
	''' <returns>Minimum value and index location in a MinimumMaximum structure. If no array is specified, function returns a -1 in the Index properety of the MinimumMaximum.</returns>
	Public Shared Function Minimum(Of T As IComparable(Of T))(ByVal aoSource() As T,
															  ByVal aiStart As Integer,
															  ByVal aiStop As Integer) As ArrayExtreme(Of T)

		Minimum.Index = -1

		If aoSource Is Nothing OrElse aoSource.Length = 0 Then Exit Function

		'Assume start index is the lowest
		Minimum.Index = aiStart
		' aiStart and aiStop must be valid indexes, or the array access throws. If aiStop is
		' below aiStart the loop does not run and aiStart's element is returned.
		Minimum.Value = aoSource(aiStart)

		'Loop and look for lower values
		For i As Integer = aiStart To aiStop
			' Strict comparison keeps the first index among equal minima. The first pass
			' compares the start element with itself and changes nothing.
			If Minimum.Value.CompareTo(aoSource(i)) > 0 Then
				Minimum.Index = i
				Minimum.Value = aoSource(i)
			End If
		Next

	End Function

	''' <summary>
	''' Return maximum value and its associated array index of a specified data array.
	''' </summary>
	''' <typeparam name="T">Datatype.</typeparam>
	''' <param name="aoSource">Array to parse.</param>
	''' <returns>Maximum value and index location in a ArrayExtreme structure. If no array is specified, function returns a -1 in the Index properety of the MinimumMaximum.</returns>
	Public Shared Function Maximum(Of T As IComparable(Of T))(ByVal aoSource() As T) As ArrayExtreme(Of T)

		' As in Minimum, a Nothing or empty array returns Index -1 with the default Value.
		Maximum.Index = -1

		If aoSource Is Nothing OrElse aoSource.Length = 0 Then Exit Function

		Return Maximum(Of T)(aoSource, aoSource.GetLowerBound(0), aoSource.GetUpperBound(0))

	End Function

	''' <summary>
	''' Return maximum value and its associated array index of a specified data array.
	''' </summary>
	''' <typeparam name="T">Datatype.</typeparam>
	''' <param name="aoSource">Array to parse.</param>
	''' <param name="aiStart">Start index.</param>
	''' <param name="aiStop">Stop index.</param>
	''' <returns>Maximum value and index location. If no array is specified, function returns a -1 in the Index properety of the MinimumMaximum.</returns>
	Public Shared Function Maximum(Of T As IComparable(Of T))(ByVal aoSource() As T,
															  ByVal aiStart As Integer,
															  ByVal aiStop As Integer) As ArrayExtreme(Of T)

		Maximum.Index = -1

		If aoSource Is Nothing OrElse aoSource.Length = 0 Then Exit Function

		'Assume start index is the highest
		Maximum.Index = aiStart
		Maximum.Value = aoSource(aiStart)

		'Loop and look for higher values
		For i As Integer = aiStart To aiStop
			' Strict comparison keeps the first index among equal maxima.
			If Maximum.Value.CompareTo(aoSource(i)) < 0 Then
				Maximum.Index = i
				Maximum.Value = aoSource(i)
			End If
		Next

	End Function

	''' <summary>
	''' Multiplies each element of the 1D source data array by the specified 
	''' single-precision value, placing the result in the target array. 
	''' </summary>
	''' <param name="afValue">Single-precision value to multiply.</param>
	''' <param name="afSource">Source array.</param>
	''' <param name="afTarget">Target array.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function MultiplyByScalar(ByVal afValue As Single,
			 ByVal afSource() As Single,
			 ByRef afTarget() As Single) As Boolean
		If afSource.Length = afTarget.Length Then
			Try
				If array1d_multscalar(afTarget.Length, afValue, afSource, afTarget) = 1 Then Return True
			Catch loEx As Exception
				Return False
			End Try
		End If
	End Function

	''' <summary>
	''' Multiplies each element of the 1D source data array by the specified 
	''' double-precision value, placing the result in the target array. 
	''' </summary>
	''' <param name="afValue">Double-precision value to multiply.</param>
	''' <param name="afSource">Source array.</param>
	''' <param name="afTarget">Target array.</param>
	''' <returns>True if calculations performed, False if not.</returns>
	Public Shared Function MultiplyByScalar(ByVal afValue As Double,
			 ByVal afSource() As Double,
			 ByRef afTarget() As Double) As Boolean
		If afSource.Length = afTarget.Length Then
			Try
				If array1d_multscalar_dp(afTarget.Length, afValue, afSource, afTarget) = 1 Then Return True
			Catch loEx As Exception
				Return False
			End Try
		End If
	End Function

	''' <summary>
	''' Overload of MultiplyByScalar. Multiplies each element of the 1D data array by the specified 
	''' single-precision value. 
	''' </summary>
	''' <param name="afValue">Single-precision value by which to multiply.</param>
	''' <param name="afArray">Array to multiply. Performed in place.</param>
	''' <returns>True if calculations performed.</returns>
	Public Shared Function MultiplyByScalar(ByVal afValue As Single,
			 ByRef afArray As Single()) As Boolean

		' Unlike the three-argument overload there is no Try, so a failure to load or call the
		' native library propagates. The caller's variable is pointed at the new array only on
		' status 1; otherwise the default False is returned.
		Dim lfResults(afArray.Length - 1) As Single

		'Perform math
		If array1d_multscalar(afArray.Length, afValue, afArray, lfResults) = 1 Then

			'Pass data
			afArray = lfResults
			Return True

		End If

	End Function

	''' <summary>
	''' Overload of MultiplyByScalar. Multiplies each element of the 1D data array by the specified 
	''' double-precision value. 
	''' </summary>
	''' <param name="afValue">Double-precision value by which to multiply.</param>
	''' <param name="afArray">Array to multiply. Performed in place.</param>
	''' <returns>True if calculations performed.</returns>
	Public Shared Function MultiplyByScalar(ByVal afValue As Double,
			 ByRef afArray As Double()) As Boolean

		' Behaves the same as the single-precision overload above.
		Dim lfResults(afArray.Length - 1) As Double

		'Perform math
		If array1d_multscalar_dp(afArray.Length, afValue, afArray, lfResults) = 1 Then

			'Pass data
			afArray = lfResults
			Return True

		End If

	End Function

	''' <summary>
	''' Normalize the values within a data set.
	''' </summary>
	''' <param name="afData">Array to process.</param>
	''' <param name="afNormalizedMin">Minimum normalized value.</param>
	''' <param name="afNormalizedMax">Maximum normalized value.</param>
	''' <returns>1D normalized array.</returns>
	Public Shared Function Normalize(ByVal afData() As Double,
									 ByVal afNormalizedMin As Integer,
									 ByVal afNormalizedMax As Integer) As Double()

		' For a Nothing or empty array both extremes come back with Value 0, the default for
		' Double.
		Dim loArrayMax As ArrayExtreme(Of Double) = Maximum(Of Double)(afData)
		Dim loArrayMin As ArrayExtreme(Of Double) = Minimum(Of Double)(afData)

		Return Normalize(afData, loArrayMin.Value, loArrayMax.Value, afNormalizedMin, afNormalizedMax)

	End Function

	''' <summary>
	''' Normalize values stored in the source array, returning the results in a new array.
	''' </summary>
	''' <param name="afData">Source array.</param>
	''' <param name="afSourceMin">Minimum value of source array.</param>
	''' <param name="afSourceMax">Maximum value of source array.</param>
	''' <param name="aiNormalizedMin">Minimum normalized value.</param>
	''' <param name="aiNormalizedMax">Maximum normalized value.</param>
	''' <returns>Normalized array.</returns>
	Public Shared Function Normalize(ByVal afData() As Double, ByVal afSourceMin As Double,
									 ByVal afSourceMax As Double,
									 ByVal aiNormalizedMin As Integer,
									 ByVal aiNormalizedMax As Integer) As Double()

		' afData is only read and the shifted values go into lyTarget, so the caller's array
		' is left unchanged.
		Dim lyTarget(afData.Length - 1) As Double
		' Example: source 2..10 mapped to 0..100 gives a scale of 100 / 8 = 12.5, so 6 maps to
		' (6 - 2) * 12.5 = 50; with a target of 10..110 it becomes 60. If every value is equal
		' the divisor is zero and the scale is infinite, or NaN when the target range is also
		' zero.
		Dim lrScale As Double = (aiNormalizedMax - aiNormalizedMin) / (afSourceMax - afSourceMin)

		'shift start to zero
		AddScalar(-afSourceMin, afData, lyTarget)

		'scale
		MultiplyByScalar(lrScale, lyTarget)

		'shift to normalized start
		If Not aiNormalizedMin = 0 Then AddScalar(CDbl(aiNormalizedMin), lyTarget)

		' The ByRef overloads used above replace lyTarget with new arrays, so this is not the
		' array allocated at the start. The last shift is skipped for zero because adding zero
		' changes nothing.
		Return lyTarget

	End Function

	''' <summary>
	''' Normalize the values within a data set.
	''' </summary>
	''' <param name="afData">Array to process.</param>
	''' <param name="afNormalizedMin">Minimum normalized value.</param>
	''' <param name="afNormalizedMax">Maximum normalized value.</param>
	''' <returns>1D normalized array.</returns>
	Public Shared Function Normalize(ByVal afData() As Single,
									 ByVal afNormalizedMin As Integer,
									 ByVal afNormalizedMax As Integer) As Single()

		Dim loArrayMax As ArrayExtreme(Of Single) = Maximum(Of Single)(afData)
		Dim loArrayMin As ArrayExtreme(Of Single) = Minimum(Of Single)(afData)

		Return Normalize(afData, loArrayMin.Value, loArrayMax.Value, afNormalizedMin, afNormalizedMax)

	End Function

	''' <summary>
	''' Normalize values stored in the source array, returning the results in a new array.
	''' </summary>
	''' <param name="afData">Source array.</param>
	''' <param name="afSourceMin">Minimum value of source array.</param>
	''' <param name="afSourceMax">Maximum value of source array.</param>
	''' <param name="aiNormalizedMin">Minimum normalized value.</param>
	''' <param name="aifNormalizedMax">Maximum normalized value.</param>
	''' <returns>Normalized array.</returns>
	Public Shared Function Normalize(ByVal afData() As Single,
									 ByVal afSourceMin As Single,
									 ByVal afSourceMax As Single,
									 ByVal aiNormalizedMin As Integer,
									 ByVal aifNormalizedMax As Integer) As Single()

		Dim lyTarget(afData.Length - 1) As Single
		' Same steps as the Double version. Integer divided by Single gives Single, so the
		' scale is single precision.
		Dim lrScale As Single = (aifNormalizedMax - aiNormalizedMin) / (afSourceMax - afSourceMin)

		'shift start to zero
		AddScalar(-afSourceMin, afData, lyTarget)

		'scale
		MultiplyByScalar(lrScale, lyTarget)

		'shift to normalized start
		If Not aiNormalizedMin = 0 Then AddScalar(CSng(aiNormalizedMin), lyTarget)

		Return lyTarget

	End Function

	''' <summary>
	''' Creates a one-dimensional array of the specified type and length filled with the specified value.
	''' </summary>
	''' <typeparam name="T">Datatype.</typeparam>
	''' <param name="aiLength">Length of array to return.</param>
	''' <param name="aoValue">Value to fill every slot of the array with.</param>
	''' <returns>One dimensional array.</returns>
	Public Shared Function Repeat(Of T As Structure)(ByVal aiLength As Integer,
													 ByVal aoValue As T) As T()

		' An aiLength of 0 gives an empty array. Because T is a value type, each slot holds
		' its own copy of aoValue.
		Dim loArray(aiLength - 1) As T

		For i As Integer = 0 To aiLength - 1
			loArray(i) = aoValue
		Next

		Return loArray

	End Function

	''' <summary>
	''' Saves the values of an array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="asArray">Array of strings.</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal asArray() As String)

		' False overwrites any existing file instead of appending. A Nothing element is
		' written as an empty line.
		Using swStream As New IO.StreamWriter(asFile, False)
			For Each lsValue As String In asArray
				swStream.WriteLine(lsValue)
			Next
		End Using

	End Sub

	''' <summary>
	''' Saves the values of a BYTE array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="aiArray">Array of BYTE.</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal aiArray() As Byte)

		Using swStream As New IO.StreamWriter(asFile, False)
			For Each liValue As Byte In aiArray
				swStream.WriteLine(liValue.ToString(Globalization.CultureInfo.CurrentCulture))
			Next

		End Using

	End Sub

	''' <summary>
	''' Saves the values of a Integer array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="aiArray">Array of Integers.</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal aiArray() As Integer)

		Using swStream As New IO.StreamWriter(asFile, False)
			For Each liValue As Integer In aiArray
				swStream.WriteLine(liValue.ToString(Globalization.CultureInfo.CurrentCulture))
			Next
		End Using

	End Sub

	''' <summary>
	''' Saves the values of a Single array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="afArray">Array of Singles.</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal afArray() As Single)

		Using swStream As New IO.StreamWriter(asFile, False)
			For Each lsValue As Single In afArray
				' Current-culture formatting may use a comma as the decimal separator, so 1.5
				' can be written as "1,5". Reading the file back needs the same culture.
				swStream.WriteLine(lsValue.ToString(Globalization.CultureInfo.CurrentCulture))
			Next
		End Using

	End Sub

	''' <summary>
	''' Saves the values of a Double array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="afArray">Array of Doubles.</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal afArray() As Double)

		Using swStream As New IO.StreamWriter(asFile, False)
			For Each lsValue As Double In afArray
				swStream.WriteLine(lsValue.ToString(Globalization.CultureInfo.CurrentCulture))
			Next
		End Using

	End Sub

	''' <summary>
	''' Saves the values of a Date (Datetime) array to a text file.
	''' </summary>
	''' <param name="asFile">String of filename to save to.</param>
	''' <param name="adArray">Array of Dates (Datetime).</param>
	Public Shared Sub SaveToFile(ByVal asFile As String,
								 ByVal adArray() As Date)

		Using swStream As New IO.StreamWriter(asFile, False)
			For Each ldtValue As Date In adArray
				' Date text follows the current culture's date and time pattern, so the file
				' reads back reliably only under that culture.
				swStream.WriteLine(ldtValue.ToString(Globalization.CultureInfo.CurrentCulture))
			Next
		End Using

	End Sub

	''' <summary>
	''' Compute Standard Deviation of values stored in the array.
	''' </summary>
	''' <param name="afArray">Source array.</param>
	''' <param name="afValue">Returned value.</param>
	''' <returns>Boolean indicating success (true) or failure.</returns>
	Public Shared Function StandardDeviation(ByVal afArray() As Single,
											 ByRef afValue As Single) As Boolean

		' There is no Try here, so a failure to load or call the native library propagates.
		' Any status other than 1 returns the default False.
		If array1d_stddv(afArray.Length, afArray, afValue) = 1 Then Return True

	End Function

#Region "VSC Imports"

	''' <summary>
	''' The native routines get the element count apart from the arrays, so every array passed
	''' must have at least that length. Callers treat a return of 1 as success. ExactSpelling
	''' binds only to the exact entry point name.
	''' </summary>
	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_add",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_add(ByVal aiLength As Integer,
										ByVal afSourceArray1() As Single,
										ByVal afSourceArray2() As Single,
										<Runtime.InteropServices.Out()> ByVal afTargetArray() As Single) As Integer
	End Function

	''' <summary>
	''' In and Out together bring the native writes back into afSource1Array, which serves as
	''' both input and result.
	''' </summary>
	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_add2",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_add2(ByVal aiLength As Integer,
										 <Runtime.InteropServices.In(), Runtime.InteropServices.Out()> ByVal afSource1Array() As Single,
										 ByVal afSource2Array() As Single) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_addscalar",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_addscalar(ByVal aiLength As Integer,
											  ByVal afScalar As Single,
											  ByVal afSourceArray() As Single,
											  <Runtime.InteropServices.Out()> ByVal afTargetArray() As Single) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_addscalar_dp",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_addscalar_dp(ByVal aiLength As Integer,
												 ByVal afScalar As Double,
												 ByVal afSourceArray() As Double,
												 <Runtime.InteropServices.Out()> ByVal afTargetArray() As Double) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_average",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_average(ByVal aiLength As Integer,
											ByVal afArray() As Single,
											<Runtime.InteropServices.Out()> ByRef xAverage As Single) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_multscalar",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_multscalar(ByVal aiLength As Integer,
											   ByVal afValue As Single,
											   ByVal afSourceArray() As Single,
											   <Runtime.InteropServices.Out()> ByVal afTargetArray() As Single) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_multscalar_dp",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_multscalar_dp(ByVal aiLength As Integer,
												  ByVal afValue As Double,
												  ByVal afSourceArray() As Double,
												  <Runtime.InteropServices.Out()> ByVal afTargetArray() As Double) As Integer
	End Function

	<Runtime.InteropServices.DllImport("tgf_math4vb.dll",
		EntryPoint:="array1d_stddv",
		ExactSpelling:=True,
		CharSet:=Runtime.InteropServices.CharSet.Ansi,
		SetLastError:=True)>
	Private Shared Function array1d_stddv(ByVal aiLength As Integer,
										  ByVal afArray() As Single,
										  <Runtime.InteropServices.Out()> ByRef xStdDv As Single) As Integer
	End Function

#End Region

End Class

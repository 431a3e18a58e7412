' Holds an ordered list of DateTime values, either in a private array or, when a disk map path is
' given, in a memory-mapped region that moAccessor reads and writes at byte offset index times
' ElementByteSize. The read and write methods branch on IsMapped, and the base class keeps Length
' and UpperBound in step with both storage modes. Bulk writes go through SetValues, which sets
' Length first and then fills storage. Single writes raise OnArrayValueChanged with their index,
' and bulk writes raise it with -1. The binary searches expect the values sorted ascending, and
' BinarySearch builds on BinarySearchStandard to return the nearest index instead of a complement.
Imports LORDATIX.Common.DateTimeExt
Imports LORDATIX.Common.Extensions
Imports System.Globalization

''' <summary>
''' Stores a list of time stamps and implements
''' user friendly methods to handle these values.
''' </summary>
Public NotInheritable Class TGDateTimeArray
	Inherits IPropertyArray
	Implements IEnumerable(Of DateTime)

#Region "Dim's"

	''' <summary>
	''' Backing array for unmapped lists; SetValues fills it, it is handed to the base Resize and
	''' Add helpers, and Dispose clears it.
	''' </summary>
	Private mdValues() As DateTime
	''' <summary>
	''' Date format captured once at construction; later changes to the thread culture do not reach
	''' it, and only the ToString overload that takes a format string uses it.
	''' </summary>
	Private ReadOnly Property moDisplayFormat As DateTimeFormatInfo

#End Region

#Region "Constructors"

	''' <summary>
	''' ElementByteSize of 8 matches the size of a DateTime, so element i lives at byte offset i * 8
	''' in the mapped region. An empty or Nothing path keeps the values in memory.
	''' </summary>
	Public Sub New(ByVal aiID As Int32, ByVal asName As String, ByVal asDiskMapPath As String)
		ID = aiID
		Name = asName
		DataType = eDataType.DTDateTimeArray
		ElementByteSize = 8
		IsArray = True

		If String.IsNullOrEmpty(asDiskMapPath) Then
			' Platz sparen...
			GC.SuppressFinalize(Me)
		Else
			IsMapped = True
			msDiskMapPath = asDiskMapPath
		End If

		' Building a new CultureInfo from the culture name gives this list a format object of its
		' own, so changes made to it do not reach the thread's culture.
		moDisplayFormat = New CultureInfo(CultureInfo.CurrentCulture.Name).DateTimeFormat
		moReady.Push(True)
	End Sub

#End Region

	''' <summary>
	''' The base class releases its resources first, then the reference to the in-memory array is
	''' dropped.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
		mdValues = Nothing
	End Sub

#Region "Get values"

	''' <summary>
	''' Nothing on an empty list yields the default DateTime, DateTime.MinValue, so callers cannot
	''' tell an empty list from a stored minimum value.
	''' </summary>
	Public ReadOnly Property LastValue As DateTime
		Get
			If Length = 0 Then Return Nothing
			Return GetValue(UpperBound)
		End Get
	End Property

	''' <summary>
	''' Index must lie within 0..UpperBound; a mapped read uses byte offset Index * ElementByteSize,
	''' so index 3 reads bytes 24 to 31.
	''' </summary>
	Public Function GetValue(ByVal Index As Int32) As DateTime
		If IsMapped Then
			Dim ldTime As DateTime
			moAccessor.Read(Index * ElementByteSize, ldTime)
			Return ldTime
		Else
			Return mdValues(Index)
		End If
	End Function

	Public ReadOnly Property DisplayFormat As DateTimeFormatInfo
		Get
			Return moDisplayFormat
		End Get
	End Property

	''' <summary>
	''' Scans a full copy when mapped, or the backing array directly when not; an empty list gives
	''' the default DateTime.
	''' </summary>
	Public Function GetMin() As DateTime
		Dim ldData() As DateTime
		If IsMapped Then
			ldData = GetValues()
		Else
			ldData = mdValues
		End If
		If ldData Is Nothing OrElse ldData.Length = 0 Then Return Nothing

		Dim ldMin As DateTime = ldData(0)
		For Each ldTime As DateTime In ldData
			If ldMin > ldTime Then ldMin = ldTime
		Next

		Return ldMin
	End Function

	''' <summary>
	''' Same scan as GetMin with the comparison reversed, and the same default DateTime result on an
	''' empty list.
	''' </summary>
	Public Function GetMax() As DateTime
		Dim ldData() As DateTime
		If IsMapped Then
			ldData = GetValues()
		Else
			ldData = mdValues
		End If
		If ldData Is Nothing OrElse ldData.Length = 0 Then Return Nothing

		Dim ldMax As DateTime = ldData(0)
		For Each ldTime As DateTime In ldData
			If ldMax < ldTime Then ldMax = ldTime
		Next

		Return ldMax
	End Function

	''' <summary>
	''' Returns a fresh array that callers may change without touching storage; an empty list gives
	''' an empty array, not Nothing.
	''' </summary>
	Public Function GetValues() As DateTime()
		If Length = 0 Then Return {}

		Dim ldValues(UpperBound) As DateTime
		If IsMapped Then
			moAccessor.ReadArray(0, ldValues, 0, Length)
		Else
			mdValues.CopyTo(ldValues, 0)
		End If

		Return ldValues
	End Function

	''' <summary>
	''' Inclusive range from aiStartIndex through the last element.
	''' </summary>
	Public Function GetValues(ByVal aiStartIndex As Int32) As DateTime()
		Return GetValues(aiStartIndex, UpperBound)
	End Function

	''' <summary>
	''' Both bounds are inclusive, so start 2 and stop 4 return three values; mapped reads begin at
	''' byte aiStartIndex * ElementByteSize.
	''' </summary>
	Public Function GetValues(ByVal aiStartIndex As Int32, ByVal aiStopIndex As Int32) As DateTime()
		If Length = 0 Then Return {}

		Dim ldValues(aiStopIndex - aiStartIndex) As DateTime
		If IsMapped Then
			moAccessor.ReadArray(aiStartIndex * ElementByteSize, ldValues, 0, ldValues.Length)
		Else
			Array.Copy(mdValues, aiStartIndex, ldValues, 0, ldValues.Length)
		End If
		Return ldValues
	End Function

	''' <summary>
	''' Gathers values in the order given by aiIndexes, which may repeat or reorder positions. An
	''' empty list or an empty index array returns Nothing rather than an empty array.
	''' </summary>
	Public Function GetValues(ByVal aiIndexes() As Int32) As DateTime()
		If Length = 0 Then Exit Function
		If aiIndexes.Length = 0 Then Exit Function

		Dim ldValue() As DateTime = Nothing
		Array.Resize(ldValue, aiIndexes.Length)

		If IsMapped Then
			' Below 900000 indexes, each value is read from the accessor on its own; at or above
			' that count, the whole list is read once and indexed in memory.
			If aiIndexes.Length < 900000 Then
				For ldIndex As Int32 = 0 To aiIndexes.Length - 1
					moAccessor.Read(aiIndexes(ldIndex) * ElementByteSize, ldValue(ldIndex))
				Next
			Else
				Dim ldValues(UpperBound) As DateTime
				moAccessor.ReadArray(0, ldValues, 0, Length)
				For ldIndex As Int32 = 0 To aiIndexes.Length - 1
					ldValue(ldIndex) = ldValues(aiIndexes(ldIndex))
				Next
			End If
		Else
			For ldIndex As Int32 = 0 To aiIndexes.Length - 1
				ldValue(ldIndex) = mdValues(aiIndexes(ldIndex))
			Next
		End If

		Return ldValue
	End Function

	''' <summary>
	''' Mapped lists go through GetValue one element at a time, while unmapped lists read the array
	''' directly.
	''' </summary>
	Public Function GetValuesAsTicks() As Int64()
		If Length = 0 Then Return {}

		Dim llValues(UpperBound) As Int64
		If IsMapped Then
			For ldIndex As Int32 = 0 To UpperBound
				llValues(ldIndex) = GetValue(ldIndex).Ticks
			Next
		Else
			For ldIndex As Int32 = 0 To UpperBound
				llValues(ldIndex) = mdValues(ldIndex).Ticks
			Next
		End If

		Return llValues
	End Function

	''' <summary>
	''' Returns ticks in the order given by aiIndexes; an empty index array gives an empty array.
	''' </summary>
	Public Function GetValuesAsTicks(ByVal aiIndexes() As Int32) As Int64()
		If aiIndexes.Length = 0 Then Return {}

		Dim llValues(aiIndexes.Length - 1) As Int64
		If IsMapped Then
			For ldIndex As Int32 = 0 To aiIndexes.Length - 1
				llValues(ldIndex) = GetValue(aiIndexes(ldIndex)).Ticks
			Next
		Else
			For ldIndex As Int32 = 0 To aiIndexes.Length - 1
				llValues(ldIndex) = mdValues(aiIndexes(ldIndex)).Ticks
			Next
		End If

		Return llValues
	End Function

	''' <summary>
	''' Copies all Length values, so the target must have room for Length elements starting at
	''' aiTargetIndex.
	''' </summary>
	Public Sub CopyTo(ByVal adTargetArray() As DateTime, ByVal aiTargetIndex As Int32)
		If IsMapped Then
			moAccessor.ReadArray(0, adTargetArray, aiTargetIndex, Length)
		Else
			Array.Copy(mdValues, 0, adTargetArray, aiTargetIndex, Length)
		End If
	End Sub

	''' <summary>
	''' Searches the array for the index of adValue with binary search.
	''' </summary>
	''' <param name="adValue">Datetime to search for.</param>
	''' <returns>If the object has been found, the index in the array is returned.
	''' If the object is not contained in the array 
	''' the complement of the (zero-based) index of the next bigger element is returned,
	''' is there no such element, the complement of the Length of the array is returned.</returns>
	Public Function BinarySearchStandard(ByVal adValue As DateTime) As Int32
		Return BinarySearchStandard(adValue, 0)
	End Function

	''' <summary>
	''' Requires values sorted ascending from aiStartIndex on, and an empty list throws
	''' ArgumentNullException. Example with 10:00, 10:05, 10:10 and a search for 10:07: index 1 is
	''' smaller, so lower becomes 2; index 2 is larger, so upper becomes 1; the result is Not 2 =
	''' -3.
	''' </summary>
	Public Function BinarySearchStandard(ByVal adValue As DateTime, ByVal aiStartIndex As Int32) As Int32
		If Length = 0 Then Throw New ArgumentNullException(NameOf(adValue))

		Dim liLower As Int32 = aiStartIndex
		Dim liUpper As Int32 = UpperBound
		Dim liMid As Int32

		' The midpoint uses floating division, and CInt rounds halves to even, so bounds 0 and 3
		' give 2 while 0 and 1 give 0. The midpoint always stays between the bounds, so each pass
		' narrows them.
		While (liLower <= liUpper)

			'find the midpoint of the remaining array
			liMid = CInt(liLower + (liUpper - liLower) / 2)

			'check to see if it is a match
			Select Case adValue.CompareTo(GetValue(liMid))
				Case 0
					' match
					Return liMid

				Case Is < 0
					liUpper = liMid - 1

				Case Else
					liLower = liMid + 1

			End Select

		End While

		' Not turns the insertion point into a negative value, so 2 becomes -3, and applying Not
		' to the result recovers the insertion point.
		Return Not liLower

	End Function

	Public Function BinarySearch(ByVal adValue As DateTime) As Int32
		Return BinarySearch(adValue, 0)
	End Function

	''' <summary>
	''' An exact match is returned directly. Otherwise the method compares distances in seconds to
	''' the elements around the insertion point and returns the closest one, with ties going to the
	''' insertion point itself.
	''' </summary>
	Public Function BinarySearch(ByVal adValue As DateTime, ByVal aiStartIndex As Int32) As Int32
		Dim liIndex As Int32
		Dim liComplement As Int32 = BinarySearchStandard(adValue, aiStartIndex)

		If liComplement < 0 Then
			liComplement = Not liComplement
		Else
			Return liComplement
		End If

		Dim ldbDistIzqSeg As Double
		Dim ldbDistDerSeg As Double
		Dim ldbDistActSeg As Double

		' With 10:00, 10:05, 10:10, 10:15 and a search for 10:07, the insertion point is 2. The
		' distances are 120 s to index 1, 180 s to index 2 and 480 s to index 3, so 1 is returned.
		If liComplement > aiStartIndex And liComplement < UpperBound Then

			ldbDistIzqSeg = Math.Abs(adValue.Subtract(GetValue(liComplement - 1)).TotalSeconds)
			ldbDistActSeg = Math.Abs(adValue.Subtract(GetValue(liComplement)).TotalSeconds)
			ldbDistDerSeg = Math.Abs(adValue.Subtract(GetValue(liComplement + 1)).TotalSeconds)

			If ldbDistIzqSeg < ldbDistActSeg And ldbDistIzqSeg < ldbDistDerSeg Then
				liIndex = liComplement - 1
			ElseIf ldbDistActSeg < ldbDistIzqSeg And ldbDistActSeg < ldbDistDerSeg Then
				liIndex = liComplement
			ElseIf ldbDistDerSeg < ldbDistIzqSeg And ldbDistDerSeg < ldbDistActSeg Then
				liIndex = liComplement + 1
			Else
				liIndex = liComplement
			End If

		ElseIf (liComplement = aiStartIndex AndAlso liComplement < UpperBound) Then
			' The insertion point equals the start index, so only it and the next element are
			' compared.
			ldbDistDerSeg = Math.Abs(adValue.Subtract(GetValue(liComplement + 1)).TotalSeconds)
			ldbDistActSeg = Math.Abs(adValue.Subtract(GetValue(liComplement)).TotalSeconds)

			If ldbDistDerSeg < ldbDistActSeg Then
				liIndex = liComplement + 1
			Else
				liIndex = liComplement
			End If
		ElseIf (liComplement = UpperBound AndAlso liComplement > aiStartIndex) Then
			' The insertion point is the last index, so only it and the previous element are
			' compared.
			ldbDistIzqSeg = Math.Abs(adValue.Subtract(GetValue(liComplement - 1)).TotalSeconds)
			ldbDistActSeg = Math.Abs(adValue.Subtract(GetValue(liComplement)).TotalSeconds)

			If ldbDistIzqSeg < ldbDistActSeg Then
				liIndex = liComplement - 1
			Else
				liIndex = liComplement
			End If
		ElseIf liComplement = Length OrElse liComplement = UpperBound Then
			' adValue lies above every element, or the insertion point is both the start index and
			' the last index, so the last index is returned.
			liIndex = UpperBound
		End If

		' Any case not matched above returns 0.
		Return liIndex
	End Function

#End Region

#Region "Set values"

	''' <summary>
	''' Delegates to the base Resize helper, passing the in-memory array.
	''' </summary>
	Public Overrides Function Resize(ByVal aiLength As Int32, ByVal abPreserve As Boolean) As Boolean
		Return Resize(mdValues, aiLength, abPreserve)
	End Function

	Public Overloads Sub Add(ByVal Values() As DateTime)
		Add(mdValues, Values)
	End Sub

	''' <summary>
	''' Raises the change event with the written index whether or not the value differs from the old
	''' one.
	''' </summary>
	Public Sub SetValue(ByVal Value As DateTime, ByVal Index As Int32)
		If IsMapped Then
			moAccessor.Write(Index * ElementByteSize, Value)
		Else
			mdValues(Index) = Value
		End If
		OnArrayValueChanged(Index)
	End Sub

	''' <summary>
	''' Takes the date part of adDate and the hour, minute and second of adTime; milliseconds are
	''' dropped, and the new value has DateTimeKind.Unspecified.
	''' </summary>
	Public Sub SetValue(ByVal adDate As DateTime, ByVal adTime As DateTime, ByVal Index As Int32)
		SetValue(New DateTime(adDate.Year, adDate.Month, adDate.Day, adTime.Hour, adTime.Minute, adTime.Second), Index)
	End Sub

	''' <summary>
	''' Length is set first, so UpperBound already reflects the new size when the array is
	''' reallocated or the mapped region is resized. One change event with index -1 covers the whole
	''' list.
	''' </summary>
	Public Sub SetValues(ByVal Values() As DateTime)
		Length = Values.Length
		If IsMapped Then
			Resize(Values.Length, False)
			If Length <> 0 Then moAccessor.WriteArray(0, Values, 0, Length)
		Else
			ReDim mdValues(UpperBound)
			Values.CopyTo(mdValues, 0)
		End If
		OnArrayValueChanged(-1)
	End Sub

#End Region

#Region "Display values"

	''' <summary>
	''' Formats with the culture current at call time, while the format-string overload uses the
	''' copy taken at construction.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Int32) As String
		Return GetValue(Index).ToString(CultureInfo.CurrentCulture)
	End Function

	Public Overloads Function ToString(ByVal Index As Int32, ByVal asFormat As String) As String
		Return GetValue(Index).ToString(asFormat, DisplayFormat)
	End Function

#End Region

#Region "IEnumerable"

	''' <summary>
	''' Mapped lists are enumerated through the accessor over Length * ElementByteSize bytes;
	''' unmapped lists enumerate the backing array itself.
	''' </summary>
	Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.DateTime) _
	Implements System.Collections.Generic.IEnumerable(Of System.DateTime).GetEnumerator
		If IsMapped Then
			Return New MMFDateTimeEnumerator(moAccessor, Length * ElementByteSize)
		Else
			Return CType(mdValues, System.Collections.Generic.IEnumerable(Of System.DateTime)).GetEnumerator
		End If
	End Function

	Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		' An unmapped list with no array allocated yields an empty enumerator here instead of
		' failing on the cast.
		If Not IsMapped AndAlso mdValues Is Nothing Then Return (New DateTime() {}).GetEnumerator
		Return GetEnumerator()
	End Function

#End Region

#Region "Sorting"

	''' <summary>
	''' Reorders by gathering values in the order of aiSortedIndexes and writing them back; indexes
	''' 2, 0, 1 on A, B, C give C, A, B. This raises one change event with -1.
	''' </summary>
	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Int32)
		If Length = 0 Then Exit Sub

		SetValues(GetValues(aiSortedIndexes))
	End Sub

#End Region

End Class

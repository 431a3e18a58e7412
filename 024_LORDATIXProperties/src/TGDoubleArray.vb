' Holds a list of doubles, either in a private array or, when a disk map path is given, in a
' memory-mapped region. That region is reached at byte offset index times 8 through moAccessor, or
' as a byte stream through moMMFStream. Reads and writes branch on IsMapped, and bulk writes set
' Length before filling storage so that UpperBound matches the new size. Unit-aware overloads
' convert through UnitConversion between the caller's unit and Unit.ID, and SetUnit can rewrite
' the stored values into a new unit. Single writes raise OnArrayValueChanged with their index, and
' bulk writes raise it with -1.
Imports LORDATIX.Common.Extensions
Imports LORDATIX.Units
Imports System.IO
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Provides a list of scalars, which can be located in a memory mapped file.
''' </summary>
Public NotInheritable Class TGDoubleArray
	Inherits IPropertyNumericArray
	Implements IEnumerable(Of Double)

#Region "Dim's"

	''' <summary>
	''' Backing array for unmapped lists; for mapped lists, SetUnit uses it only as a temporary
	''' buffer.
	''' </summary>
	Private mfValues() As Double

#End Region

#Region "Constructors"

	''' <summary>
	''' Both shorter constructors pass an empty path, so the list stays in memory.
	''' </summary>
	Public Sub New(ByVal aiID As Int32)
		Me.New(aiID, "", "")
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal asName As String)
		Me.New(aiID, asName, "")
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal asName As String, ByVal asDiskMapPath As String)
		ID = aiID
		Name = asName
		DataType = eDataType.DTDoubleArray
		IsArray = True
		ElementByteSize = 8

		If String.IsNullOrEmpty(asDiskMapPath) Then
			' Platz sparen...
			GC.SuppressFinalize(Me)
		Else
			IsMapped = True
			msDiskMapPath = asDiskMapPath
		End If
		moReady.Push(True)
	End Sub

#End Region

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
		mfValues = Nothing
	End Sub

#Region "Get values"

	Public Overloads Function GetValue(ByVal Index As Int32) As Double
		If IsMapped Then
			' The offset is Index * 8, so index 5 reads bytes 40 to 47.
			Return moAccessor.ReadDouble(Index * 8)
		Else
			Return mfValues(Index)
		End If
	End Function

	''' <summary>
	''' Returns 0 when the conversion fails, because the function then ends without a Return.
	''' </summary>
	Public Overloads Function GetValue(ByVal Index As Int32, ByVal aiUnitID As eUnit) As Double
		Dim ldblValue As Double

		If UnitConversion.ConvertScalar(GetValue(Index), ldblValue, Unit.ID, aiUnitID) Then
			Return ldblValue
		End If

	End Function

	''' <summary>
	''' Works on ascending or descending lists: a descending copy is reversed for
	''' Array.BinarySearch, and the result is mirrored back. Example: 5, 3, 1 with a search for 2.5
	''' becomes 1, 3, 5; the insertion point is 1; 3 is 0.5 away and 1 is 1.5 away, so index 1 is
	''' chosen and mirrored to 2 - 1 = 1. An empty list makes First() throw.
	''' </summary>
	Public Function FindNearestIndex(ByVal afValue As Double) As Int32
		Dim blDescending As Boolean
		Dim synchIndex As Int32
		Dim nearestIndex As Int32
		Dim fValues() As Double = GetValues()

		' The direction is read from the first and last elements only, so the values must run one
		' way throughout.
		If fValues.First() > fValues.Last() Then
			blDescending = True
			Array.Reverse(fValues)
		End If

		synchIndex = Array.BinarySearch(fValues, afValue)
		If synchIndex < 0 Then
			'if not found... Array.BinarySearch() returns the complement of the next larger element
			synchIndex = synchIndex Xor -1

			'Is the complement larger than the last index?
			If synchIndex >= Length Then
				'return the last index if the complement is beyond the list.
				nearestIndex = UpperBound
			ElseIf synchIndex = 0 Then
				nearestIndex = synchIndex
			Else
				'return the nearest index
				If Math.Abs(fValues(synchIndex) - afValue) > _
					Math.Abs(afValue - fValues(synchIndex - 1)) Then
					' Because the comparison is strict, a tie keeps synchIndex, the larger
					' neighbour in ascending order.
					nearestIndex = synchIndex - 1
				Else
					nearestIndex = synchIndex
				End If
			End If
		Else
			nearestIndex = synchIndex
		End If

		' The index was found in the reversed copy, so it is mapped back to the original order.
		If blDescending Then
			nearestIndex = UpperBound - nearestIndex
		End If

		Return nearestIndex
	End Function

	''' <summary>
	''' Mapped reads seek the stream to its start and move Length * 8 raw bytes into the result with
	''' Buffer.BlockCopy.
	''' </summary>
	Public Overloads Function GetValues() As Double()
		If Length = 0 Then Return {}

		Dim lfValues(UpperBound) As Double
		If IsMapped Then
			Dim lbBytes(Length * ElementByteSize - 1) As Byte
			moMMFStream.Seek(0, SeekOrigin.Begin)
			moMMFStream.Read(lbBytes, 0, Length * 8)
			Buffer.BlockCopy(lbBytes, 0, lfValues, 0, Length * 8)
		Else
			mfValues.CopyTo(lfValues, 0)
		End If

		Return lfValues
	End Function

	''' <summary>
	''' The conversion runs in place on a fresh copy; a failed conversion returns an empty array
	''' rather than the raw values.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiUnitID As eUnit) As Double()
		If aiUnitID = eUnit.NONE Then
			Return GetValues()
		Else
			Dim ldblValues() As Double

			ldblValues = GetValues()
			If UnitConversion.ConvertArray(ldblValues, ldblValues, Unit.ID, aiUnitID) Then
				Return ldblValues
			Else
				Return {}
			End If
		End If
	End Function

	''' <summary>
	''' Both bounds are inclusive, so start 2 and stop 4 return three values.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiStartIndex As Int32, ByVal aiStopIndex As Int32) As Double()
		If Length = 0 Then Return {}

		Dim lfValues(aiStopIndex - aiStartIndex) As Double
		If IsMapped Then
			moAccessor.ReadArray(aiStartIndex * 8, lfValues, 0, lfValues.Length)
		Else
			Array.Copy(mfValues, aiStartIndex, lfValues, 0, lfValues.Length)
		End If

		Return lfValues
	End Function

	''' <summary>
	''' Returns Nothing when the conversion fails.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiStartIndex As Int32, ByVal aiStopIndex As Int32, ByVal aiUnitID As eUnit) As Double()
		Dim lfValues() As Double = GetValues(aiStartIndex, aiStopIndex)

		If UnitConversion.ConvertArray(lfValues, lfValues, Unit.ID, aiUnitID) Then
			Return lfValues
		End If
	End Function

	''' <summary>
	''' A Nothing unit returns the raw values.
	''' </summary>
	Public Overloads Function GetValues(ByVal aoUnit As Unit) As Double()
		If aoUnit Is Nothing Then Return GetValues()
		Return GetValues(aoUnit.ID)
	End Function

	''' <summary>
	''' Below 500000 indexes, each value is read from the accessor on its own; at or above that
	''' count, the whole list is read once through GetValues and indexed in memory.
	''' </summary>
	Public Overloads Function GetValues(ByVal aiIndexes() As Int32) As Double()
		Dim lfValues() As Double = Nothing

		If Length = 0 Then Return {}

		Array.Resize(lfValues, aiIndexes.Length)

		If IsMapped Then
			If aiIndexes.Length < 500000 Then
				For liIndex As Int32 = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = moAccessor.ReadDouble(aiIndexes(liIndex) * 8)
				Next
			Else
				Dim lfAllValues() As Double = GetValues()
				For liIndex As Int32 = 0 To aiIndexes.Length - 1
					lfValues(liIndex) = lfAllValues(aiIndexes(liIndex))
				Next
			End If
		Else
			For liIndex As Int32 = 0 To aiIndexes.Length - 1
				lfValues(liIndex) = mfValues(aiIndexes(liIndex))
			Next
		End If

		Return lfValues
	End Function

	Public Sub CopyTo(ByVal afTargetArray() As Double, ByVal aiTargetIndex As Int32)
		If IsMapped Then
			moAccessor.ReadArray(0, afTargetArray, aiTargetIndex, Length)
		Else
			Array.Copy(mfValues, 0, afTargetArray, aiTargetIndex, Length)
		End If
	End Sub

	''' <summary>
	''' Unmapped lists write Length * 8 raw bytes in the in-memory double layout; mapped lists copy
	''' their stream from its start.
	''' </summary>
	Public Sub CopyTo(ByVal aoTarget As Stream)
		If Length = 0 Then Exit Sub
		If IsMapped Then
			' Errors are written to Trace and passed on to the caller; the target may hold a partial
			' copy.
			Try
				moMMFStream.Seek(0, SeekOrigin.Begin)
				moMMFStream.CopyTo(aoTarget)
			Catch ex As Exception
				Trace.WriteLine(ex.ToString())
				Throw
			End Try
		Else
			Dim lbValues() As Byte
			Array.Resize(lbValues, 8 * Length)
			Buffer.BlockCopy(mfValues, 0, lbValues, 0, lbValues.Length)
			aoTarget.Write(lbValues, 0, lbValues.Length)
			lbValues = Nothing
		End If
	End Sub

	''' <summary>
	''' Mapped lists are rewritten through SetValues and raise a change event; unmapped lists are
	''' reversed in place without one.
	''' </summary>
	Public Sub Reverse()
		If Length <= 0 Then Exit Sub

		If IsMapped Then
			Dim lfValues() As Double = GetValues()
			Array.Reverse(lfValues)
			SetValues(lfValues)
		Else
			Array.Reverse(mfValues)
		End If
	End Sub

#End Region

#Region "Set values"

	Public Overloads Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
		' The values are left alone when the list is empty or abConvert is False, but the unit is
		' still changed below.
		If abConvert AndAlso Length > 0 Then
			Dim adValues(UpperBound) As Double

			If IsMapped Then
				'get the underyling array if mapped
				'will be set to nothing if memory mapped
				mfValues = GetValues()

				'convert the stored values to the new unit
				If UnitConversion.ConvertArray(mfValues, adValues, Unit.ID, aiNewUnit) Then
					SetValues(adValues)
				End If

				mfValues = Nothing
			Else

				'convert the stored values to the new unit
				If UnitConversion.ConvertArray(mfValues, adValues, Unit.ID, aiNewUnit) Then
					' On a failed conversion, the old values stay.
					mfValues = adValues
				End If
			End If
		End If

		' Runs last so that the conversions above still use the old Unit.ID.
		MyBase.SetUnit(aiNewUnit)
	End Sub

	Public Overloads Sub Add(ByVal Values() As Double)
		Add(mfValues, Values)
	End Sub

	''' <summary>
	''' Raises the change event with the written index even if the value is unchanged.
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Double, ByVal Index As Int32)
		If IsMapped Then
			moAccessor.Write(Index * 8, Value)
		Else
			mfValues(Index) = Value
		End If
		OnArrayValueChanged(Index)
	End Sub

	''' <summary>
	''' Converts from aiUnit into the list's unit; nothing is written if the conversion fails.
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Double, ByVal Index As Int32, ByVal aiUnit As eUnit)
		Dim ldblValue As Double

		'convert the value into the unit of these doubles
		If UnitConversion.ConvertScalar(Value, ldblValue, aiUnit, Unit.ID) Then
			SetValue(ldblValue, Index)
		End If
	End Sub

	''' <summary>
	''' Length is set first, so UpperBound already holds the new size when storage is reallocated;
	''' one change event with -1 covers the whole list.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values() As Double)
		Length = Values.Length
		If IsMapped Then
			Resize(Values.Length, False)
			If Length <> 0 Then moAccessor.WriteArray(0, Values, 0, Length)
		Else
			ReDim mfValues(UpperBound)
			Values.CopyTo(mfValues, 0)
		End If
		OnArrayValueChanged(-1)
	End Sub

	Public Overloads Sub SetValues(ByVal Values() As Double, ByVal aiUnit As eUnit)

		' Converted values land in a local buffer. A mapped list writes them out, an unmapped
		' list keeps the buffer as mfValues.
		Dim lfConverted(Values.GetUpperBound(0)) As Double

		'convert the scalars to the new unit
		If UnitConversion.ConvertArray(Values, lfConverted, aiUnit, Unit.ID) Then
			If IsMapped Then
				SetValues(lfConverted)
				mfValues = Nothing
			Else
				mfValues = lfConverted
			End If

			Length = Values.Length

			OnArrayValueChanged(-1)
		End If
	End Sub

	''' <summary>
	''' Treats the raw bytes as doubles; the count is Values.Length \ 8 with integer division, so 24
	''' bytes give three values.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Values() As Byte)
		Length = Values.Length \ 8

		If IsMapped Then
			Resize(Length, False)
			If Length <> 0 Then moAccessor.WriteArray(0, Values, 0, Values.Length)
		Else
			ReDim mfValues(UpperBound)
			Buffer.BlockCopy(Values, 0, mfValues, 0, Values.Length)
		End If

		OnArrayValueChanged(-1)
	End Sub

	''' <summary>
	''' Zero bytes empty the list. Otherwise the previous length is remembered, and a failed mapped
	''' write or a short or failing read resizes the list back to it.
	''' </summary>
	Friend Overloads Sub SetValues(ByVal aoStream As Stream, ByVal aiByteLength As Integer)
		If aiByteLength = 0 Then
			Resize(0, False)
			Exit Sub
		End If
		Dim lilength As Int32 = Length
		Resize(aiByteLength \ 8, False)
		If IsMapped Then
			If WriteToMemoryMappedFile(aoStream, aiByteLength) Then
				OnArrayValueChanged(-1)
			Else
				Resize(lilength, False)
			End If
		Else
			Dim values(aiByteLength - 1) As Byte

			Try
				' A read that returns fewer bytes than requested becomes an EndOfStreamException,
				' which is caught to restore the length and then rethrown.
				If ReadBytes(aoStream, values, aiByteLength) < aiByteLength Then Throw New EndOfStreamException()
				Buffer.BlockCopy(values, 0, mfValues, 0, aiByteLength)
				OnArrayValueChanged(-1)
			Catch ex As Exception
				Resize(lilength, False)
				Throw
			End Try
		End If
	End Sub

	''' <summary>
	''' The list is resized to the segment's count before the base helper copies the segment into
	''' the array from index 0.
	''' </summary>
	Public Overloads Sub SetValues(ByVal Segment As ArraySegment(Of Double))
		If Segment.Count = 0 Then
			Resize(0, False)
			Exit Sub
		End If

		Resize(Segment.Count, False)

		SetValues(mfValues, Segment, 0)
	End Sub

#End Region

#Region "Display values"

	''' <summary>
	''' NumberDecimalDigits of -1 means the unit's digits are used, or two digits without units; any
	''' other value gives that many digits, so 3 gives the pattern 0.000.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Int32) As String
		If HasUnits Then
			If NumberDecimalDigits = -1 Then
				DisplayFormat.NumberDecimalDigits = Unit.DecimalDigits
			Else
				DisplayFormat.NumberDecimalDigits = NumberDecimalDigits
			End If
			Return GetValue(Index).ToString("n", DisplayFormat)
		Else
			If NumberDecimalDigits = -1 Then
				Return GetValue(Index).ToString("0.00", Globalization.CultureInfo.CurrentCulture)
			Else
				Return GetValue(Index).ToString("0." & New String("0"c, NumberDecimalDigits), Globalization.CultureInfo.CurrentCulture)
			End If
		End If
	End Function

	''' <summary>
	''' Returns Nothing when the conversion fails; the digit count comes from the target unit.
	''' </summary>
	Public Overloads Function ToString(ByVal Index As Int32, ByVal aiUnitID As eUnit) As String
		Dim ldblValue As Double

		If UnitConversion.ConvertScalar(GetValue(Index), ldblValue, Unit.ID, aiUnitID) Then
			DisplayFormat.NumberDecimalDigits = UnitConversion.Units(aiUnitID).DecimalDigits
			Return ldblValue.ToString("n", DisplayFormat)
		End If

	End Function

#End Region

#Region "IEnumerable"

	Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Double) _
	Implements System.Collections.Generic.IEnumerable(Of Double).GetEnumerator
		If IsMapped Then
			' The enumerator receives the byte length Length * 8, not the element count.
			Return New MMFDoubleEnumerator(moAccessor, Length * 8)
		Else
			Return CType(mfValues, IEnumerable(Of Double)).GetEnumerator
		End If
	End Function

	Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

#End Region

#Region "Resizing"

	Public Overrides Function Resize(ByVal aiLength As Int32, ByVal abPreserve As Boolean) As Boolean
		Return Resize(mfValues, aiLength, abPreserve)
	End Function

#End Region

	''' <summary>
	''' Gathers the values in the order of aiSortedIndexes and writes them back as one bulk change.
	''' </summary>
	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Int32)
		If Length = 0 Then Exit Sub

		SetValues(GetValues(aiSortedIndexes))
	End Sub

End Class

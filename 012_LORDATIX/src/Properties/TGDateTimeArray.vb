' An array of Date values kept either in a managed array or in a memory-mapped file of 8-byte
' elements, plus a single-Date property that uses the same notification scheme. Every read and
' write branches on IsMapped: in-memory calls index mdValues, while mapped calls read or write at
' Index times ElementByteSize through moAccessor. Element writes end with OnArrayValueChanged, and
' Sort and SetValues rebuild the whole array. The binary searches assume ascending order and
' compare through GetValue, so they work in both storage modes.
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Properties

    ''' <remarks></remarks>
    Public NotInheritable Class TGDateTimeArray
        Inherits IPropertyArray
        Implements IEnumerable(Of Date)

#Region "Attributes"

        ''' <summary>
        ''' Storage is either mdValues or the mapped file behind moAccessor, chosen once in the
        ''' constructor; the get and set methods here branch on IsMapped, and the mapped tick
        ''' readers go through GetValue.
        ''' </summary>
        Private mdValues() As Date

        ''' <summary>
        ''' Per-instance copy of the current culture's date format, handed out by DisplayFormat and
        ''' used by the format-string ToString overloads.
        ''' </summary>
        Private moDisplayFormat As DateTimeFormatInfo

#End Region 'Attributes

#Region "Constructors"

        Public Sub New(ByVal aiID As Integer, ByVal asName As String, ByVal asDiskMapPath As String)

            ID = aiID
            Name = asName
            DataType = eDataType.DTDateTimeArray
            ' Each Date takes 8 bytes in the mapped file, so element 3 starts at byte 24.
            ElementByteSize = 8
            IsArray = True
            ' With no disk-map path, storage is mdValues and the instance is removed from
            ' finalization; otherwise the path is kept in msDiskMapPath and IsMapped routes all
            ' access through the accessor.
            If String.IsNullOrEmpty(asDiskMapPath) Then
                GC.SuppressFinalize(Me)
            Else
                IsMapped = True
                msDiskMapPath = asDiskMapPath
            End If

            moDisplayFormat = New CultureInfo(CultureInfo.CurrentCulture.Name).DateTimeFormat
            ' Base level of the Ready stack, so notifications are on after construction.
            moReady.Push(True)

        End Sub

#End Region 'Constructors

#Region "Properties"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Base disposal runs first, then the managed array reference is released.
            MyBase.Dispose(disposing)
            mdValues = Nothing
        End Sub

        Public ReadOnly Property LastValue() As Date
            Get
                ' Length is tested as a Boolean, so an empty array falls through and the property
                ' returns the default Date.
                If Length Then Return GetValue(UpperBound)
            End Get
        End Property

        Public Function GetValue(ByVal Index As Integer) As Date
            If IsMapped Then
                Dim ldTmp As Date
                moAccessor.Read((Index * ElementByteSize), ldTmp)
                Return ldTmp
            Else
                Return mdValues(Index)
            End If
        End Function

        Public ReadOnly Property DisplayFormat() As DateTimeFormatInfo
            Get
                Return moDisplayFormat
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        Public Function GetMin() As Date

            Dim ldCompare() As Date
            If IsMapped Then
                ' Mapped data is first copied whole into memory; in-memory mode scans mdValues
                ' directly without copying.
                ldCompare = GetValues()
            Else
                ldCompare = mdValues
            End If

            ' An empty array skips the scan, and the function returns the default Date.
            If ldCompare.Length Then

                Dim ldMin As Date
                ldMin = ldCompare(0)
                ' Linear scan; unlike the binary searches, this does not assume the array is
                ' sorted.
                For Each ldCurrent As Date In ldCompare
                    If ldMin > ldCurrent Then ldMin = ldCurrent
                Next
                ldCompare = Nothing
                Return ldMin

            End If

        End Function

        ''' <summary>
        ''' Mirror of GetMin with the comparison reversed.
        ''' </summary>
        Public Function GetMax() As Date

            Dim ldCompare() As Date
            If IsMapped Then
                ldCompare = GetValues()
            Else
                ldCompare = mdValues
            End If

            If ldCompare.Length Then

                Dim ldMax As Date
                ldMax = ldCompare(0)
                For Each ldCurrent As Date In ldCompare
                    If ldMax < ldCurrent Then ldMax = ldCurrent
                Next
                ldCompare = Nothing
                Return ldMax

            End If

        End Function

        Public Function GetValues() As Date()
            ' Both modes return a fresh copy, so callers can modify it without touching stored
            ' values.
            If Length = 0 Then
                Return New Date() {}
            Else
                Dim ldValuesToReturn(UpperBound) As Date
                If IsMapped Then
                    moAccessor.ReadArray(Of Date)(0, ldValuesToReturn, 0, Length)
                Else
                    mdValues.CopyTo(ldValuesToReturn, 0)
                End If
                Return ldValuesToReturn
            End If
        End Function

        Public Function GetValues(ByVal aiStartIndex As Integer) As Date()
            ' The stop index is inclusive, so this returns everything from aiStartIndex through
            ' the last element.
            Return GetValues(aiStartIndex, UpperBound)
        End Function

        Public Function GetValues(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer) As Date()
            If Length = 0 Then
                Return New Date() {}
            Else
                ' Inclusive range: start 2 and stop 5 give 4 elements, read from byte 16 when
                ' mapped.
                Dim ldValuesToReturn(aiStopIndex - aiStartIndex) As Date
                If IsMapped Then
                    moAccessor.ReadArray(Of Date)(aiStartIndex * ElementByteSize, ldValuesToReturn, 0, ldValuesToReturn.Length)
                Else
                    Array.Copy(mdValues, aiStartIndex, ldValuesToReturn, 0, ldValuesToReturn.Length)
                End If
                Return ldValuesToReturn
            End If
        End Function

        Public Function GetValues(ByVal aiIndexes() As Integer) As Date()
            Dim ldValuesToReturn() As Date
            ' When either the array or the index list is empty, the result is never allocated and
            ' Nothing is returned, unlike the empty arrays from the other overloads.
            If Length AndAlso aiIndexes.Length Then
                Array.Resize(ldValuesToReturn, aiIndexes.Length)
                If IsMapped Then
                    ' Below 900000 indexes, each element is read individually from the file; at or
                    ' above that, the whole file is read once and the values are gathered in
                    ' memory.
                    If aiIndexes.Length < 900000 Then
                        For liIndex As Integer = 0 To aiIndexes.Length - 1
                            moAccessor.Read((aiIndexes(liIndex) * ElementByteSize), ldValuesToReturn(liIndex))
                        Next
                    Else
                        Dim ldCopy() As Date
                        ReDim ldCopy(UpperBound)
                        moAccessor.ReadArray(Of Date)(0, ldCopy, 0, Length)
                        For liIndex As Integer = 0 To aiIndexes.Length - 1
                            ldValuesToReturn(liIndex) = ldCopy(aiIndexes(liIndex))
                        Next
                        ldCopy = Nothing
                    End If
                Else
                    For liIndex As Integer = 0 To aiIndexes.Length - 1
                        ldValuesToReturn(liIndex) = mdValues(aiIndexes(liIndex))
                    Next
                End If
            End If
            Return ldValuesToReturn
        End Function

        Public Function GetValuesAsTicks() As Long()
            If Length = 0 Then
                Return New Long() {}
            Else
                Dim llTicksToReturn(UpperBound) As Long
                ' Mapped mode reads each stored element as a Date and takes its Ticks; in-memory
                ' mode takes Date.Ticks.
                If IsMapped Then
                    For liIndex As Integer = 0 To UpperBound
                        llTicksToReturn(liIndex) = GetValue(liIndex).Ticks
                    Next
                Else
                    For liIndex As Integer = 0 To UpperBound
                        llTicksToReturn(liIndex) = mdValues(liIndex).Ticks
                    Next
                End If
                Return llTicksToReturn
            End If
        End Function

        Public Function GetValuesAsTicks(ByVal aiIndexes() As Integer) As Long()
            ' Only the index list is checked for emptiness; each index must be valid for the
            ' current Length.
            If aiIndexes.Length = 0 Then
                Return New Long() {}
            Else
                Dim llTicksToReturn(aiIndexes.Length - 1) As Long
                If IsMapped Then
                    For liIndex As Integer = 0 To aiIndexes.Length - 1
                        llTicksToReturn(liIndex) = GetValue(aiIndexes(liIndex)).Ticks
                    Next
                Else
                    For liIndex As Integer = 0 To aiIndexes.Length - 1
                        llTicksToReturn(liIndex) = mdValues(aiIndexes(liIndex)).Ticks
                    Next
                End If
                Return llTicksToReturn
            End If
        End Function

        ''' <summary>
        ''' Copies all Length elements starting at aiTargetIndex, so the target must have room for
        ''' them.
        ''' </summary>
        Public Sub CopyTo(ByVal adTargetArray() As Date, ByVal aiTargetIndex As Integer)

            If IsMapped Then
                moAccessor.ReadArray(Of Date)(0, adTargetArray, aiTargetIndex, Length)
            Else
                Array.Copy(mdValues, 0, adTargetArray, aiTargetIndex, Length)
            End If

        End Sub

        ''' <summary>
        ''' Binary search a sorted array for exact match. If no match is found the bitwise compliment of the next larger element index is returned (negative). The next larger element maybe Length.
        ''' </summary>
        ''' <param name="adValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BinarySearchStandard(ByVal adValue As Date) As Integer
            Return BinarySearchStandard(adValue, 0)
        End Function

        ''' <summary>
        ''' Search starting at index from a sorted array for exact match. If no match is found the bitwise compliment of the next larger element index is returned (negative). The next larger element maybe Length.
        ''' </summary>
        ''' <param name="adValue"></param>
        ''' <param name="aiStartIndex"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BinarySearchStandard(ByVal adValue As Date, ByVal aiStartIndex As Integer) As Integer

            ' An empty array raises ArgumentNullException instead of returning a complement.
            If Length = 0 Then
                Throw New ArgumentNullException("adValue")
            Else

                Dim liLo As Integer = aiStartIndex
                Dim liHi As Integer = UpperBound
                Dim liIndex As Integer

                While liLo <= liHi

                    ' The division is floating-point and CInt rounds half to even: lo 0 and hi 3
                    ' give 2, lo 0 and hi 1 give 0, so the midpoint stays within lo to hi.
                    liIndex = CInt(liLo + ((liHi - liLo) / 2))

                    ' Each probe goes through GetValue, which is a single-element read in mapped
                    ' mode.
                    Select Case adValue.CompareTo(GetValue(liIndex))
                        Case 0
                            Return liIndex
                        Case Is < 0
                            liHi = liIndex - 1
                        Case Else
                            liLo = liIndex + 1
                    End Select

                End While

                ' liLo is the insertion point; for example, a value between elements 2 and 3 ends
                ' with liLo 3 and returns -4, which Not turns back into 3.
                Return Not liLo

            End If

        End Function

        ''' <summary>
        ''' BinarySearch given value in sorted array. If exact match is not found the index of the element nearest to the value is returned.
        ''' </summary>
        ''' <param name="adValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BinarySearch(ByVal adValue As Date) As Integer
            Return BinarySearch(adValue, 0)
        End Function

        Public Function BinarySearch(ByVal adValue As Date, ByVal aiStartIndex As Integer) As Integer

            ' A negative result is complemented into the index of the first larger element, and
            ' that element's neighbours are then compared by absolute distance in seconds.
            Dim liBinarySearch As Integer = BinarySearchStandard(adValue, aiStartIndex)

            Dim ldDistance As Double
            Dim ldLowerDistance As Double
            Dim ldUpperDistance As Double

            If liBinarySearch < 0 Then

                liBinarySearch = Not liBinarySearch

                ' Interior insertion point: for values 10, 20, 30 and 40 seconds and a target of
                ' 24, the insertion point is 2, the distances are 4, 6 and 16, and index 1 is
                ' returned.
                If liBinarySearch > aiStartIndex And liBinarySearch < UpperBound Then

                    ' Locate nearest date to adDate within array

                    ldLowerDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch - 1)).TotalSeconds)
                    ldDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch)).TotalSeconds)
                    ldUpperDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch + 1)).TotalSeconds)

                    ' Ties among the three distances fall to the last branch and return the
                    ' insertion point itself.
                    If ldLowerDistance < ldDistance And ldLowerDistance < ldUpperDistance Then

                        Return liBinarySearch - 1

                    ElseIf ldDistance < ldLowerDistance And ldDistance < ldUpperDistance Then

                        Return liBinarySearch

                    ElseIf ldUpperDistance < ldLowerDistance And ldUpperDistance < ldDistance Then

                        Return liBinarySearch + 1

                    Else

                        ' Error. Middle of 3 numbers should be less than one of the remaining two.

                        Return liBinarySearch

                    End If

                ElseIf liBinarySearch = aiStartIndex AndAlso liBinarySearch < UpperBound Then

                    ' Return lower bound or lower bound + 1 if closer

                    ldUpperDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch + 1)).TotalSeconds)
                    ldDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch)).TotalSeconds)

                    ' A tie keeps the lower index.
                    If ldUpperDistance < ldDistance Then
                        Return liBinarySearch + 1
                    Else
                        Return liBinarySearch
                    End If

                ElseIf liBinarySearch = UpperBound AndAlso Length > 1 Then

                    ' Return upper bound or upper bound - 1 if closer

                    ldLowerDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch - 1)).TotalSeconds)
                    ldDistance = Math.Abs(adValue.Subtract(GetValue(liBinarySearch)).TotalSeconds)

                    ' The lower neighbour is chosen only when strictly closer and still inside the
                    ' range starting at aiStartIndex.
                    If ldLowerDistance < ldDistance AndAlso liBinarySearch > aiStartIndex Then
                        Return liBinarySearch - 1
                    Else
                        Return liBinarySearch
                    End If

                ElseIf liBinarySearch = Length Then

                    ' Return last element index

                    Return UpperBound

                End If

            Else

                ' Exact match found

                Return liBinarySearch

            End If

        End Function

        Public Overrides Function Resize(ByVal aiLength As Integer, ByVal abPreserve As Boolean) As Boolean
            ' Delegates to the base class's generic Resize, passing the in-memory array.
            Return Resize(Of Date)(mdValues, aiLength, abPreserve)
        End Function

        Public Sub Add(ByVal Values() As Date)
            Add(Of Date)(mdValues, Values)
        End Sub

        Public Sub SetValue(ByVal Value As Date, ByVal Index As Integer)
            If IsMapped Then
                moAccessor.Write((Index * ElementByteSize), Value)
            Else
                mdValues(Index) = Value
            End If
            ' Raised even when the new value equals the old one, unlike TGDateTime.SetValue.
            OnArrayValueChanged(Index)
        End Sub

        Public Sub SetValue(ByVal adDate As Date, ByVal adTime As Date, ByVal Index As Integer)
            ' Takes the calendar day from adDate and the hour, minute and second from adTime;
            ' milliseconds are dropped.
            SetValue(New Date(adDate.Year, adDate.Month, adDate.Day, adTime.Hour, adTime.Minute, adTime.Second), Index)
        End Sub

        Public Sub SetValues(ByVal Values() As Date)
            ' Length is set first so that UpperBound, the Resize and the ReDim all see the new
            ' size.
            Length = Values.Length
            If IsMapped Then
                ' Mapped storage is resized without preserving before the bulk write, and an empty
                ' input skips the write.
                Resize(Values.Length, False)
                If Length Then moAccessor.WriteArray(Of Date)(0, Values, 0, Length)
            Else
                ReDim mdValues(UpperBound)
                Values.CopyTo(mdValues, 0)
            End If
            ' -1 is passed instead of an element index because every element may have changed.
            OnArrayValueChanged(-1)
        End Sub

        Public Overloads Function ToString(ByVal Index As Integer) As String
            ' Uses the current culture directly rather than DisplayFormat, so edits to
            ' DisplayFormat affect only the format-string overload.
            Return GetValue(Index).ToString(CultureInfo.CurrentCulture)
        End Function

        Public Overloads Function ToString(ByVal Index As Integer, ByVal asFormat As String) As String
            Return GetValue(Index).ToString(asFormat, DisplayFormat)
        End Function

        Public Overloads Function GetEnumerator() As IEnumerator(Of Date) Implements IEnumerable(Of Date).GetEnumerator

            ' Mapped enumeration reads Length * 8 bytes through the accessor; in-memory
            ' enumeration walks mdValues itself, so it sees the live array.
            If IsMapped Then
                Return New MMFDateTimeEnumerator(moAccessor, Length * ElementByteSize)
            Else
                Return DirectCast(mdValues, IEnumerable(Of Date)).GetEnumerator
            End If

        End Function

        ''' <summary>
        ''' The non-generic IEnumerable forwards to the typed enumerator.
        ''' </summary>
        Private Overloads Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' aiSortedIndexes lists source positions in their new order: values c, a, b with indexes
        ''' 1, 2, 0 become a, b, c, and SetValues then raises a single whole-array change.
        ''' </summary>
        Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
            If Length Then
                Dim ldValues() As Date = GetValues(aiSortedIndexes)
                SetValues(ldValues)
                ldValues = Nothing
            End If
        End Sub

#End Region 'Methods

    End Class 'TGDateTimeArray

    ''' <remarks></remarks>
    Public NotInheritable Class TGDateTime
        Inherits IProperty

#Region "Attributes"

        Private mdValue As Date

        Private moDisplayFormat As DateTimeFormatInfo

#End Region 'Attributes

#Region "Constructors"

        Friend Sub New(ByVal aiID As Integer, ByVal asName As String)

            ID = aiID
            Name = asName
            DataType = eDataType.DTDateTime
            moDisplayFormat = New CultureInfo(CultureInfo.CurrentCulture.Name).DateTimeFormat
            moReady.Push(True)

        End Sub

#End Region 'Constructors

#Region "Properties"

        Public ReadOnly Property DisplayFormat() As DateTimeFormatInfo
            Get
                Return moDisplayFormat
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        Public Function GetValue() As Date
            Return mdValue
        End Function

        Public Sub SetValue(ByVal Value As Date)
            ' Notifies only on an actual change, unlike TGDateTimeArray.SetValue.
            If mdValue <> Value Then
                mdValue = Value
                OnValueChanged()
            End If
        End Sub

        Public Sub SetValue(ByVal adDate As Date, ByVal adTime As Date)

            ' Same date-and-time merge as the array overload, with milliseconds dropped.
            Dim ldNewValue As New Date(adDate.Year, adDate.Month, adDate.Day, adTime.Hour, adTime.Minute, adTime.Second)

            If mdValue <> ldNewValue Then
                mdValue = ldNewValue
                OnValueChanged()
            End If

        End Sub

        Public Overloads Function ToString() As String
            ' Passing only DisplayFormat formats with its general date and time pattern.
            Return mdValue.ToString(DisplayFormat)
        End Function

        Public Overloads Function ToString(ByVal asFormat As String) As String
            Return mdValue.ToString(asFormat, DisplayFormat)
        End Function

#End Region 'Methods

    End Class 'TGDateTime

End Namespace

' Array of doubles kept either in a managed array or, when a disk map path is given, in a mapped
' region reached through the inherited moAccessor for random access and moMMFStream for sequential
' reads. Every accessor branches on IsMapped, and a mapped element lives at byte offset index
' times 8. Bulk setters resize through the inherited Resize and raise ArrayValueChanged with index
' -1, while single-element setters pass the element's index. Unit-aware overloads convert between
' the stored Unit and a requested unit through UnitConversion.
Namespace Properties

    Public NotInheritable Class TGDoubleArray
        Inherits IPropertyNumericArray
        Implements IEnumerable(Of Double)

#Region "Constructors"

        Public Sub New(ByVal aiID As Integer, ByVal asName As String)
            Me.New(aiID, asName, "")
        End Sub

        Public Sub New(ByVal aiID As Integer, ByVal asName As String, ByVal asDiskMapPath As String)
            ID = aiID
            Name = asName
            DataType = eDataType.DTDoubleArray
            IsArray = True
            ' Eight bytes per Double; every mapped offset below is Index * 8 and every byte count
            ' Length * 8.
            ElementByteSize = 8

            ' An unmapped instance skips finalization; a mapped one keeps it and records the path,
            ' and IsMapped then switches all access to the map.
            If String.IsNullOrEmpty(asDiskMapPath) Then
                GC.SuppressFinalize(Me)
            Else
                IsMapped = True
                msDiskMapPath = asDiskMapPath
            End If

            moReady.Push(True)
        End Sub

        ''' <summary>
        ''' Base disposal runs first, then the managed array is released.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            mfValues = Nothing
        End Sub

#End Region

#Region "Variables"

        Private mfValues() As Double
#End Region

#Region "Methods"

        Public Overloads Function GetValue(ByVal Index As Integer) As Double
            If IsMapped Then
                ' Index 3 reads the bytes at offsets 24 through 31.
                Return moAccessor.ReadDouble(Index * 8)
            Else
                Return mfValues(Index)
            End If
        End Function


        Public Overloads Function GetValue(ByVal Index As Integer, ByVal aiUnitID As eUnit) As Double
            Dim lfValue As Double
            ' When the conversion fails the function ends without a Return and yields 0.
            If UnitConversion.ConvertUnit(GetValue(Index), lfValue, Unit.ID, aiUnitID) Then
                Return lfValue
            End If
        End Function

        ''' <summary>
        ''' Works on a copy and needs at least one value sorted ascending or descending, since
        ''' binary search requires order. For {1, 3, 7} and 5, the search returns -3, which becomes
        ''' insertion point 2; |7-5| equals |5-3|, so the tie keeps index 2. A value below every
        ''' element keeps index 0, and one above every element gives UpperBound.
        ''' </summary>
        Public Overloads Function FindNearestIndex(ByVal afValue As Double) As Integer

            Dim lfArray() As Double = GetValues()

            'If reversed
            Dim lbReversed As Boolean
            If lfArray.First > lfArray.Last Then
                lbReversed = True
                Array.Reverse(lfArray)
            End If

            Dim liIndex As Integer = Array.BinarySearch(lfArray, afValue)

            If liIndex < 0 Then
                ' Xor -1 flips all bits, recovering the insertion point from the negative search
                ' result.
                liIndex = liIndex Xor -1
                If liIndex >= Length Then
                    liIndex = UpperBound
                ElseIf liIndex <> 0 Then
                    If Math.Abs(lfArray(liIndex) - afValue) > Math.Abs(afValue - lfArray(liIndex - 1)) Then liIndex -= 1
                End If
            End If

            lfArray = Nothing
            ' Maps back to stored order: stored {7, 3, 1} is searched as {1, 3, 7}, and found
            ' index 2 becomes 2 - 2 = 0, the 7.
            If lbReversed Then liIndex = UpperBound - liIndex
            Return liIndex

        End Function

        ''' <summary>
        ''' Always returns a new array; the mapped branch reads the whole byte block from the start
        ''' of the stream and reinterprets it as doubles.
        ''' </summary>
        Public Overloads Function GetValues() As Double()
            If Length = 0 Then Return New Double() {}
            Dim lfValues(UpperBound) As Double
            If IsMapped Then
                Dim lbBytes(Length * ElementByteSize - 1) As Byte
                moMMFStream.Seek(0, System.IO.SeekOrigin.Begin)
                moMMFStream.Read(lbBytes, 0, Length * 8)
                System.Buffer.BlockCopy(lbBytes, 0, lfValues, 0, Length * 8)
                lbBytes = Nothing
            Else
                mfValues.CopyTo(lfValues, 0)
            End If
            Return lfValues
        End Function

        Public Overloads Function GetValues(ByVal aiUnitID As eUnit) As Double()
            ' A unit ID of zero returns stored values; otherwise the copy is converted in place,
            ' and a failed conversion yields an empty array.
            If aiUnitID = 0 Then Return GetValues()
            Dim lfValues() As Double = GetValues()
            If UnitConversion.ConvertUnitArray(lfValues, lfValues, Unit, aiUnitID, False) Then Return lfValues Else Return New Double() {}
        End Function

        Public Overloads Function GetValues(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer) As Double()
            If Length = 0 Then Return New Double() {}

            ' The range is inclusive: start 2 and stop 5 give four values, indexes 2 through 5.
            Dim lfValues(aiStopIndex - aiStartIndex) As Double

            If IsMapped Then
                moAccessor.ReadArray(aiStartIndex * 8, lfValues, 0, lfValues.Length)
            Else
                Array.Copy(mfValues, aiStartIndex, lfValues, 0, lfValues.Length)
            End If

            Return lfValues

        End Function

        Public Overloads Function GetValues(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer, ByVal aiUnitID As eUnit) As Double()
            Dim lfValues() As Double = GetValues(aiStartIndex, aiStopIndex)
            ' A failed conversion returns Nothing rather than an empty array.
            If UnitConversion.ConvertUnitArray(lfValues, lfValues, Unit, aiUnitID, False) Then Return lfValues
        End Function


        Public Overloads Function GetValues(ByVal aoUnit As Unit) As Double()
            ' No unit means values in the stored unit.
            If aoUnit Is Nothing Then
                Return GetValues()
            Else
                Return GetValues(aoUnit.ID)
            End If
        End Function

        ''' <summary>
        ''' Gathers values in the order of aiIndexes, so {4, 0} gives element 4 then element 0. For
        ''' a mapped array, fewer than 500000 indexes are read one by one; more trigger one bulk
        ''' read indexed in memory. An empty property returns an empty array whatever indexes are
        ''' passed.
        ''' </summary>
        Public Overloads Function GetValues(ByVal aiIndexes() As Integer) As Double()
            Dim lfValues() As Double
            If Length = 0 Then Return New Double() {}
            Array.Resize(lfValues, aiIndexes.Length)

            If IsMapped Then
                If aiIndexes.Length < 500000 Then
                    For liIndex As Integer = 0 To aiIndexes.Length - 1
                        lfValues(liIndex) = moAccessor.ReadDouble(aiIndexes(liIndex) * 8)
                    Next
                Else
                    Dim lfAllValues() As Double = GetValues()
                    For liIndex As Integer = 0 To aiIndexes.Length - 1
                        lfValues(liIndex) = lfAllValues(aiIndexes(liIndex))
                    Next
                    lfAllValues = Nothing
                End If
            Else
                For liIndex As Integer = 0 To aiIndexes.Length - 1
                    lfValues(liIndex) = mfValues(aiIndexes(liIndex))
                Next
            End If

            Return lfValues
        End Function

        Public Overloads Sub CopyTo(ByVal afTargetArray() As Double, ByVal aiTargetIndex As Integer)
            If IsMapped Then
                ' Copies all Length values starting at aiTargetIndex, so the target needs that
                ' much room.
                moAccessor.ReadArray(0, afTargetArray, aiTargetIndex, Length)
            Else
                Array.Copy(mfValues, 0, afTargetArray, aiTargetIndex, Length)
            End If
        End Sub

        Public Overloads Sub CopyTo(ByVal aoTarget As System.IO.Stream)
            If Length = 0 Then Exit Sub
            If IsMapped Then
                Try
                    moMMFStream.Seek(0, System.IO.SeekOrigin.Begin)
                    ' The mapped stream is copied from its start to its end.
                    moMMFStream.CopyTo(aoTarget)
                Catch ex As Exception
                    ' Errors are traced and passed on to the caller. The target may hold part of
                    ' the data.
                    Trace.WriteLine(ex.ToString)
                    Throw
                End Try
            Else
                ' Writes the raw 8-byte image of each value, Length * 8 bytes in all.
                Dim lbBytes(((Length * 8) - 1)) As Byte
                System.Buffer.BlockCopy(mfValues, 0, lbBytes, 0, lbBytes.Length)
                aoTarget.Write(lbBytes, 0, lbBytes.Length)
                lbBytes = Nothing
            End If
        End Sub


        ''' <summary>
        ''' The mapped path goes through a full copy and SetValues and so raises
        ''' ArrayValueChanged(-1); the in-memory path reverses in place with no event.
        ''' </summary>
        Public Overloads Sub Reverse()
            If IsMapped Then
                Dim afValues() As Double = GetValues()
                Array.Reverse(afValues)
                SetValues(afValues)
                afValues = Nothing
            Else
                Array.Reverse(mfValues)
            End If
        End Sub

        ''' <summary>
        ''' With abConvert and values present, converts every value into the new unit. A mapped
        ''' instance borrows mfValues as a scratch buffer and clears it afterwards. The final call
        ''' records the new unit even when nothing was converted.
        ''' </summary>
        Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
            If abConvert AndAlso Length > 0 Then
                Dim lfValues(UpperBound) As Double
                If IsMapped Then
                    mfValues = GetValues()
                    If UnitConversion.ConvertUnitArray(mfValues, lfValues, Me.Unit, aiNewUnit, True) Then
                        SetValues(lfValues)
                    End If
                    mfValues = Nothing
                Else
                    If UnitConversion.ConvertUnitArray(mfValues, lfValues, Me.Unit, aiNewUnit, True) Then
                        mfValues = lfValues
                    End If
                End If
                lfValues = Nothing
            End If
            SetUnit(aiNewUnit)
        End Sub

        Public Overloads Sub Add(ByVal Values() As Double)
            Add(mfValues, Values)
        End Sub

        Public Overloads Sub SetValue(ByVal Value As Double, ByVal Index As Integer)
            If IsMapped Then
                ' Raises the event with this element's index after the write.
                moAccessor.Write(Index * 8, Value)
            Else
                mfValues(Index) = Value
            End If
            OnArrayValueChanged(Index)
        End Sub

        Public Overloads Sub SetValue(ByVal Value As Double, ByVal Index As Integer, ByVal aiUnit As eUnit)
            Dim lfValue As Double
            ' Value is given in aiUnit and stored in this property's unit; a failed conversion
            ' leaves the element unchanged and raises nothing.
            If UnitConversion.ConvertUnit(Value, lfValue, aiUnit, Me.Unit) Then
                SetValue(lfValue, Index)
            End If
            Exit Sub
        End Sub

        Public Overloads Sub SetValues(ByVal Values() As Double)
            ' Length is set first so UpperBound already reflects the new size: four values give
            ' ReDim mfValues(3). The values are copied, so the caller's array is not kept.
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
            Dim lfValues(Values.GetUpperBound(0)) As Double
            If UnitConversion.ConvertUnitArray(Values, lfValues, aiUnit, Me.Unit, True) Then
                If IsMapped Then
                    ' This inner SetValues already raises ArrayValueChanged(-1), so the mapped
                    ' path raises it twice; the unmapped path adopts the freshly converted array.
                    SetValues(lfValues)
                    mfValues = Nothing
                Else
                    mfValues = lfValues
                End If
                Length = Values.Length
                OnArrayValueChanged(-1)
            End If
            Exit Sub
        End Sub

        Public Overloads Sub SetValues(ByVal Values() As Byte)
            ' Eight bytes form one value: 16 bytes give Length 2.
            Length = Values.Length \ 8
            If IsMapped Then
                Resize(Length, False)
                If Length <> 0 Then moAccessor.WriteArray(0, Values, 0, Values.Length)
            Else
                ReDim mfValues(UpperBound)
                System.Buffer.BlockCopy(Values, 0, mfValues, 0, Values.Length)
            End If
            OnArrayValueChanged(-1)
        End Sub

        ''' <summary>
        ''' Reads aiByteLength bytes from aoStream into storage; zero bytes empties the array with
        ''' no event. The previous length is restored if the mapped write reports failure or the
        ''' unmapped read throws.
        ''' </summary>
        Friend Overloads Sub SetValues(ByVal aoStream As System.IO.Stream, ByVal aiByteLength As Integer)

            If aiByteLength = 0 Then
                Resize(0, False)
                Exit Sub
            End If

            Dim oldLength As Integer = Length
            Resize(aiByteLength \ 8, False)
            If IsMapped Then
                If WriteToMemoryMappedFile(aoStream, aiByteLength) Then
                    OnArrayValueChanged(-1)
                Else
                    Resize(oldLength, False)
                End If
                Exit Sub
            End If

            Dim lbByte(aiByteLength - 1) As Byte
            Try
                Dim liRead As Integer = 0
                ' Stream.Read may return fewer bytes than asked, so reading repeats; a return of
                ' zero means the stream ended early and raises EndOfStreamException.
                Do While liRead < aiByteLength
                    Dim liCount As Integer = aoStream.Read(lbByte, liRead, aiByteLength - liRead)
                    If liCount <= 0 Then Throw New System.IO.EndOfStreamException()
                    liRead += liCount
                Loop
                System.Buffer.BlockCopy(lbByte, 0, mfValues, 0, aiByteLength)
                OnArrayValueChanged(-1)
            Catch ex As Exception
                Resize(oldLength, False)
                Throw
            End Try
            lbByte = Nothing

        End Sub


        Public Overloads Function ToString(ByVal Index As Integer) As String
            ' NumberDecimalDigits of -1 means use the unit's DecimalDigits with group separators;
            ' without units, the fallback is two decimals, and 3 digits builds the pattern
            ' "0.000".
            If HasUnits Then
                If NumberDecimalDigits = -1 Then
                    DisplayFormat.NumberDecimalDigits = Unit.DecimalDigits
                Else
                    DisplayFormat.NumberDecimalDigits = NumberDecimalDigits
                End If
                Return GetValue(Index).ToString("n", DisplayFormat)
            Else
                If NumberDecimalDigits = -1 Then
                    Return GetValue(Index).ToString("0.00")
                Else
                    Return GetValue(Index).ToString("0." & _
                                            New String("0"c, NumberDecimalDigits))
                End If
            End If
        End Function

        Public Overloads Function ToString(ByVal Index As Integer, ByVal aiUnitID As eUnit) As String
            Dim lfValue As Double
            If UnitConversion.ConvertUnit(GetValue(Index), lfValue, Unit.ID, aiUnitID) Then
                ' Decimal digits come from the target unit; a failed conversion returns Nothing.
                DisplayFormat.NumberDecimalDigits = LORDATIX.UnitConversion.Unit(aiUnitID).DecimalDigits
                Return lfValue.ToString("n", DisplayFormat)
            End If
        End Function

        Public Overloads Function GetEnumerator() As IEnumerator(Of Double) Implements IEnumerable(Of Double).GetEnumerator
            If IsMapped Then
                ' A mapped array is enumerated straight from the accessor over Length * 8 bytes;
                ' otherwise the managed array's own enumerator is used.
                Return New MMFDoubleEnumerator(moAccessor, Length * 8)
            Else
                Return DirectCast(mfValues, IEnumerable(Of Double)).GetEnumerator
            End If
        End Function

        Private Function FromSystemIEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Overrides Function Resize(ByVal aiLength As Integer, ByVal abPreserve As Boolean) As Boolean
            Return Resize(mfValues, aiLength, abPreserve)
        End Function

        ''' <summary>
        ''' Reorders by an index permutation: {5, 1, 3} with {1, 2, 0} becomes {1, 3, 5}, and
        ''' SetValues raises ArrayValueChanged(-1).
        ''' </summary>
        Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
            If Length = 0 Then Exit Sub
            Dim lfValues() As Double = GetValues(aiSortedIndexes)
            SetValues(lfValues)
            lfValues = Nothing
        End Sub

#End Region
    End Class

End Namespace

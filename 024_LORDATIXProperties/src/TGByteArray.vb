Imports System.IO.MemoryMappedFiles
Imports System.IO

''' <summary>
''' Bytes are kept either in miValues or, when a disk map path is given, in a memory-mapped file
''' read through moAccessor.
''' </summary>
Public Class TGByteArray
  Inherits IPropertyArray
  Implements IEnumerable(Of Byte)

  Private miValues As Byte() = {}

  Public Sub New(ByVal aiID As Integer)
    Me.New(aiID, "", "")
  End Sub

  Public Sub New(ByVal aiID As Integer, ByVal asName As String)
    Me.New(aiID, asName, "")
  End Sub

  Public Sub New(ByVal aiID As Integer, ByVal asName As String, ByVal asDiskMapPath As String)
    ID = aiID
    Name = asName
    DataType = eDataType.DTByteArray
    ElementByteSize = 1
    IsArray = True

    If String.IsNullOrEmpty(asDiskMapPath) Then
      ' Only mapped instances stay registered for finalization.
      GC.SuppressFinalize(Me)
    Else
      IsMapped = True
      msDiskMapPath = asDiskMapPath
    End If

    moReady.Push(True)
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
    miValues = Nothing
  End Sub

  Public Overloads Sub Add(ByVal Value As Byte)
    ' Grows by one element per call. For bulk data use Add(Byte()).
    Resize(Length + 1, True)
    SetValue(Value, UpperBound)
  End Sub

  Public Overloads Sub Add(ByVal Values As Byte())
    Add(miValues, Values)
  End Sub

  Overloads Function GetValue(ByVal Index As Integer) As Byte
    If IsMapped Then
      ' ElementByteSize is 1, so element index and byte offset are the same.
      Return moAccessor.ReadByte(Index)
    Else
      Return miValues(Index)
    End If
  End Function

  Public Overloads Function GetValues() As Byte()
    ' Always returns a new array, so callers may modify it without touching the stored values.
    If Length = 0 Then Return {}
    'create a new array and IMMUTABLY copy the contents of the original into it
    'we want a deep copy here
    Dim loTmp(UpperBound) As Byte

    If IsMapped Then
      'MemoryMapped file version of the function 

      'Use one HUGE seek to copy everything from the MMF to the output array
      moAccessor.ReadArray(0, loTmp, 0, Length)

    Else
      miValues.CopyTo(loTmp, 0)

    End If

    Return loTmp

  End Function

  Public Overloads Function GetValues(ByVal aiIndexes() As Integer) As Byte()
    Dim loResult() As Byte

    If Length = 0 Then Return {}

    'create a new array and IMMUTABLY copy the contents of the original into it
    Array.Resize(loResult, aiIndexes.Length)

    If IsMapped Then
      ' Below 900000 indexes, one ReadByte per index is used. Above it, a single full read into
      ' a temp array is used instead.
      If aiIndexes.Length < 900000 Then
        'Doing lot of seeks is faster when the collection size is much less than the amount we want to retreive
        'Under normal conditions 900000 seeks occur in about 95ms, reading 3.5MB in 5ms, so is still roughly 19 times faster in this case.
        For i = 0 To aiIndexes.Length - 1
          loResult(i) = moAccessor.ReadByte(aiIndexes(i))
        Next

      Else
        'when the array size gets unreasonable, one big read and using a temp array ends up being faster.

        Dim loTmp(UpperBound) As Byte
        moAccessor.ReadArray(0, loTmp, 0, Length)
        For i = 0 To aiIndexes.Length - 1
          loResult(i) = loTmp(aiIndexes(i))
        Next

      End If


    Else
      'memory array version - no tricks or safety needed.
      For i = 0 To aiIndexes.Length - 1
        loResult(i) = miValues(aiIndexes(i))

      Next

    End If

    Return loResult

  End Function

  Public Overloads Sub CopyTo(ByVal aiTargetArray() As Byte, ByVal aiTargetIndex As Integer)
    If IsMapped Then
      moAccessor.ReadArray(0, aiTargetArray, aiTargetIndex, Length)
    Else
      Array.Copy(miValues, 0, aiTargetArray, aiTargetIndex, Length)
    End If

  End Sub

  Public Overloads Sub CopyTo(ByVal aoTarget As Stream)
    Dim loSourceStream As MemoryMappedViewStream

    If Length = 0 Then Return

    If IsMapped Then
      loSourceStream = CreateMMViewStream()
      If loSourceStream IsNot Nothing Then
        Try
          ' A swallowed failure leaves aoTarget partly written with no error reported. The view
          ' stream is still disposed.
          loSourceStream.CopyTo(aoTarget)
        Catch ex As Exception
          'need to catch this, because the GZipStream often fails here. Invalid input values cause the GZip stream to abort and it becomes unresponsive
        End Try
        loSourceStream.Dispose()

      End If

    Else
      'memory array version - Pretty easy
      aoTarget.Write(miValues, 0, Length)

    End If

  End Sub


  Public Overloads Sub CopyTo(ByRef aiTargetArray() As Integer)
    ' ByRef so a null or wrong-sized target can be replaced. For example, Length 10 with an
    ' 8-element array gives a new 10-element array.
    If aiTargetArray Is Nothing OrElse aiTargetArray.Length <> Length Then ReDim aiTargetArray(UpperBound)

    If IsMapped Then

      Dim lbValues() As Byte = GetValues()

      For lIndex As Integer = 0 To UpperBound
        aiTargetArray(lIndex) = lbValues(lIndex)
      Next

    Else

      For lIndex As Integer = 0 To UpperBound
        aiTargetArray(lIndex) = miValues(lIndex)
      Next

    End If

  End Sub

  Public Overloads Sub Remove(ByVal Value As Byte)
    'we are using lists behind the scenes
    'so add and remove should be easier

    'Make Sure that Length and Array are coordinated
    Dim loValues As List(Of Byte) = New List(Of Byte)(If(IsMapped, GetValues(), miValues))

    ' Only the first matching byte is removed.
    If loValues.Remove(Value) Then
      If IsMapped Then
        moAccessor.WriteArray(0, loValues.ToArray, 0, loValues.Count)
        Me.Resize(loValues.Count, True)
      Else
        miValues = loValues.ToArray
        Length -= 1
      End If

      ' Index -1 tells listeners the whole array changed.
      Me.OnArrayValueChanged(-1)

    End If
  End Sub

  Public Overrides Function Resize(ByVal aiLength As Integer, ByVal abPreserve As Boolean) As Boolean
    Return Me.Resize(miValues, aiLength, abPreserve)
  End Function

  Public Overloads Sub SetValue(ByVal Value As Byte, ByVal Index As Integer)
    If IsMapped Then
      moAccessor.Write(Index, Value)
    Else
      miValues(Index) = Value
    End If

    ' Unlike the scalar types, this raises the event even if the byte was unchanged.
    Me.OnArrayValueChanged(Index)
  End Sub

  Public Overloads Sub SetValues(ByVal Values() As Byte)
    If Values Is Nothing OrElse Values.Length = 0 Then
      Me.Resize(0, False)
      Me.OnArrayValueChanged(-1)
      Return

    End If

    ' Contents are not preserved because every element is overwritten next.
    Me.Resize(Values.Length, False)
    Me.SetValues(Values, 0)
  End Sub

  Public Overloads Sub SetValues(ByVal Values() As Byte, ByVal aiTargetIndex As Integer)
    SetValues(miValues, Values, aiTargetIndex)
  End Sub

  Friend Overloads Sub SetValues(ByVal aoStream As Stream, ByVal aiByteLength As Integer)
    If aiByteLength = 0 Then
      Me.Resize(0, False)
      Return
    End If

    Dim liCurrentLength As Integer

    'upsize - Overlapped Streaming
    liCurrentLength = Length
    Me.Resize(aiByteLength, False)

    If IsMapped Then
      If WriteToMemoryMappedFile(aoStream, aiByteLength) Then
        Me.OnArrayValueChanged(-1)
      Else
        Me.Resize(liCurrentLength, False)
      End If

    Else
      Try
        If ReadBytes(aoStream, miValues, aiByteLength) < aiByteLength Then Throw New EndOfStreamException()
        Me.OnArrayValueChanged(-1)

      Catch ex As Exception
        'reset length on failure.
        Me.Resize(liCurrentLength, False)

      End Try

    End If

  End Sub

  Public Function GetEnumerator() As IEnumerator(Of Byte) Implements IEnumerable(Of Byte).GetEnumerator
    If IsMapped Then
      Return New MMFByteEnumerator(moAccessor, Length)

    Else
      Return DirectCast(miValues, IEnumerable(Of Byte)).GetEnumerator

    End If

  End Function

  ''' <summary>
  ''' aiSortedIndexes lists source positions in output order. Values {30,10,20} with {1,2,0}
  ''' become {10,20,30}.
  ''' </summary>
  Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
    If Length = 0 Then Return
    SetValues(GetValues(aiSortedIndexes))
  End Sub

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function
End Class

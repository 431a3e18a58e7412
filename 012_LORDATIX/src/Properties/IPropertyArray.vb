' Holds the elements of an array-valued property in one of two places: a plain array owned by the
' derived class, or a memory-mapped temporary file when IsMapped is set. Derived classes send
' changes through the generic Resize, Add and SetValues helpers. These check IsMapped and write
' either into that array or through moAccessor at byte offset index × ElementByteSize.
' ResizeMapping throws away and rebuilds the whole mapping on every resize, so an accessor or
' stream taken before a resize must not be used after it. Dispose releases the mapping and deletes
' the backing file.
Imports System.IO
Imports System.IO.MemoryMappedFiles

Namespace Properties
    Public MustInherit Class IPropertyArray
        Inherits IProperty
        Implements IDisposable

        ''' <summary>
        ''' Counts elements, not bytes. It is kept apart from the mapping because a preserving
        ''' shrink leaves the file larger than Length × ElementByteSize.
        ''' </summary>
        Private miLength As Integer
        Private miElementByteSize As Integer
        Private moFile As MemoryMappedFile
        ''' <summary>
        ''' Covers the first Length × ElementByteSize bytes of moFile. It is Nothing while unmapped
        ''' and after a resize to zero.
        ''' </summary>
        Protected moAccessor As MemoryMappedViewAccessor
        ''' <summary>
        ''' Passed to Utility.GetTempFileName the first time a backing file is needed.
        ''' </summary>
        Protected msDiskMapPath As String
        ''' <summary>
        ''' Path of the backing file. It stays empty until the first mapped resize to a non-zero
        ''' size, and every later resize reuses the same file.
        ''' </summary>
        Private msFile As String = ""
        Private disposedValue As Boolean ' To detect redundant calls

        Protected Sub New()
            MyBase.New()
        End Sub

        Public Property ElementByteSize As Integer
            Get
                Return Me.miElementByteSize
            End Get
            Protected Set(ByVal value As Integer)
                Me.miElementByteSize = value
            End Set
        End Property

        Public Property Length As Integer
            Get
                Return Me.miLength
            End Get
            Protected Set(ByVal value As Integer)
                Me.miLength = value
            End Set
        End Property

        Public ReadOnly Property UpperBound As Integer
            Get
                Return (Me.miLength - 1)
            End Get
        End Property

        ''' <summary>
        ''' Chooses the storage that every helper below uses, and decides whether Dispose deletes a
        ''' backing file.
        ''' </summary>
        Protected Property IsMapped As Boolean

        Public MustOverride Sub Sort(aiSortedIndexes As Integer())

        Public MustOverride Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean

        ''' <summary>
        ''' Views are disposed before the mapping that backs them, and the fields are set to Nothing
        ''' so a repeated call does nothing.
        ''' </summary>
        Protected Sub RemoveMapping()
            If Me.moAccessor IsNot Nothing Then
                Me.moAccessor.Dispose()
                Me.moAccessor = Nothing
            End If

            If Me.moFile IsNot Nothing Then
                Me.moFile.Dispose()
                Me.moFile = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Worked example with ElementByteSize 8 and aiSize 100, which gives a capacity of 800
        ''' bytes. With preserve and a 400-byte file, the file is opened with capacity 800, which
        ''' grows it. With preserve and a 1600-byte file, all 1600 bytes are mapped and only the
        ''' accessor stops at 800. Without preserve, the file is recreated at 800 bytes and the old
        ''' values are lost.
        ''' </summary>
        Protected Sub ResizeMapping(ByVal aiSize As Integer, abPreserve As Boolean)
            Dim liNewCapacity As Integer

            liNewCapacity = aiSize * Me.ElementByteSize

            ' For now, just blast everything.
            Me.RemoveMapping()

            ' A zero size maps nothing. An existing backing file is truncated to empty, and
            ' moAccessor stays Nothing.
            If aiSize = 0 Then
                If Not String.IsNullOrEmpty(Me.msFile) Then
                    File.WriteAllBytes(Me.msFile, New Byte() {})
                End If
            Else
                ' Make sure we have a real file to map to
                If String.IsNullOrEmpty(Me.msFile) Then
                    Me.msFile = Utility.GetTempFileName(Me.msDiskMapPath)
                End If

                ' Now that we have the file, map it
                If abPreserve Then
                    ' Growing past the file's size extends the file to the new capacity. Otherwise the
                    ' file is mapped at its current size and only the accessor is limited.
                    If liNewCapacity > New FileInfo(Me.msFile).Length Then
                        Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Open, System.IO.Path.GetFileNameWithoutExtension(Me.msFile), liNewCapacity)
                    Else
                        Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Open, System.IO.Path.GetFileNameWithoutExtension(Me.msFile))
                    End If
                Else
                    Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Create, System.IO.Path.GetFileNameWithoutExtension(Me.msFile), liNewCapacity)
                End If
                ' The accessor spans exactly the new capacity, so mapped writes past Length
                ' elements fail even when the file is larger.
                Me.moAccessor = Me.moFile.CreateViewAccessor(0, liNewCapacity)
            End If
        End Sub

        ''' <summary>
        ''' Opens a stream over the same bytes as the accessor. Any failure gives Nothing, including
        ''' the case where no mapping exists after a resize to zero.
        ''' </summary>
        Protected Function CreateMMViewStream() As MemoryMappedViewStream
            Try
                Return Me.moFile.CreateViewStream(0, Me.moAccessor.Capacity)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Passes aiLength to Utility.StreamCopy and copies into the start of the mapping through a
        ''' short-lived stream. Returns False if no stream could be opened or if the copy threw.
        ''' </summary>
        Protected Function WriteToMemoryMappedFile(ByVal aoStream As Stream, ByVal aiLength As Integer) As Boolean
            Dim loStream As MemoryMappedViewStream = Me.CreateMMViewStream()
            If loStream IsNot Nothing Then
                Try
                    Utility.StreamCopy(aoStream, loStream, aiLength)
                    Return True
                Catch ex As Exception
                Finally
                    loStream.Dispose()
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only mapped instances have a file to delete. The disposing flag is not consulted, and
        ''' disposedValue makes later calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If Me.IsMapped Then
                    Me.RemoveMapping()

                    If IO.File.Exists(Me.msFile) Then
                        IO.File.Delete(Me.msFile)
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' liStart is read before Resize because Resize updates Length. Example: with Length 5 and
        ''' three new values, the array grows to 8 and writing starts at element 5. aoExistingValues
        ''' is ByRef so that, when a caller passes its own field, the values land in the array that
        ''' the overridden Resize reallocated.
        ''' </summary>
        Protected Sub Add(Of T As Structure)(ByRef aoExistingValues As T(), ByVal aoNewValues As T())
            If (aoNewValues.Length > 0) Then
                Dim liStart As Integer = Me.Length
                Me.Resize(Me.Length + aoNewValues.Length, True)
                If Me.IsMapped Then
                    Me.moAccessor.WriteArray(Of T)((liStart * Me.ElementByteSize), aoNewValues, 0, aoNewValues.Length)
                Else
                    aoNewValues.CopyTo(aoExistingValues, liStart)
                End If

                OnArrayValueChanged(-1)
            End If
        End Sub

        ''' <summary>
        ''' A length of 0 gives an empty array, since ReDim 0 To -1 has no elements. Any exception
        ''' returns False with Length unchanged, because Length is assigned only after the storage
        ''' step succeeds.
        ''' </summary>
        Protected Function Resize(Of T)(ByRef aoValues As T(), ByVal aiLength As Integer, ByVal abPreserve As Boolean) As Boolean
            Try
                If Me.IsMapped Then
                    ResizeMapping(aiLength, abPreserve)
                Else
                    If abPreserve Then
                        ReDim Preserve aoValues(0 To aiLength - 1)
                    Else
                        ReDim aoValues(0 To aiLength - 1)
                    End If
                End If
                Me.Length = aiLength

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Empty input returns before any check and raises no change event. Example: with Length
        ''' 10, three values at index 8 need 11 slots, so ArgumentOutOfRangeException is thrown.
        ''' </summary>
        Protected Sub SetValues(Of T As Structure)(ByVal aoValues As T(), ByVal aoNewValues As T(), ByVal aiTargetIndex As Integer)
            ' Make sure that input doesn't exceed our size
            If aoNewValues.Length = 0 Then
                Exit Sub
            ElseIf (aoNewValues.Length + aiTargetIndex > Me.Length) Then
                ' ERROR: array out of bounds
                Throw New ArgumentOutOfRangeException(NameOf(aiTargetIndex))
            End If

            If (Me.IsMapped) Then
                Me.moAccessor.WriteArray(Of T)((aiTargetIndex * Me.ElementByteSize), aoNewValues, 0, aoNewValues.Length)
            Else
                aoNewValues.CopyTo(aoValues, aiTargetIndex)
            End If

            OnArrayValueChanged(-1)
        End Sub

    End Class
End Namespace

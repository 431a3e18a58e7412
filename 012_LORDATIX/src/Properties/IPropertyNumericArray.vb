' Stores the elements of a numeric array property either in a derived class's array or, when
' IsMapped is set, in a memory-mapped temporary file at byte offset index × ElementByteSize. Each
' mapping also gets one long-lived read/write view stream alongside the accessor.
' WriteToMemoryMappedFile reuses that stream, and ResizeMapping rebuilds stream and accessor
' together. Resize raises its own change notification after updating Length. SetValues accepts
' either a whole array or an ArraySegment. Dispose removes the mapping and deletes the backing
' file through Utility.DeleteFile.
Imports System.IO
Imports System.IO.MemoryMappedFiles

Namespace Properties
    Public MustInherit Class IPropertyNumericArray
        Inherits IPropertyNumeric
        Implements IDisposable

        Private miLength As Integer
        Private miElementByteSize As Integer
        Private moFile As MemoryMappedFile
        Protected moAccessor As MemoryMappedViewAccessor
        ''' <summary>
        ''' A single stream over the same bytes as moAccessor. Its Position carries over between
        ''' calls, and it is Nothing whenever moAccessor is.
        ''' </summary>
        Protected moMMFStream As MemoryMappedViewStream
        Protected msDiskMapPath As String
        ''' <summary>
        ''' Stays empty until the first mapped resize to a non-zero size. After that, every later
        ''' resize remaps this same file.
        ''' </summary>
        Protected msFile As String = ""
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

        Protected Property IsMapped As Boolean

        Public MustOverride Sub Sort(aiSortedIndexes As Integer())

        Public MustOverride Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean

        ''' <summary>
        ''' The stream and accessor are released before the mapping they view, and all three are
        ''' left Nothing so a second call does nothing.
        ''' </summary>
        Protected Sub RemoveMapping()
            If Me.moMMFStream IsNot Nothing Then
                Me.moMMFStream.Dispose()
                Me.moMMFStream = Nothing
            End If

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
        ''' Worked example with ElementByteSize 4 and aiSize 250, which gives a capacity of 1000
        ''' bytes. With preserve, a smaller file grows to 1000, while a larger one is mapped whole
        ''' and only the views stop at 1000. Without preserve, FileMode.Create recreates the file
        ''' and earlier values are lost.
        ''' </summary>
        Protected Sub ResizeMapping(ByVal aiSize As Integer, abPreserve As Boolean)
            Dim liNewCapacity As Integer

            liNewCapacity = aiSize * Me.ElementByteSize

            ' For now, just blast everything.
            Me.RemoveMapping()

            ' At size zero no views are created, so moAccessor and moMMFStream stay Nothing and
            ' the file is only truncated.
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
                    ' file is mapped at its current size, and only the views are limited.
                    If liNewCapacity > New FileInfo(Me.msFile).Length Then
                        Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Open, System.IO.Path.GetFileNameWithoutExtension(Me.msFile), liNewCapacity)
                    Else
                        Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Open, System.IO.Path.GetFileNameWithoutExtension(Me.msFile))
                    End If
                Else
                    Me.moFile = MemoryMappedFile.CreateFromFile(Me.msFile, FileMode.Create, System.IO.Path.GetFileNameWithoutExtension(Me.msFile), liNewCapacity)
                End If
                Me.moAccessor = Me.moFile.CreateViewAccessor(0, liNewCapacity)
                ' Created once per mapping and kept until the next RemoveMapping, rather than
                ' opened for each write.
                Me.moMMFStream = Me.moFile.CreateViewStream(0, liNewCapacity, MemoryMappedFileAccess.ReadWrite)
            End If
        End Sub

        ''' <summary>
        ''' The shared stream is rewound first because the previous copy left its Position at the
        ''' end of the data. With no mapping, moMMFStream is Nothing and the catch returns False.
        ''' </summary>
        Protected Function WriteToMemoryMappedFile(ByVal aoStream As Stream, ByVal aiLength As Integer) As Boolean
            Try
                Me.moMMFStream.Seek(0, SeekOrigin.Begin)
                Utility.StreamCopy(aoStream, Me.moMMFStream, aiLength)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Only mapped instances delete a file. disposedValue makes repeated calls do nothing,
        ''' whatever the disposing flag.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If Me.IsMapped Then
                    Me.RemoveMapping()

                    If IO.File.Exists(Me.msFile) Then
                        Utility.DeleteFile(Me.msFile)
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
        ''' liStart is captured before Resize changes Length. Example: with Length 3, adding two
        ''' values writes at elements 3 and 4. aoExistingValues is ByRef so a caller passing its own
        ''' field writes into the array the overridden Resize reallocated.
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
        ''' Length is set before OnArrayValueChanged so handlers see the new size. A failure returns
        ''' False before either of those steps.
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
                OnArrayValueChanged(-1)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Wraps the whole array as a segment with Offset 0 and Count equal to its length.
        ''' </summary>
        Protected Sub SetValues(Of T As Structure)(ByVal aoValues As T(), ByVal aoNewValues As T(), ByVal aiTargetIndex As Integer)
            SetValues(aoValues, New ArraySegment(Of T)(aoNewValues), aiTargetIndex)
        End Sub

        ''' <summary>
        ''' Example: Offset 2, Count 3, aiTargetIndex 4 and ElementByteSize 8 copy source elements 2
        ''' to 4 into elements 4 to 6, at byte offset 32 when mapped. This needs a Length of at
        ''' least 7. An empty segment returns without raising an event.
        ''' </summary>
        Protected Sub SetValues(Of T As Structure)(ByVal aoValues As T(), ByVal aoNewValues As ArraySegment(Of T), ByVal aiTargetIndex As Integer)
            If aoNewValues.Count = 0 Then
                Exit Sub
            End If

            ' Make sure that input doesn't exceed our size
            If (aoNewValues.Count + aiTargetIndex > Me.Length) Then
                ' ERROR: array out of bounds
                Throw New ArgumentOutOfRangeException(NameOf(aiTargetIndex))
            End If

            If (Me.IsMapped) Then
                Me.moAccessor.WriteArray(Of T)((aiTargetIndex * Me.ElementByteSize), aoNewValues.Array, aoNewValues.Offset, aoNewValues.Count)
            Else
                Array.Copy(aoNewValues.Array, aoNewValues.Offset, aoValues, aiTargetIndex, aoNewValues.Count)
            End If

            OnArrayValueChanged(-1)
        End Sub
    End Class
End Namespace

''' <summary>
''' Enumerates Single values stored back to back in a memory-mapped view, reading four bytes per
''' step from offset zero up to a given byte count. MoveNext advances a byte offset and caches the
''' value that Current returns, and Current is NaN before the first and after the last step.
''' Disposing only drops the accessor reference without disposing it, after which Current throws.
''' </summary>
Public NotInheritable Class MMFSingleEnumerator
  Implements IEnumerator(Of Single)

#Region "Fields"

  Private miIndex As Integer
  Private ReadOnly miByteCount As Integer
  Private mfCurrent As Single = Single.NaN
  Private moAccessor As IO.MemoryMappedFiles.MemoryMappedViewAccessor
  Private disposedValue As Boolean

#End Region

#Region "Properties"

  Public ReadOnly Property Current As Single Implements IEnumerator(Of Single).Current
    Get
      If moAccessor Is Nothing Then Throw New InvalidOperationException
      Return mfCurrent
    End Get
  End Property

  Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
    Get
      Return Current
    End Get
  End Property
#End Region

#Region "Methods"

  Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
    If miIndex = miByteCount Then
      mfCurrent = Single.NaN
      Return False
    Else
      ' Reads four bytes at the offset, so a byte count of 12 gives reads at 0, 4 and 8, and the
      ' fourth call finds the offset at 12 and returns False.
      mfCurrent = moAccessor.ReadSingle(miIndex)
      miIndex = miIndex + 4
      Return True
    End If
  End Function

  Public Sub Reset() Implements IEnumerator.Reset
    Throw New NotSupportedException
  End Sub

  Private Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      If disposing Then
        moAccessor = Nothing
      End If
    End If
    disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region "Constructor"

  Public Sub New(ByVal aoAccessor As IO.MemoryMappedFiles.MemoryMappedViewAccessor, aiByteCount As Integer)
    moAccessor = aoAccessor
    miByteCount = aiByteCount
  End Sub

#End Region

End Class

' Reads DateTime values stored back to back in a memory-mapped view, eight bytes each. It starts
' at offset 0 and runs until the byte count given to the constructor is reached, moving forward
' only.
Imports System.IO.MemoryMappedFiles

Public NotInheritable Class MMFDateTimeEnumerator
	Implements IEnumerator(Of DateTime)

	Private miIndex As Integer
	Private ReadOnly miByteCount As Integer
	Private mdCurrent As DateTime
	Private moAccessor As MemoryMappedViewAccessor
	Private disposedValue As Boolean

	Public ReadOnly Property Current() As DateTime Implements IEnumerator(Of DateTime).Current
		Get
			If moAccessor Is Nothing Then Throw New InvalidOperationException()
			Return mdCurrent
		End Get
	End Property
	Private ReadOnly Property ObjectCurrent() As Object Implements IEnumerator.Current
		Get
			Return Current
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		' The count is in bytes, so it must be a multiple of 8 for this equality test to end the
		' walk. A count of 24 reads offsets 0, 8 and 16, then returns False.
		If Me.miIndex = miByteCount Then
			Me.mdCurrent = Nothing
			Return False
		End If
		Me.moAccessor.Read(Me.miIndex, Me.mdCurrent)
		Me.miIndex += 8
		Return True
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		Throw New NotSupportedException()
	End Sub

	Private Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				' Only the reference is dropped, which makes Current throw; the accessor itself is
				' not disposed here.
				Me.moAccessor = Nothing
			End If
		End If
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing) above.
		Me.Dispose(True)
		System.GC.SuppressFinalize(Me)
	End Sub

	Public Sub New(ByVal aoAccessor As MemoryMappedViewAccessor, ByVal aiByteCount As Integer)
		Me.moAccessor = aoAccessor
		Me.miByteCount = aiByteCount
	End Sub
End Class

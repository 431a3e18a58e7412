' Walks a memory-mapped view one byte at a time, from offset 0 up to the byte count given to the
' constructor. It is forward-only, and it stops working once the accessor reference is released.
Imports System.IO.MemoryMappedFiles

Public NotInheritable Class MMFByteEnumerator
	Implements IEnumerator(Of Byte)

	Private miIndex As Integer
	Private ReadOnly miByteCount As Integer
	Private miCurrent As Byte
	Private moAccessor As MemoryMappedViewAccessor
	Private disposedValue As Boolean

	Public ReadOnly Property Current() As Byte Implements IEnumerator(Of Byte).Current
		Get
			' Dispose clears the accessor, so reading Current after disposal throws. Before the
			' first MoveNext it returns 0.
			If moAccessor Is Nothing Then Throw New InvalidOperationException()
			Return miCurrent
		End Get
	End Property
	Private ReadOnly Property ObjectCurrent() As Object Implements IEnumerator.Current
		Get
			Return Current
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		' The offset counts bytes, so a count of 3 reads offsets 0, 1 and 2, and the fourth call
		' returns False.
		If Me.miIndex = miByteCount Then
			Me.miCurrent = 0
			Return False
		End If
		Me.miCurrent = Me.moAccessor.ReadByte(Me.miIndex)
		Me.miIndex += 1
		Return True
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		Throw New NotSupportedException()
	End Sub

	Private Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				' Only the reference is dropped; the accessor itself is not disposed here.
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

' Reads doubles stored back to back in a memory-mapped view, eight bytes each, from offset 0 until
' the constructor's byte count is reached. It moves forward only, and Reset is unsupported.
Imports System.IO.MemoryMappedFiles

Public NotInheritable Class MMFDoubleEnumerator
	Implements IEnumerator(Of Double)

	Private miIndex As Integer
	Private ReadOnly miByteCount As Integer
	''' <summary>
	''' NaN marks that there is no current value, both before the first MoveNext and after the end.
	''' </summary>
	Private mfCurrent As Double = Double.NaN
	Private moAccessor As MemoryMappedViewAccessor
	Private disposedValue As Boolean

	Public ReadOnly Property Current() As Double Implements IEnumerator(Of Double).Current
		Get
			If moAccessor Is Nothing Then Throw New InvalidOperationException()
			Return mfCurrent
		End Get
	End Property
	Private ReadOnly Property ObjectCurrent() As Object Implements IEnumerator.Current
		Get
			Return Current
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		' The count is in bytes, not elements, so it must be a multiple of 8. Three doubles need a
		' count of 24, giving reads at offsets 0, 8 and 16.
		If Me.miIndex = miByteCount Then
			Me.mfCurrent = Double.NaN
			Return False
		End If
		Me.mfCurrent = Me.moAccessor.ReadDouble(Me.miIndex)
		Me.miIndex += 8
		Return True
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		Throw New NotSupportedException()
	End Sub

	Private Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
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

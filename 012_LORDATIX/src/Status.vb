''' <summary>
''' Building block to handle process/thread waiting on 
''' initialization while object is being intialized by another process/thread.
''' </summary>
Public Class Status

	''' <summary>
	''' The initial True sits at the bottom and is never popped, because Pop runs only when the
	''' top is False.
	''' </summary>
	Private moReady As New Stack(Of Boolean)(New Boolean() {True})

	''' <summary>
	''' Mechanism to declare whether an object is ready for use.
	''' </summary>
	''' <value>Boolean.</value>
	Public Property Ready() As Boolean
		Get
			Return moReady.Peek
		End Get
		Set(ByVal value As Boolean)
			' Each False pushes and each True pops one, so Ready reads True again only after
			' as many True settings as False ones.
			If value Then
				If Not moReady.Peek Then
					moReady.Pop()
				End If
			Else
				moReady.Push(False)
			End If
		End Set
	End Property

End Class

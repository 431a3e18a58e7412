Imports System.Collections
''' <summary>
''' The class is both the enumerable and the enumerator. GetEnumerator returns this same instance,
''' reset, so a second For Each starts again from the last item.
''' </summary>
Public NotInheritable Class ListReverseEnumerator
  Implements IEnumerable, IEnumerator
  '--------------------------------------------------------------------------------------------------
  Private miPosition As Integer
  Private moList As IList
  '--------------------------------------------------------------------------------------------------
  Public Sub New(ByVal aoList As IList)
    moList = aoList
    ' Starts one past the last item; MoveNext must run before Current is read. The count is taken
    ' now, so later list changes are not tracked.
    miPosition = moList.Count
  End Sub 'New

  '--------------------------------------------------------------------------------------------------
  Public ReadOnly Property Current() As Object Implements Collections.IEnumerator.Current
    Get
      Try
        Return moList.Item(miPosition)
      Catch ex As IndexOutOfRangeException
        '--- Position out of limits ---
        Throw New InvalidOperationException
      Catch ex As ArgumentOutOfRangeException
        '--- Position out of limits ---
        Throw New InvalidOperationException
      End Try
    End Get
  End Property 'Current
  '..................................................................................................
  Public Function MoveNext() As Boolean Implements Collections.IEnumerator.MoveNext
    miPosition -= 1
    ' Becomes False once the position drops below zero, and it stays False on further calls.
    Return miPosition > -1
  End Function 'MoveNext
  '..................................................................................................
  Public Sub Reset() Implements Collections.IEnumerator.Reset
    miPosition = moList.Count
  End Sub 'Reset
  '..................................................................................................
  Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
    Reset()
    Return Me
  End Function 'GetEnumerator
  '--------------------------------------------------------------------------------------------------
End Class 'ListReverseEnumerator

' Enumerates an IDictionary's values from the last key to the first, in the reverse of the
' dictionary's own key order, with one object serving as both enumerable and enumerator. The keys
' are copied into a String array at construction, and Current looks each value up in the live
' dictionary by its copied key. GetEnumerator rewinds and returns the same instance, so two loops
' over one object share a single cursor.
Imports System.Collections
Public NotInheritable Class CollectionReverseEnumerator
  Implements IEnumerable, IEnumerator
  '--------------------------------------------------------------------------------------------------
  Private msKeys() As String
  Private miPosition As Integer
  Private moCollection As IDictionary
  '--------------------------------------------------------------------------------------------------
  Public Sub New(ByVal aoCollection As IDictionary)
    moCollection = aoCollection
    ' An upper bound of Count - 1 gives Count slots; an empty dictionary gets a zero-length array,
    ' and MoveNext then returns False at once.
    ReDim msKeys(moCollection.Count - 1)
    moCollection.Keys.CopyTo(msKeys, 0)
    miPosition = moCollection.Count
  End Sub 'New
  '..................................................................................................
  Public ReadOnly Property Current() As Object Implements Collections.IEnumerator.Current
    Get
      Return moCollection.Item(msKeys(miPosition))
    End Get
  End Property 'Current
  '..................................................................................................
  Public Function MoveNext() As Boolean Implements Collections.IEnumerator.MoveNext
    miPosition -= 1
    Return miPosition > -1
  End Function 'MoveNext
  '..................................................................................................
  Public Sub Reset() Implements Collections.IEnumerator.Reset
    miPosition = msKeys.Length
  End Sub 'Reset
  '..................................................................................................
  Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
    Reset()
    Return Me
  End Function 'GetEnumerator
  '--------------------------------------------------------------------------------------------------
End Class 'CollectionReverseEnumerator

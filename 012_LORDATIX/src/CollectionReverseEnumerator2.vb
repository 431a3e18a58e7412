' Walks an IDictionary's values backwards, from the last key the dictionary enumerates to the
' first, acting as its own enumerator. The keys are copied into an Object array at construction,
' so keys of any type can be held, while values are read from the live dictionary on each Current.
' GetEnumerator rewinds and hands back this same instance.
Imports System.Collections
Public NotInheritable Class CollectionReverseEnumerator2
  Implements IEnumerable, IEnumerator
  '--------------------------------------------------------------------------------------------------
#Disable Warning IDE1006 'Namensformat überprüfen
  Private moKeys() As Object
#Enable Warning IDE1006 'Namensformat überprüfen
  Private miPosition As Integer
  Private moCollection As IDictionary
  '--------------------------------------------------------------------------------------------------
  Public Sub New(ByVal aoCollection As IDictionary)
    moCollection = aoCollection
    ReDim moKeys(moCollection.Count - 1)
    moCollection.Keys.CopyTo(moKeys, 0)
    ' Starts one past the last key so that the first MoveNext lands on index Count - 1; with three
    ' keys the visits are indexes 2, 1 and 0, and then MoveNext returns False.
    miPosition = moCollection.Count
  End Sub 'New
  '..................................................................................................
  Public ReadOnly Property Current() As Object Implements Collections.IEnumerator.Current
    Get
      Return moCollection.Item(moKeys(miPosition))
    End Get
  End Property 'Current
  '..................................................................................................
  Public Function MoveNext() As Boolean Implements Collections.IEnumerator.MoveNext
    miPosition -= 1
    Return miPosition > -1
  End Function 'MoveNext
  '..................................................................................................
  Public Sub Reset() Implements Collections.IEnumerator.Reset
    miPosition = moKeys.Length
  End Sub 'Reset
  '..................................................................................................
  Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
    Reset()
    Return Me
  End Function 'GetEnumerator
  '--------------------------------------------------------------------------------------------------
End Class 'CollectionReverseEnumerator2

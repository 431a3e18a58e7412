''' <summary>
''' Keeps unique strings under small positive integer keys, sorted by key, with an ID that is fixed
''' at construction.
''' </summary>
Public NotInheritable Class DynamicTable4
  Inherits SortedList(Of Integer, String)

  Private miID As Integer
  Public Sub New(ByVal aiID As Integer)
    Me.miID = aiID
  End Sub
  Public ReadOnly Property ID() As Integer
    Get
      Return Me.miID
    End Get
  End Property 'ID

  '--------------------------------------------------------------------------------------------------
  Public Shadows Function Add(ByVal asText As String) As Integer
    ' Adding a string that is already present returns its existing key instead of creating a
    ' duplicate entry.
    Dim iKey As Integer = Me.KeyOf(asText)
    If iKey = -1 Then
      ' Takes the lowest unused key from 1 upward, so with keys 1, 2 and 4 in use the new string
      ' gets 3.
      For iKey = 1 To Integer.MaxValue
        If Me.ContainsKey(iKey) = False Then
          MyBase.Add(iKey, asText)
          Return iKey
        End If
      Next 'iKey
    Else
      Return iKey
    End If
  End Function 'Add
  '..................................................................................................
  Public Shadows Sub Remove(ByVal asValue As String)
    Dim iIndex = Me.IndexOfValue(asValue)
    If iIndex <> -1 Then Me.RemoveAt(iIndex)
  End Sub 'Remove
  '..................................................................................................
  Public Function KeyOf(ByVal asValue As String) As Integer       'Searches the given value and returns the key; else returns -1
    ' IndexOfValue searches the values one by one with a case-sensitive comparison; keys added
    ' here start at 1, so -1 marks absence.
    Dim iIndex As Integer = Me.IndexOfValue(asValue)
    If iIndex <> -1 Then
      Return Me.Keys(iIndex)
    Else
      Return -1
    End If
  End Function 'KeyOf

  '--------------------------------------------------------------------------------------------------
End Class 'DynamicTable4

''' <summary>
''' Stores each entry of a DevExpress checked list as a ListItem pairing display text with an
''' Integer or String value, then finds, reads and removes entries by that value or by position.
''' Each lookup casts every Value to the ListItem type of the overload called, so a list should hold
''' one value type only. A mismatched entry met before a match raises InvalidCastException.
''' </summary>
Public NotInheritable Class DXCheckedListBox
  Inherits DevExpress.XtraEditors.CheckedListBoxControl

#Region " Properties "

  ''' <summary>
  ''' Returns the item whose string value matches the given value, otherwise returns Nothing.
  ''' </summary>
  Default Public ReadOnly Property ItemByValue(ByVal asValue As String) As DevExpress.XtraEditors.Controls.CheckedListBoxItem
    Get
      ' Scans in list order and returns the first entry whose value equals asValue, so a later
      ' duplicate is never returned.
      For Each loItem As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Items
        If DirectCast(loItem.Value, ListItem(Of String)).Value = asValue Then
          Return loItem
        End If
      Next
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Returns the item whose integer value matches the given value, otherwise returns Nothing.
  ''' </summary>
  Default Public ReadOnly Property ItemByValue(ByVal aiValue As Integer) As DevExpress.XtraEditors.Controls.CheckedListBoxItem
    Get
      For Each loItem As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Items
        If DirectCast(loItem.Value, ListItem(Of Integer)).Value = aiValue Then
          Return loItem
        End If
      Next
      Return Nothing
    End Get
  End Property

#End Region

#Region " Methods "

  ''' <summary>
  ''' Creates a CheckedListBoxItem with the given value and adds it to the CheckedListBoxControl.
  ''' </summary>
  Public Sub AddItem(ByVal asText As String, ByVal aiValue As Integer)
    ' The ListItem becomes the entry's Value, which is what every lookup here casts back.
    Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem(New ListItem(Of Integer)(asText, aiValue)))
  End Sub
  ''' <summary>
  ''' Creates a CheckedListBoxItem with the given value and adds it to the CheckedListBoxControl.
  ''' </summary>
  Public Sub AddItem(ByVal asText As String, ByVal asValue As String)
    Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem(New ListItem(Of String)(asText, asValue)))
  End Sub

  Public Function FindIndex(ByVal aiValue As Integer) As Integer
    ' Stays -1 when nothing matches, including on an empty list.
    Dim liResult As Integer = -1
    Dim liItemIndex As Integer = 0
    For Each loItem As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Items
      If DirectCast(loItem.Value, ListItem(Of Integer)).Value = aiValue Then
        liResult = liItemIndex
        Exit For
      End If
      liItemIndex += 1
    Next
    Return liResult
  End Function

  Public Function FindIndex(ByVal asValue As String) As Integer
    Dim liResult As Integer = -1
    ' Defaults to 0 and counts the entries passed, so at a match it equals that entry's position.
    Dim liItemIndex As Integer
    For Each loItem As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Items
      If DirectCast(loItem.Value, ListItem(Of String)).Value = asValue Then
        liResult = liItemIndex
        Exit For
      End If
      liItemIndex += 1
    Next
    Return liResult
  End Function

  Public Shadows Function GetListItem(ByVal aiIndex As Integer) As ListItem(Of Integer)
    Return DirectCast(Items.Item(aiIndex).Value, ListItem(Of Integer))
  End Function

  Public Shadows Function GetListItemString(ByVal aiIndex As Integer) As ListItem(Of String)
    Return DirectCast(Items.Item(aiIndex).Value, ListItem(Of String))
  End Function

  Public Sub RemoveItem(ByVal asValue As String)

    For Each liItem As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Items
      If DirectCast(liItem.Value, ListItem(Of String)).Value = asValue Then
        ' Only the first match is removed, and leaving the loop right after Remove stops
        ' enumerating a changed collection.
        Items.Remove(liItem)
        Exit For
      End If
    Next

  End Sub

  Public Sub AutoSizeHeight()

    Using loViewInfo As DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo = DirectCast(CreateViewInfo(), DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo)
      ' One row per item plus 2 pixels, so 5 items of height 18 give 92.
      Dim liHeight As Integer = (Items.Count * loViewInfo.ItemHeight) + 2

      ' A MaximumSize height of 0 means no limit, so the full height is used; otherwise 92 with a
      ' maximum of 60 gives 60.
      If MaximumSize.Height = 0 Then
        Height = liHeight
      Else
        Height = Math.Min(liHeight, MaximumSize.Height)
      End If
    End Using

  End Sub

#End Region

End Class

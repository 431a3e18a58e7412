' Holds DataFile objects under string keys and makes each file's key and name unique as it is
' inserted, then re-sorts the items by name and raises FileAdded. It relays every file's change
' events outward under the collection's own events. InsertItem subscribes to ten file events, and
' RemoveItem detaches the same ten before removal and then raises FileRemoved. When a file's total
' section changes, its thumbnail is rebuilt before that change is relayed. AsReadOnlyDictionary
' exposes a read-only view over the key lookup, or an empty view when there is none.
Option Explicit On
Option Strict On

Public NotInheritable Class DataFileCollection
    Inherits Collections.ObservableKeyedCollection(Of String, DataFile)

    Public Sub New()
        MyBase.New()
        Me.BlankDictionary = New Dictionary(Of String, DataFile)(0)
    End Sub

    ''' <summary>
    ''' Empty dictionary that AsReadOnlyDictionary wraps when the base lookup is Nothing, so callers
    ''' get an empty view instead of Nothing.
    ''' </summary>
    Private Property BlankDictionary As Dictionary(Of String, DataFile)

    ''' <summary>
    ''' If aName is blank, it becomes "File". The name is adorned with an index if needed to make it unique
    ''' </summary>
    Private Function CreateUniqueName(ByVal aName As String) As String
        Dim result As String = ""
        Dim baseName As String
        If String.IsNullOrWhiteSpace(aName) Then
            baseName = "File"
        Else
            baseName = aName
        End If
        ' Matching is case-insensitive through ContainsName. With "File" and "File (1)" present,
        ' "File (1)" is taken and "File (2)" is returned. The new item is not yet in the
        ' collection, so it never collides with its own name. Count + 1 candidates are enough
        ' because at most Count - 1 of them can already be in use.
        If Me.ContainsName(baseName) Then
            'find the next name in the form name (n)
            Dim maxIndex As Integer = Me.Count + 1
            For i As Integer = 1 To maxIndex
                Dim name As String = $"{baseName} ({i})"
                If Not Me.ContainsName(name) Then
                    result = name
                    Exit For
                End If
            Next
        Else
            result = baseName
        End If
        Return result
    End Function

    Private Sub EnsureUniqueKey(ByVal aFile As DataFile)
        Dim s As String = aFile.Key.GetValue
        ' A blank key, or one already used by another item, is replaced with a fresh GUID string,
        ' so the keyed base never receives an empty or duplicate key.
        If String.IsNullOrEmpty(s) Then
            s = Utility.CreateGuidString("D", False)
            aFile.Key.SetValue(s)
        ElseIf Me.Any(Function(item) item.Key.GetValue = s) Then
            s = Utility.CreateGuidString("D", False)
            aFile.Key.SetValue(s)
        End If
    End Sub

    Public Function ContainsName(ByVal asName As String) As Boolean
        ' Returns True if any file name equals asName, ignoring case. When nothing matches, the
        ' function's default value of False is returned.
        For Each x As DataFile In Me
            If String.Equals(x.Name, asName, StringComparison.OrdinalIgnoreCase) Then
                ContainsName = True
            End If
        Next
    End Function

    Protected Overrides Sub InsertItem(index As Integer, item As DataFile)
        Me.EnsureUniqueKey(item)
        item.Name = Me.CreateUniqueName(item.Name)
        ' Every handler added here has a matching RemoveHandler in RemoveItem. A handler left
        ' attached would keep a removed file raising events through this collection.
        AddHandler item.DataChanged, AddressOf Me.File_DataChanged
        AddHandler item.NameChanged, AddressOf Me.File_NameChanged
        AddHandler item.ProfileTypeChanged, AddressOf Me.File_ProfileTypeChanged
        AddHandler item.EventMarkerChanged, AddressOf Me.File_EventMarkerChanged
        AddHandler item.SectionDataChanged, AddressOf Me.File_SectionDataChanged
        AddHandler item.SectionNameChanged, AddressOf Me.File_SectionNameChanged
        AddHandler item.SectionTypeChanged, AddressOf Me.File_SectionTypeChanged
        AddHandler item.SectionAdded, AddressOf Me.File_SectionAdded
        AddHandler item.SectionRemoved, AddressOf Me.File_SectionRemoved
        AddHandler item.PropertyChanged, AddressOf Me.File_PropertyChanged

        MyBase.InsertItem(index, item)
        ' Re-sorts after each insert, so the index passed in no longer says where the item ends
        ' up. The ordinal comparison is case-sensitive, so "Banana" sorts before "apple", while
        ' name uniqueness ignores case. Renaming a file later does not trigger a re-sort.
        DirectCast(Me.Items, List(Of DataFile)).Sort(Function(x, y) String.Compare(x.Name, y.Name, StringComparison.Ordinal))
        ' Raised after sorting, with the key as fixed by EnsureUniqueKey, which may differ from
        ' the key the caller supplied.
        RaiseEvent FileAdded(item.Key.GetValue)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Dim aFile As DataFile = Me.Item(index)
        ' The key and name are read before removal so that FileRemoved can still report them once
        ' the file has left the collection.
        Dim key As String = aFile.Key.GetValue
        Dim name As String = aFile.Name
        RemoveHandler aFile.DataChanged, AddressOf Me.File_DataChanged
        RemoveHandler aFile.NameChanged, AddressOf Me.File_NameChanged
        RemoveHandler aFile.ProfileTypeChanged, AddressOf Me.File_ProfileTypeChanged
        RemoveHandler aFile.EventMarkerChanged, AddressOf Me.File_EventMarkerChanged
        RemoveHandler aFile.SectionDataChanged, AddressOf Me.File_SectionDataChanged
        RemoveHandler aFile.SectionNameChanged, AddressOf Me.File_SectionNameChanged
        RemoveHandler aFile.SectionTypeChanged, AddressOf Me.File_SectionTypeChanged
        RemoveHandler aFile.SectionAdded, AddressOf Me.File_SectionAdded
        RemoveHandler aFile.SectionRemoved, AddressOf Me.File_SectionRemoved
        RemoveHandler aFile.PropertyChanged, AddressOf Me.File_PropertyChanged
        MyBase.RemoveItem(index)
        RaiseEvent FileRemoved(key, name)
    End Sub

#Region "  Events  "

    Public Event FileAdded(asFileKey As String)
    Public Event FileRemoved(asFileKey As String, asName As String)
    Public Event FileDataChanged(asFileKey As String)
    Public Event FilePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    Public Event NameChanged(asFileKey As String)
    Public Event EventMarkerChanged(asFileKey As String, asEventKey As String)
    Public Event ProfileTypeChanged(asFileKey As String, asProfileKey As String)
    Public Event SectionAdded(asFileKey As String, asSectionKey As String)
    Public Event SectionRemoved(asFileKey As String, asSectionKey As String, aiType As eSectionType)
    Public Event SectionDataChanged(ByVal asFileKey As String, asSectionKey As String)
    Public Event SectionNameChanged(ByVal asFileKey As String, asSectionKey As String)
    Public Event SectionTypeChanged(ByVal asFileKey As String, asSectionKey As String)

    Private Sub File_DataChanged(asFileKey As String)
        RaiseEvent FileDataChanged(asFileKey)
    End Sub

    Private Sub File_NameChanged(asFileKey As String)
        RaiseEvent NameChanged(asFileKey)
    End Sub

    Private Sub File_ProfileTypeChanged(asFileKey As String, asProfileKey As String)
        RaiseEvent ProfileTypeChanged(asFileKey, asProfileKey)
    End Sub

    Private Sub File_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent FilePropertyChanged(sender, e)
    End Sub

    Private Sub File_EventMarkerChanged(asFileKey As String, asEventKey As String)
        RaiseEvent EventMarkerChanged(asFileKey, asEventKey)
    End Sub

    Private Sub File_SectionDataChanged(asFileKey As String, asSectionKey As String)
        Dim aFile As DataFile = Me.Item(asFileKey)
        ' Only a change to the file's total section rebuilds the thumbnail. This happens before
        ' the event is relayed, so listeners already see the new thumbnail.
        If aFile.Sections.TotalSectionKey = asSectionKey Then
            'force thumbnail update
            aFile.Thumbnail = Utils.CreateThumbnail(Me.Item(asFileKey))
        End If
        RaiseEvent SectionDataChanged(asFileKey, asSectionKey)
    End Sub

    Private Sub File_SectionNameChanged(asFileKey As String, asSectionKey As String)
        RaiseEvent SectionNameChanged(asFileKey, asSectionKey)
    End Sub

    Private Sub File_SectionTypeChanged(asFileKey As String, asSectionKey As String)
        RaiseEvent SectionTypeChanged(asFileKey, asSectionKey)
    End Sub

    Private Sub File_SectionAdded(asFileKey As String, asSectionKey As String)
        RaiseEvent SectionAdded(asFileKey, asSectionKey)
    End Sub

    Private Sub File_SectionRemoved(asFileKey As String, asSectionKey As String, aiType As eSectionType)
        RaiseEvent SectionRemoved(asFileKey, asSectionKey, aiType)
    End Sub

#End Region 'Events

    Public Function AsReadOnlyDictionary() As IReadOnlyDictionary(Of String, DataFile)
        Dim dict As IReadOnlyDictionary(Of String, DataFile)
        ' The view wraps the live dictionary, so it reflects later adds and removes. It only stays
        ' empty when it was built over BlankDictionary.
        If Me.Dictionary Is Nothing Then
            dict = New ObjectModel.ReadOnlyDictionary(Of String, DataFile)(BlankDictionary)
        Else
            dict = New ObjectModel.ReadOnlyDictionary(Of String, DataFile)(Me.Dictionary)
        End If
        Return dict
    End Function

End Class

''' <summary>
''' Keyed collection of event markers. Each marker's Changed event is forwarded as ItemChanged.
''' </summary>
Public NotInheritable Class EventMarkerCollection
    Inherits LORDATIX.Collections.ObservableKeyedCollection(Of String, EventMarker)

#Region "Events"

    Public Event ItemChanged(ByVal asKey As String)

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' The key and handler are set before MyBase.Add, so InsertItem keeps the key, and as it
    ''' unhooks the handler before it hooks it, the handler is hooked once.
    ''' </summary>
    Public Overloads Function Add(ByVal aiPointIndex As Integer, ByVal asText As String, ByVal aiType As eEventType) As EventMarker

        Dim loItem As New EventMarker

        loItem.PointIndex.SetValue(aiPointIndex)
        loItem.Text.SetValue(asText)
        loItem.Type.SetValue(aiType)
        loItem.Key.SetValue(Guid.NewGuid().ToString("N"))

        AddHandler loItem.Changed, AddressOf EventMarker_Changed

        MyBase.Add(loItem)

        Return loItem

    End Function

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As EventMarker)

        ' Items that already carry a key keep it; every item's Changed event is hooked exactly once
        ' here.
        If item.Key.Length = 0 Then

            item.Key.SetValue(Guid.NewGuid().ToString("N"))

        End If

        RemoveHandler item.Changed, AddressOf EventMarker_Changed
        AddHandler item.Changed, AddressOf EventMarker_Changed

        MyBase.InsertItem(index, item)

    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)

        ' The handler is unhooked while the item is still reachable by index.
        RemoveHandler MyBase.Item(index).Changed, AddressOf EventMarker_Changed
        MyBase.RemoveItem(index)

    End Sub

    Public Function HasCoordinates() As Boolean

        Return Me.Any(Function(item) item.HasCoordinates)

    End Function

    Private Sub EventMarker_Changed(ByVal asKey As String)

        RaiseEvent ItemChanged(asKey)

    End Sub

    ''' <summary>
    ''' Sorts the underlying list in place by PointIndex. List.Sort is not stable, so markers with
    ''' equal indices may swap.
    ''' </summary>
    Public Sub Sort()

        DirectCast(MyBase.Items, System.Collections.Generic.List(Of EventMarker)) _
        .Sort(Function(x, y) x.PointIndex.GetValue().CompareTo(y.PointIndex.GetValue()))

    End Sub

#End Region

End Class

Option Strict On

Imports System.Collections.ObjectModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Namespace Global.ZaldaTix.WinForms

    ''' <summary>
    ''' A place the map can jump to: Key is the file key, Name the menu text.
    ''' </summary>
    Public NotInheritable Class NavigationItem
        Public Property Key As String
        Public Property Name As String
        Public Property Latitude As Double
        Public Property Longitude As Double
    End Class

    ''' <summary>
    ''' Class containing a collection of item objects for ITEM manipulation
    ''' </summary>
    Public NotInheritable Class NavigationItemCollection
        Inherits KeyedCollection(Of String, NavigationItem)

        Friend Event ItemAdded(ByVal asKey As String)
        Friend Event ItemRemoved(ByVal asKey As String)
        Friend Event CollectionCleared()

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionCleared()
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As NavigationItem)
            MyBase.InsertItem(index, item)
            ' Raised only after a successful insert; a duplicate key makes the base call
            ' throw, so no event fires.
            RaiseEvent ItemAdded(item.Key)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            ' The key is read first because the item is no longer reachable by index after
            ' removal.
            Dim ItemKey As String = Me.Item(index).Key
            MyBase.RemoveItem(index)
            RaiseEvent ItemRemoved(ItemKey)
        End Sub

        ''' <summary>
        ''' Changing Key after adding does not update the lookup key.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As NavigationItem) As String
            Return item.Key
        End Function

    End Class
End Namespace

Option Strict On

Imports System.Collections.ObjectModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Namespace ZaldaTix.WinForms

    Public NotInheritable Class MyRibbonKeyTipManager
        Inherits RibbonKeyTipManager

        Public Sub New(ByVal ribbon As RibbonControl)
            MyBase.New(ribbon)
        End Sub

        Public Overrides Sub CancelKeyTip()
            ' The mode is read before the base call so the check uses the state the tips were in
            ' when cancelled.
            Dim currentMode As DevExpress.XtraBars.Ribbon.RibbonKeyTipMode = Me.KeyTipMode
            MyBase.CancelKeyTip()
            If currentMode = RibbonKeyTipMode.ControllingRibbon Then
                ' Also hides the key tips shown by the ribbon's own key-tip manager.
                Me.Ribbon.KeyTipManager.HideKeyTips()
            End If
        End Sub
    End Class

    Public NotInheritable Class NavigationItem
        Public Sub New()

        End Sub

        Private _pageName As String
        Public Function PageName() As String
            Return Me._pageName
        End Function

        Public Sub PageName(ByVal newValue As String)
            Me._pageName = newValue
        End Sub

        Private _pageCaption As String
        Public Function PageCaption() As String
            Return Me._pageCaption
        End Function

        Public Sub PageCaption(ByVal newValue As String)
            Me._pageCaption = newValue
        End Sub

        Private _itemLeft As Single
        Public Function ItemLeft() As Single
            Return Me._itemLeft
        End Function

        Public Sub ItemLeft(ByVal newValue As Single)
            Me._itemLeft = newValue
        End Sub

        Private _itemTop As Single
        Public Function ItemTop() As Single
            Return Me._itemTop
        End Function

        Public Sub ItemTop(ByVal newValue As Single)
            Me._itemTop = newValue
        End Sub

    End Class

    ''' <summary>
    ''' Class containing a collection of item objects for ITEM manipulation
    ''' </summary>
    Public NotInheritable Class NavigationItemCollection
        Inherits KeyedCollection(Of String, NavigationItem)

        Friend Event ItemAdded(ByVal p0 As String)
        Friend Event ItemRemoved(ByVal p0 As String)
        Friend Event CollectionCleared()

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent CollectionCleared()
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As NavigationItem)
            MyBase.InsertItem(index, item)
            ' Raised only after a successful insert; a duplicate page name makes the base call
            ' throw, so no event fires.
            RaiseEvent ItemAdded(item.PageName())
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            ' The key is read first because the item is no longer reachable by index after
            ' removal.
            Dim ItemKey As String = Me.Item(index).PageName()
            MyBase.RemoveItem(index)
            RaiseEvent ItemRemoved(ItemKey)
        End Sub

        ''' <summary>
        ''' Changing PageName after adding does not update the lookup key.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As NavigationItem) As String
            Return item.PageName()
        End Function

    End Class
End Namespace

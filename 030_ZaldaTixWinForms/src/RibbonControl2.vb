''' <summary>
''' Subclasses the DevExpress ribbon so shortcut keys do nothing for items shown in a hidden page
''' group or hidden page, and swaps in a key tip manager whose cancel step can also hide the
''' ribbon's key tips.
''' </summary>
Public Class RibbonControl2
    Inherits DevExpress.XtraBars.Ribbon.RibbonControl

    Public Sub New()
        MyBase.New()
        AddHandler Me.Manager.ShortcutItemClick, New DevExpress.XtraBars.ShortcutItemClickEventHandler(AddressOf Manager_ShortcutItemClick)

    End Sub

    Private Sub Manager_ShortcutItemClick(sender As Object, e As DevExpress.XtraBars.ShortcutItemClickEventArgs)
        Dim paging As DevExpress.XtraBars.Ribbon.RibbonPageGroupItemLinkCollection

        If e.Item.Links.Count > 0 Then
            ' Only the first link is checked; if it is not in a ribbon page group, TryCast gives
            ' Nothing and the shortcut runs normally.
            paging = TryCast(e.Item.Links(0).LinkedObject, DevExpress.XtraBars.Ribbon.RibbonPageGroupItemLinkCollection)
            If Not paging Is Nothing Then
                e.Cancel = (Not paging.PageGroup.Visible OrElse Not paging.PageGroup.Page.Visible)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Activates key tips.
    ''' </summary>
    Protected Overrides Sub ActivateKeyTips()
        Me.KeyTipManager.ActivatePanelKeyTips()
        Me.ActiveKeyTipManager = Me.KeyTipManager
    End Sub

    Protected Overrides Function CreateKeyTipManager() As DevExpress.XtraBars.Ribbon.RibbonKeyTipManager
        Return New MyRibbonKeyTipManager(Me)
    End Function
End Class

Public Class MyRibbonKeyTipManager
    Inherits DevExpress.XtraBars.Ribbon.RibbonKeyTipManager
    Public Sub New(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        MyBase.New(ribbon)
    End Sub

    Public Overrides Sub CancelKeyTip()
        ' The mode is read before the base call so the check below uses the mode in effect before
        ' cancelling.
        Dim eKeyTipMode As DevExpress.XtraBars.Ribbon.RibbonKeyTipMode = Me.KeyTipMode
        MyBase.CancelKeyTip()
        If eKeyTipMode = CType(1, DevExpress.XtraBars.Ribbon.RibbonKeyTipMode) Then
            Me.Ribbon.KeyTipManager.HideKeyTips()
        End If
    End Sub
End Class

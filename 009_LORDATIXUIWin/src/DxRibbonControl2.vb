' Makes ribbon key tips start at panel level, using a key-tip manager that also hides the visible
' key tips when panel-level key tips are cancelled.
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports DevExpress.Utils
Public Class MyRibbonKeyTipManager
    Inherits RibbonKeyTipManager

    Public Sub New(ByVal ribbon As RibbonControl)
        MyBase.New(ribbon)
    End Sub

    Public Overrides Sub CancelKeyTip()
        ' The mode is read before the base call, since cancelling may change it.
        Dim lastKeyTipMode As DevExpress.XtraBars.Ribbon.RibbonKeyTipMode = KeyTipMode
        MyBase.CancelKeyTip()
        If lastKeyTipMode = RibbonKeyTipMode.Panel Then Ribbon.KeyTipManager.HideKeyTips()
    End Sub

End Class

Public Class DxRibbonControl2
    Inherits RibbonControl

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' The custom manager from CreateKeyTipManager is both activated and made the active one.
    ''' </summary>
    Protected Overrides Sub ActivateKeyTips()
        KeyTipManager.ActivatePanelKeyTips()
        ActiveKeyTipManager = KeyTipManager
    End Sub

    Protected Overrides Function CreateKeyTipManager() As RibbonKeyTipManager
        Return New MyRibbonKeyTipManager(Me)
    End Function

End Class

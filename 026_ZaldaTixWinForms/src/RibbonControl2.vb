Option Explicit On
Option Infer On
Option Strict On

Imports DevExpress.XtraBars.Ribbon.KeyTips

Namespace ZaldaTix.WinForms

    ''' <summary>
    ''' Adds Tab support for the DevExpress ribbon
    '''    -Changing to keytips (Alt) mode shows the modal dialog rather than making tabs available like in 12.1
    '''    -This workaround adds focus support so Tabbing between ribbon and BarDockPanel works
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class RibbonControl2
        Inherits DevExpress.XtraBars.Ribbon.RibbonControl

        ''' <summary>
        ''' Replaces the base behaviour without calling MyBase. Panel key tips are shown and this
        ''' ribbon's own manager becomes the active one, keeping focus on the ribbon.
        ''' </summary>
        Protected Overrides Sub ActivateKeyTips()
            'Keeps control and focus on the ribbon control
            'Launches the modeless form (rather than a non-focusable tooltip)
            Me.KeyTipManager.ActivatePanelKeyTips()
            MyBase.ActiveKeyTipManager = Me.KeyTipManager
        End Sub

        ''' <summary>
        ''' The manager used in ActivateKeyTips comes from this factory.
        ''' </summary>
        Protected Overrides Function CreateKeyTipManager() As DevExpress.XtraBars.Ribbon.RibbonKeyTipManager
            Return New MyRibbonKeyTipManager(Me)
        End Function

    End Class

End Namespace

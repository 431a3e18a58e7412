Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Solver
Namespace ZaldaTix.WinForms
Friend Class IContentControl
    Inherits XtraUserControl

    'prevent unecessary events triggering data binding, after the window initialization (for perf reasons)
    Private _initializationEventsStack As New Stack(Of Boolean)(New Boolean() {True})
    Protected _status As frmStatus

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Property IsInternalLoading() As Boolean
        Get
            Return _internalLoading
        End Get
        Set(ByVal value As Boolean)
            _internalLoading = value
        End Set
    End Property
    Private _internalLoading As Boolean

    ''' <summary>
    ''' Empty unless a screen overrides it.
    ''' </summary>
    Friend Overridable Sub Initialize(ByVal ribbonControl As RibbonControl)

    End Sub
    Friend Overridable Sub PerformAction(ByVal act As eAction)

    End Sub
    Friend Overridable Sub Hide()
        Visible = False
    End Sub
    Friend Overridable Sub Show()
        Visible = True
    End Sub
    Friend Overridable Sub Show(ByVal ribbonControl As RibbonControl)

    End Sub

#Region "Data handling methods"
    Friend Overridable Sub ClearData()

    End Sub

    Friend Overridable Sub UpdateData()

    End Sub

    Friend Overridable Sub UpdateLanguage()

    End Sub
#End Region

    'Prevention of unecessary events triggering UI updates (in particular the updating of data), when used on the first call of window initialization
    Protected Function EventTriggeredEnabled() As Boolean
        ' Only the top entry counts, so nested disables keep events off until each is undone.
        Return _initializationEventsStack.Peek()
    End Function
    ''' <summary>
    ''' When called with False, the EventTriggeredEnabled function will return False from that point on, until EnableEventTriggered () is called
    ''' </summary>
    Protected Sub EnableEventTriggered(Optional ByVal enable As Boolean = True)
        If enable Then
            ' Each enable must follow an earlier disable; an extra call pops the seeded True,
            ' leaving the stack empty so the next Peek throws InvalidOperationException.
            _initializationEventsStack.Pop()
        Else
            _initializationEventsStack.Push(False)
        End If
    End Sub
End Class
End Namespace

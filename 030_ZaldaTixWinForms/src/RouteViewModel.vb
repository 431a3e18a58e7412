''' <summary>
''' Pairs a route result with its display text, both fixed by the constructor and read-only
''' afterwards, so one object can be listed by its text and still carry the route.
''' </summary>
Friend NotInheritable Class RouteViewModel
    Public ReadOnly Property Route As Common.Maps.Route.RouteResult
        Get
            Return _Route
        End Get
    End Property
    Private _Route As Common.Maps.Route.RouteResult

    Public ReadOnly Property DisplayText As String
        Get
            Return _DisplayText
        End Get
    End Property
    Private _DisplayText As String


    Public Sub New(aRoute As ZaldaTix.Common.Maps.Route.RouteResult, aDisplayText As String)
        Me._Route = aRoute
        Me._DisplayText = aDisplayText
    End Sub


    ''' <summary>
    ''' WinForms list controls call ToString to show an item when no DisplayMember is set, so they
    ''' show the stored text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DisplayText
    End Function

End Class

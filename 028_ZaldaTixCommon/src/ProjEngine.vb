''' <summary>
''' The projection engine that the workspace holds for its lifetime. The projections run on
''' managed code (LORDATIX.GeoFramework), which keeps no native context, so there is nothing to
''' release when the workspace is disposed.
''' </summary>
Friend NotInheritable Class ProjEngine
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

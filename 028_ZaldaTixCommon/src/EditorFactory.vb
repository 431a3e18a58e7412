' Holds a data file factory, route builder and joint detector given at construction and passes the
' same three instances to each Editor it creates.
Option Strict On
Option Explicit On
Option Infer Off

Public Class EditorFactory

    Private ReadOnly _dataFileFactory As LORDATIX.Profiles.IO.DataFileFactory
    Private ReadOnly _routeBuilder As ZaldaTix.Common.Maps.Route.IRouteBuilder
    Private ReadOnly _jointDetector As IJointDetection
    Public Sub New(ByVal aDataFileFactory As LORDATIX.Profiles.IO.DataFileFactory, ByVal aRouteBuilder As ZaldaTix.Common.Maps.Route.IRouteBuilder, ByVal aJointDetector As IJointDetection)
        _dataFileFactory = aDataFileFactory
        _routeBuilder = aRouteBuilder
        _jointDetector = aJointDetector
    End Sub

    ''' <summary>
    ''' Each call builds a new Editor; all of them share these dependency instances.
    ''' </summary>
    Public Function Create() As Editor
        Return New Editor(_dataFileFactory, _routeBuilder, _jointDetector)
    End Function

End Class

''' <summary>
''' Holds one viewer control and one editor control, passed to the constructor and returned
''' unchanged by two read-only properties.
''' </summary>
Public Class ViewFactory
    ''' <summary>
    ''' Only this constructor assigns the fields, so both references stay fixed for the object's
    ''' lifetime.
    ''' </summary>
    Public Sub New(ByVal aViewer As ucViewer, ByVal aEditor As ucEditor)
        _Editor = aEditor
        _Viewer = aViewer
    End Sub


    Public ReadOnly Property Editor() As ucEditor
        Get
            Return _Editor
        End Get
    End Property
    Private _Editor As ucEditor

    Public ReadOnly Property Viewer() As ucViewer
        Get
            Return _Viewer
        End Get
    End Property
    Private _Viewer As ucViewer
End Class

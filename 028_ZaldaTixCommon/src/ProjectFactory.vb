' Creates Project instances, each given a new Editor from the shared EditorFactory and the same
' data file factory, and passes aInitialize unchanged to the Project constructor.
Option Strict On
Option Explicit On
Option Infer Off

Public Class ProjectFactory
    Private ReadOnly _dataFileFactory As LORDATIX.Profiles.IO.DataFileFactory
    Private ReadOnly _editorFactory As EditorFactory

    Public Sub New(ByVal aDataFileFactory As LORDATIX.Profiles.IO.DataFileFactory, ByVal aEditorFactory As EditorFactory)
        _dataFileFactory = aDataFileFactory
        _editorFactory = aEditorFactory
    End Sub
	
	Public Function Create(ByVal aInitialize As Boolean) As Project
        Dim oEditor As Editor = _editorFactory.Create()

		Return New Project(aInitialize, _dataFileFactory, oEditor)
	End Function
End Class

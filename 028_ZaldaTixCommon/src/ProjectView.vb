''' <summary>
''' Integer property typed as a project view: it keeps the enum value in the base integer field and
''' marks itself ready when created.
''' </summary>
Public NotInheritable Class ProjectView
  Inherits LORDATIX.Properties.TGInt32

  Public Sub New(ByVal aiID As Integer)
    ID = aiID
    DataType = LORDATIX.Properties.eDataType.ProjectView
    moReady.Push(True)
  End Sub

#Region " Methods "

  Public Function GetValue() As eProjectView
    Return CType(miValue, eProjectView)
  End Function

  Public Sub SetValue(ByVal Value As eProjectView)
    miValue = Value
  End Sub

#End Region
End Class

' Keeps provider managers in a collection keyed by each manager's Title, so adding a second
' manager with an existing title throws ArgumentException.
Imports System.Collections.ObjectModel

Namespace ZaldaTix.WinForms

Friend NotInheritable Class ProviderManagerCollection
  Inherits KeyedCollection(Of String, ProviderManager)

  Public Sub New()
    MyBase.New
  End Sub

  Protected Overrides Function GetKeyForItem(ByVal item As ProviderManager) As String
    Return item.Title
  End Function

End Class
End Namespace

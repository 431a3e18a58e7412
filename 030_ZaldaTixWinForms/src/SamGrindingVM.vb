''' <summary>
''' Declares a non-inheritable class with no members.
''' </summary>
Friend NotInheritable Class SamGrindingVM

End Class

''' <summary>
''' Orders selections first by their file's name in the current culture. When the names match, it
''' orders them by where each profile key sits in the profile list of the first selection's file. A
''' key not found in that list counts as position 0, so it sorts with the first profile.
''' </summary>
Public NotInheritable Class ProfileComparer
  Implements IComparer(Of SelectedProfile)
  Private mdFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.File)

  Friend Sub New(ByVal adFiles As IReadOnlyDictionary(Of String, LORDATIX.Profiles.File))
    Me.mdFiles = adFiles
  End Sub

  Public Function Compare(ByVal x As SelectedProfile, ByVal y As SelectedProfile) As Integer Implements System.Collections.Generic.IComparer(Of SelectedProfile).Compare
    Dim oFile As LORDATIX.Profiles.File = Me.mdFiles(x.FileKey.GetValue)
    Dim iResult As Integer = String.Compare(oFile.Name, Me.mdFiles(y.FileKey.GetValue).Name, StringComparison.CurrentCulture)
    Dim num As Integer
    Dim pkX As Integer
    Dim pkY As Integer
    If (iResult = 0) Then
      For num = 0 To oFile.Profiles.Count - 1
        If (oFile.Profiles(num).Key = x.ProfileKey.GetValue) Then
          pkX = num
        End If
        If (oFile.Profiles(num).Key = y.ProfileKey.GetValue) Then
          pkY = num
        End If
      Next num
      Return pkX.CompareTo(pkY)
    End If
    Return iResult
  End Function
End Class

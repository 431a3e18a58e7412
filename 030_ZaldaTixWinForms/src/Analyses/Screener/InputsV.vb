' Screener inputs page wrapping a profile selector bound to the model's selected profiles. Each
' profile the user adds is passed to the view model together with that file's default section key.
' UpdateData points the selector at the workspace's current project, reloads it and refreshes
' language. Ready is false during loading, so SelectionAdded events raised then are ignored.
Namespace Analyses.Screener
Public Class InputsV
    Inherits IContentControl

    Public Property ViewModel() As InputsVM

#Region " Events Handlers "

    Private Sub Profiles_SelectionAdded(aoRecord As ProfileSelectorRecord)
        If Ready Then
            ' Looks up the section key in the selector's current project by FileKey, so
            ' CurrentProject must be set before selections are accepted.
            ViewModel.AddSelection(aoRecord.FileKey, ucProfiles.CurrentProject.Files(aoRecord.FileKey).DefaultSectionKey.GetValue)
        End If
    End Sub

#End Region

    Public Sub New()
        InitializeComponent() ' This call is required by the Windows Form Designer.
        AddHandler ucProfiles.SelectionAdded, AddressOf Profiles_SelectionAdded
    End Sub

    Private Sub LoadProfiles()
        Ready = False
        ' The selector works on the model's own selected-profiles collection.
        ucProfiles.Selections = ViewModel.Model.SelectedProfiles
        ucProfiles.ShowInterval = ViewModel.ProfileSelector.ShowInterval
        ucProfiles.ShowAvailable = ViewModel.ProfileSelector.ShowAvailable

        ucProfiles.LoadProfiles(ViewModel.ProfileSelector.ShowProfiles,
                                 ViewModel.ProfileSelector.ShowBasis,
                                 ViewModel.ProfileSelector.ShowSection,
                                 ViewModel.ProfileSelector.ShowRun,
                                 ViewModel.ProfileSelector.ShowFilter)
        Ready = True
    End Sub

    Public Overrides Sub ClearData()
        ' LoadProfiles reads ViewModel, so a new view model must be assigned before the next
        ' UpdateData.
        ViewModel = Nothing
        ucProfiles.ClearData()
    End Sub

    Public Overrides Sub UpdateData()
        Ready = False
        ' Set before LoadProfiles, because the SelectionAdded handler reads files from this
        ' project.
        ucProfiles.CurrentProject = Common.Workspace.Project
        LoadProfiles()
        Ready = True
        UpdateLanguage()
        ucProfiles.UpdateLanguage()
    End Sub

End Class
End Namespace

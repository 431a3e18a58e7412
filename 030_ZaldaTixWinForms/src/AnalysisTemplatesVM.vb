''' <summary>
''' VM class to insert/remove user templates into/from analysis templates
''' </summary>
Friend NotInheritable Class AnalysisTemplatesVM
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Raised by both flag setters on every assignment, even when the value is unchanged, so bound
    ''' controls re-read the flag.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private mbResetEnabled As Boolean
    ''' <summary>
    ''' True when the shared workspace template collection holds at least one template that is not
    ''' original.
    ''' </summary>
    Public Property ResetEnabled() As Boolean
        Get
            Return mbResetEnabled
        End Get
        Set(ByVal value As Boolean)
            mbResetEnabled = value
            NotifyPropertyChanged("ResetEnabled")
        End Set
    End Property

    Private mbSaveEnabled As Boolean
    ''' <summary>
    ''' Always set to the same value as ResetEnabled in CheckCustomTemplatesExists; it is kept as a
    ''' separate property so each can be bound to its own control.
    ''' </summary>
    Public Property SaveEnabled() As Boolean
        Get
            Return mbSaveEnabled
        End Get
        Set(ByVal value As Boolean)
            mbSaveEnabled = value
            NotifyPropertyChanged("SaveEnabled")
        End Set
    End Property

    Friend Sub New()
        ' Sets both flags from the current workspace state at construction.
        CheckCustomTemplatesExists()
    End Sub

    Private Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Friend Function AddFromFile(ByVal asFile As String) As Common.AnalysisTemplateCollection.TemplateImportResults
        Using Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(AnalysisTemplatesVM)}.{NameOf(AddFromFile)}")
            ' The import changes the shared collection, so the flags are recomputed afterwards.
            Dim loResults As Common.AnalysisTemplateCollection.TemplateImportResults = Common.Workspace.AnalysisTemplates.AddFromFile(asFile)
            CheckCustomTemplatesExists()
            Return loResults
        End Using
    End Function

    Friend Function AddPrevious() As Common.AnalysisTemplateCollection.TemplateImportResults
        Using Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(AnalysisTemplatesVM)}.{NameOf(AddPrevious)}")
            Dim loResults As Common.AnalysisTemplateCollection.TemplateImportResults = Common.Workspace.AnalysisTemplates.ImportFromPrevious()
            CheckCustomTemplatesExists()
            Return loResults
        End Using
    End Function

    Friend Shared Sub SaveToFile(ByVal asFile As String)
        ' An empty path writes nothing; as a Shared method, it never touches the flags.
        If asFile.Length = 0 Then Return

        Common.Workspace.AnalysisTemplates.Write(asFile)
    End Sub

    Friend Sub Reset()
        ' Recomputing after the reset lets the flags follow whatever originality state the reset
        ' leaves.
        Common.Workspace.AnalysisTemplates.ResetTemplates()
        CheckCustomTemplatesExists()
    End Sub

    Private Sub CheckCustomTemplatesExists()
        ' Any() returns False for an empty collection, so both flags are disabled.
        ResetEnabled = (From aoItem As Common.AnalysisTemplate In Common.Workspace.AnalysisTemplates.Values Where Not aoItem.IsOriginal.GetValue).Any()
        SaveEnabled = ResetEnabled
    End Sub
End Class

' Holds the application's single open project, its options and analysis templates in shared state,
' and manages auto-recovery files under the local application data folder. The constructor loads
' options, sets up folders and wires handlers. Project creation, loading and recovery go through
' the injected factory. Option and template changes are applied to the open project, and option
' changes are re-raised as instance events. Callers must raise ProjectLoaded themselves through
' NotifyLoad, because the create and recover methods do not.
Imports System.Collections.Specialized
Imports System.IO
Imports LORDATIX.Profiles
Imports LORDATIX.GeoFramework

Public NotInheritable Class Workspace
    Implements IDisposable

    Public Delegate Sub OptionChangedEventHandler(ByVal Value As Options.eOption)
    Public Event OptionChanged As OptionChangedEventHandler

    Public Delegate Sub ProjectLoadedEventHandler()
    Public Event ProjectLoaded As ProjectLoadedEventHandler

    Public Delegate Sub ProjectSavedEventHandler()
    Public Event ProjectSaved As ProjectSavedEventHandler

    Private ReadOnly _projectFactory As ProjectFactory
    Public Sub New(ByVal aProjectFactory As ProjectFactory)
        _projectFactory = aProjectFactory

        ' The template collection only receives its file path here; the folder is created on the
        ' next line.
        AnalysisTemplates = New AnalysisTemplateCollection(Path.Combine(LocalAppDataPath, "Analysis Templates.pvat"))
        ' AutoRecoveryPath lies under LocalAppDataPath, so this folder must exist before the
        ' recovery folder is created.
        Directory.CreateDirectory(LocalAppDataPath)
        Directory.CreateDirectory(AutoRecoveryPath)
        _ProjEngine = New ProjEngine()
        moOptions = Options.LoadOptions()
        DialogPath = Options.DefaultProjectPath()

        ' Sets a process-wide display precision of three decimals for feet, independent of any
        ' project.
        LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Feet).DecimalDigits = 3
        AddHandler AnalysisTemplates.CollectionChanged, AddressOf moAnalysisTemplates_CollectionChanged
        ' Options and its event are shared, but this handler is an instance method, so each
        ' Workspace that is constructed adds another handler.
        AddHandler Options.OptionChanged, AddressOf moOptions_OptionChanged


        ' Start-up pruning uses a 48-hour limit, while Dispose prunes at 24 hours. A file last
        ' written 30 hours ago survives start-up but is removed on dispose. Any IO error ends the
        ' loop silently.
        Try
            Dim di As New System.IO.DirectoryInfo(AutoRecoveryPath)
            For Each fi As FileInfo In di.GetFiles()
                If Date.Now.Subtract(fi.LastWriteTime).TotalHours > 48 Then
                    File.Delete(fi.FullName)
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    Private disposedValue As Boolean
    Private Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Removes only recovery files older than 24 hours, leaving recent ones for a later
                ' session.
                ClearFiles(False)
                ProjEngine?.Dispose()
            End If
        End If
        ' Set even when disposing is False, so later calls do nothing.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private Shared Sub moAnalysisTemplates_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Remove AndAlso Project IsNot Nothing Then
            ' Only the first removed item is examined, so a multi-item removal clears analyses for
            ' just that one template.
            Dim sTemplateKey As String = CType(e.OldItems.Item(0), AnalysisTemplate).Key.GetValue

            For Each oAnalysis As IAnalysis In Project.Analyses
                If oAnalysis.TemplateKey?.GetValue = sTemplateKey Then
                    oAnalysis.ClearTemplate()
                End If
            Next

        End If
    End Sub

    Private Shared _DialogPath As String

    Private Shared moOptions As Options
    Private Sub moOptions_OptionChanged(ByVal Value As Options.eOption)
        Select Case Value
            Case Options.eOption.Metric
                ' Only the Metric option changes the open project. AutoRecover and ShowOnline
                ' cases take no action here, but all options still reach the re-raised event.
                Project?.SetUnitSystem(Options.UseMetric)


            Case Options.eOption.AutoRecover

            Case Options.eOption.ShowOnline

        End Select
        RaiseEvent OptionChanged(Value)
    End Sub

    Public Shared ReadOnly Property Options() As Options
        Get
            Return moOptions
        End Get
    End Property

    Private Shared moProject As Project
    Public Shared ReadOnly Property Project() As Project
        Get
            Return moProject
        End Get
    End Property
    Public Shared Property AnalysisTemplates() As AnalysisTemplateCollection


    Private ReadOnly Property ProjEngine As ProjEngine

    ''' <summary>
    ''' Adds the files to the open project; one result per file, in the given order.
    ''' </summary>
    Public Function AddFiles(ByVal aFiles As String()) As Task(Of ObjectModel.ReadOnlyCollection(Of AddFileResult))
        ' Runs synchronously and wraps the result in an already completed task. It needs an open
        ' project.
        Return Task.FromResult(Project.AddFiles(aFiles))
    End Function


    Public Shared ReadOnly Property LocalAppDataPath() As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "The Prisavia Group\ZaldaTix 4.0")

    Public Shared ReadOnly Property AutoRecoveryPath() As String = System.IO.Path.Combine(LocalAppDataPath, "AutoRecovery")

    Public Shared Property DialogPath() As String
        Get
            Return _DialogPath
        End Get
        Set(ByVal value As String)
            _DialogPath = value
        End Set
    End Property
    Public Sub CloseProject()
        moProject?.Dispose()

        moProject = Nothing
    End Sub

    Public Function CreateProject() As Boolean
        ' If the new project is not loaded, it is disposed and cleared, and the function returns
        ' the Boolean default, False.
        moProject = _projectFactory.Create(True)

        If moProject.Loaded Then
            Return True
        Else
            CloseProject()
        End If
    End Function
    Public Function CreateProject(ByVal asFile As String) As Boolean
        moProject = _projectFactory.Create(False)
        moProject.Load(asFile)

        If moProject?.Loaded Then
            Return True
        Else
            CloseProject()
        End If
    End Function
    Public Sub NotifyLoad()
        RaiseEvent ProjectLoaded()
    End Sub
    ''' <summary>
    ''' On a successful load the recovery file itself is deleted, and a failed delete is ignored.
    ''' When the load fails, the result is False.
    ''' </summary>
    Public Function RecoverProject(ByVal asFile As String) As Boolean
        moProject = _projectFactory.Create(False)
        moProject.Load(asFile)
        If moProject.Loaded Then
            Try
                File.Delete(asFile)
            Catch ex As Exception
            End Try
            Return True
        End If
    End Function
    Public Function SaveProject() As Boolean
        ' ProjectSaved is raised only when the save succeeds. Otherwise the function returns
        ' False.
        If (Project.Save) Then
            RaiseEvent ProjectSaved()
            Return True
        End If
    End Function
    Public Function SaveProject(ByVal asFile As String) As Boolean

        If (Project.SaveAs(asFile)) Then
            RaiseEvent ProjectSaved()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Passing True deletes every recovery file. Passing False deletes only files whose last write
    ''' is more than 24 hours ago. The first IO error stops the rest of the pass without being
    ''' reported.
    ''' </summary>
    Public Sub ClearFiles(ByVal abClearAllRecoveryFiles As Boolean)
        Try
            Dim di As New System.IO.DirectoryInfo(AutoRecoveryPath)
            For Each fi As FileInfo In di.GetFiles()
                If abClearAllRecoveryFiles Then
                    File.Delete(fi.FullName)
                Else
                    If Date.Now.Subtract(fi.LastWriteTime).TotalHours > 24 Then
                        File.Delete(fi.FullName)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class

' Keeps application-wide shared state: standard folders, the event logger attached to Trace, user
' options, the open Project and the analysis-template collection. Initialize must run before
' anything else reads these fields, and the constructor calls it. Initialize creates the folders,
' starts logging, loads options and prunes old recovery files. The project lifecycle runs through
' CreateProject, RecoverProject, CloseProject and SaveProject, which set or clear the shared
' moProject and raise ProjectSaved on success. Option and template changes are caught through
' WithEvents handlers and pushed into the open project.
Imports System.Collections.Specialized
Imports ICSharpCode.SharpZipLib.Zip

Public NotInheritable Class Application
    Implements IDisposable

    ''' <summary>
    ''' The only instance field. Everything else is shared, so disposing any instance clears files
    ''' for the whole process.
    ''' </summary>
    Private mbDisposed As Boolean
    Private Shared msApplicationPath As String
    Private Shared msAppDataPath As String
    Private Shared msAutoRecoveryPath As String
    Private Shared msDialogPath As String
    Private Shared msLocalAppDataPath As String
    Private Shared msTempPath As String
    Private Shared moProject As Project
    ''' <summary>
    ''' WithEvents is what lets moOptions_OptionChanged hook this object's OptionChanged through its
    ''' Handles clause. The same holds for moAnalysisTemplates below.
    ''' </summary>
    Private Shared WithEvents moOptions As Options
    Private Shared moEventLog As LORDATIX.EventLogger
    Private Shared WithEvents moAnalysisTemplates As AnalysisTemplateCollection

    Public Shared Event OptionChanged(ByVal Value As Options.eOption)
    Public Shared Event ProjectLoaded()
    Public Shared Event ProjectSaved()

#Region " Constructors "
    ''' <summary>
    ''' Each new instance re-runs the whole shared setup, including creating a fresh logger and
    ''' adding it to Trace.Listeners.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub
#End Region

#Region " Properties "
    Public Shared ReadOnly Property ApplicationPath() As String
        Get
            Return msApplicationPath
        End Get
    End Property
    Public Shared ReadOnly Property AppDataPath() As String
        Get
            Return msAppDataPath
        End Get
    End Property
    Public Shared Property DialogPath() As String
        Get
            Return msDialogPath
        End Get
        Set(ByVal value As String)
            msDialogPath = value
        End Set
    End Property
    Public Shared ReadOnly Property LocalAppDataPath() As String
        Get
            Return msLocalAppDataPath
        End Get
    End Property
    Public Shared ReadOnly Property Options() As Options
        Get
            Return moOptions
        End Get
    End Property
    Public Shared ReadOnly Property EventLog() As LORDATIX.EventLogger
        Get
            Return moEventLog
        End Get
    End Property
    Public Shared ReadOnly Property Project() As Project
        Get
            Return moProject
        End Get
    End Property
    Public Shared ReadOnly Property TempPath() As String
        Get
            Return msTempPath
        End Get
    End Property
    Public Shared ReadOnly Property AutoRecoveryPath() As String
        Get
            Return msAutoRecoveryPath
        End Get
    End Property
    Public Shared ReadOnly Property AnalysisTemplates() As AnalysisTemplateCollection
        Get
            Return moAnalysisTemplates
        End Get
    End Property
#End Region

#Region " IDisposable "
    ''' <summary>
    ''' With abDisposing True, it keeps recovery files younger than 24 hours and empties the temp
    ''' folder. mbDisposed is set either way, so a second call does nothing.
    ''' </summary>
    Private Sub Dispose(ByVal abDisposing As Boolean)
        If Not mbDisposed Then
            If abDisposing Then
                ClearFiles(False)
            End If
        End If
        mbDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region " Methods "
    Public Shared Sub Initialize()
        ' Switches SharpZipLib's default entry-name code page to 65001 (UTF-8) only when it is
        ' currently 1.
        If ZipConstants.DefaultCodePage = 1 Then
            ZipConstants.DefaultCodePage = 65001
        End If

        ' Reads the entry assembly's location directly. ProductVersion, by contrast, checks
        ' GetEntryAssembly for Nothing first.
        msApplicationPath = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        msTempPath = IO.Path.Combine(IO.Path.GetTempPath(), "TempFolderName")
        ' CreateDirectory does nothing if the folder already exists, so repeated startups are
        ' fine.
        IO.Directory.CreateDirectory(msTempPath)
        msAppDataPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AppFolderName")
        IO.Directory.CreateDirectory(msAppDataPath)
        msLocalAppDataPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AppFolderName")
        IO.Directory.CreateDirectory(msLocalAppDataPath)
        msAutoRecoveryPath = IO.Path.Combine(msLocalAppDataPath, "AutoRecoveryFolderName")
        IO.Directory.CreateDirectory(msAutoRecoveryPath)

        moEventLog = New LORDATIX.EventLogger(IO.Path.Combine(msLocalAppDataPath, "EventLogFileName.log"))
        moEventLog.Filter = New LORDATIX.MessageFilter("MessageFilterText", False)
        ' Once added as a listener, all Trace output lands in the log file. AutoFlush writes each
        ' line at once, so a crash loses nothing already traced.
        Trace.Listeners.Add(moEventLog)
        Trace.AutoFlush = True
        EventLog.WriteLine(String.Format("StartupMessage {0} {1} {2}", Environment.OSVersion, ProductVersion(True), Globalization.CultureInfo.CurrentCulture.Name))

        ' Options must be loaded before the next line reads DefaultProjectPath through the Options
        ' property.
        Options.LoadOptions(moOptions)
        msDialogPath = Options.DefaultProjectPath
        LORDATIX.UnitConversion.Unit(CType(57, LORDATIX.eUnit)).DecimalDigits = 3
        ' Created after options. Its CollectionChanged events are handled by
        ' moAnalysisTemplates_CollectionChanged.
        moAnalysisTemplates = New AnalysisTemplateCollection

        ' Deletes recovery files untouched for more than 48 hours, e.g. one last written 50 hours
        ' ago. The first exception, such as a locked file, ends the loop and skips the remaining
        ' files without notice.
        Try
            Dim loDirectory As New IO.DirectoryInfo(msAutoRecoveryPath)
            For Each loFile As IO.FileInfo In loDirectory.GetFiles()
                If DateTime.Now.Subtract(loFile.LastWriteTime).TotalHours > 48 Then
                    IO.File.Delete(loFile.FullName)
                End If
            Next
        Catch ex As Exception
        End Try

        ' The bitwise Or adds TLS 1.2 to whatever protocols are already enabled, without removing
        ' any.
        Net.ServicePointManager.SecurityProtocol = Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' Reacts only to removals and uses only the first removed item. It clears the template from
    ''' the first analysis whose TemplateKey matches and then returns. If analyses A and B both use
    ''' key K, only A gets ClearTemplate.
    ''' </summary>
    Private Shared Sub moAnalysisTemplates_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles moAnalysisTemplates.CollectionChanged
        Dim lsKey As String
        If e.Action = NotifyCollectionChangedAction.Remove Then
            lsKey = CType(e.OldItems(0), AnalysisTemplate).Key.GetValue
            If Project IsNot Nothing Then
                For Each loAnalysis As IAnalysis In Project.Analyses
                    If loAnalysis.TemplateKey IsNot Nothing AndAlso loAnalysis.TemplateKey.GetValue = lsKey Then
                        loAnalysis.ClearTemplate(CType(e.OldItems(0), AnalysisTemplate))
                        Return
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the Metric option changes the project, by switching its unit system. Every option
    ''' change is then re-raised, after that switch, to Application.OptionChanged subscribers.
    ''' </summary>
    Private Shared Sub moOptions_OptionChanged(ByVal Value As Options.eOption) Handles moOptions.OptionChanged
        Select Case Value
            Case Options.eOption.Metric
                If Project IsNot Nothing Then
                    Project.SetUnitSystem(Options.UseMetric)
                End If
        End Select
        RaiseEvent OptionChanged(Value)
    End Sub

    ''' <summary>
    ''' True deletes every recovery file. False deletes only those older than 24 hours. Temp files
    ''' are always deleted. Only top-level files are touched, and any exception silently stops the
    ''' remaining deletions.
    ''' </summary>
    Public Shared Sub ClearFiles(ByVal abClearAllRecoveryFiles As Boolean)
        Try
            Dim loRecoveryDirectory As New IO.DirectoryInfo(AutoRecoveryPath)
            For Each loFile As IO.FileInfo In loRecoveryDirectory.GetFiles()
                If abClearAllRecoveryFiles Then
                    IO.File.Delete(loFile.FullName)
                ElseIf DateTime.Now.Subtract(loFile.LastWriteTime).TotalHours > 24 Then
                    IO.File.Delete(loFile.FullName)
                End If
            Next

            Dim loTempDirectory As New IO.DirectoryInfo(TempPath)
            For Each loFile As IO.FileInfo In loTempDirectory.GetFiles()
                IO.File.Delete(loFile.FullName)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Requires an open project, since moProject is dereferenced without a check. A dirty project
    ''' leaves a recovery copy. A clean one wipes all recovery files.
    ''' </summary>
    Public Shared Sub CloseProject()
        If moProject.IsDirty Then
            moProject.SaveRecovery(False)
        Else
            ClearFiles(True)
        End If
        moProject.Dispose()
        moProject = Nothing
    End Sub

    ''' <summary>
    ''' On a failed load, CloseProject runs on the half-built project and sets moProject to Nothing,
    ''' so False also means no project is open.
    ''' </summary>
    Public Shared Function CreateProject() As Boolean
        moProject = New Project(True)
        If moProject.Loaded Then
            Return True
        Else
            CloseProject()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same flow as the parameterless overload, except the project is loaded from asFile.
    ''' </summary>
    Public Shared Function CreateProject(ByVal asFile As String) As Boolean
        moProject = New Project(False)
        moProject.Load(asFile)
        If moProject.Loaded Then
            Return True
        Else
            CloseProject()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the manifest name as "ResourcePrefix." plus asName. GetManifestResourceStream returns
    ''' Nothing when no resource has that name.
    ''' </summary>
    Friend Shared Function LoadResource(ByVal asName As String) As IO.Stream
        Return Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("ResourcePrefix." & asName)
    End Function

    ''' <summary>
    ''' No code in this class raises ProjectLoaded except this method, so callers must call it after
    ''' CreateProject or RecoverProject succeeds.
    ''' </summary>
    Public Shared Sub NotifyLoad()
        RaiseEvent ProjectLoaded()
    End Sub

    ''' <summary>
    ''' Falls back to "UnknownVersion" when there is no entry assembly or reading file version info
    ''' throws. " 64-bit" is appended only when requested and the process is 64-bit.
    ''' </summary>
    Public Shared Function ProductVersion(ByVal abIncludeBitness As Boolean) As String
        Dim lsVersion As String = "UnknownVersion"
        Try
            Dim loAssembly As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If loAssembly IsNot Nothing Then
                lsVersion = FileVersionInfo.GetVersionInfo(loAssembly.Location).ProductVersion
            End If
            If abIncludeBitness AndAlso Environment.Is64BitProcess Then
                lsVersion &= " 64-bit"
            End If
        Catch
        End Try
        Return lsVersion
    End Function

    ''' <summary>
    ''' On success the recovery file is deleted, because the data now lives in the open project. On
    ''' failure moProject stays set to the unloaded project; CloseProject is not called.
    ''' </summary>
    Public Shared Function RecoverProject(ByVal asFile As String) As Boolean
        moProject = New Project(False)
        moProject.Load(asFile)
        If moProject.Loaded Then
            IO.File.Delete(asFile)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the default local folder if Initialize has not set msLocalAppDataPath. Either log file
    ''' is skipped if absent, so the result can be an empty archive that still reports True.
    ''' </summary>
    Public Shared Function SaveLogs(ByVal asFile As String) As Boolean
        Dim lbResult As Boolean
        Dim loZip As ZipFile = Nothing
        Dim lsFile As String
        Dim lsPath As String = msLocalAppDataPath
        Try
            If String.IsNullOrEmpty(lsPath) Then
                lsPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "AppFolderName")
            End If
            loZip = ZipFile.Create(asFile)
            ' BeginUpdate only queues entries. They are written by CommitUpdate in the Finally
            ' block, which also runs after an exception, so entries queued before a failure are
            ' still committed.
            loZip.BeginUpdate()
            lsFile = IO.Path.Combine(lsPath, "EventLogFileName.log")
            If IO.File.Exists(lsFile) Then
                loZip.Add(New StaticDiskDataSource(lsFile), IO.Path.GetFileName(lsFile))
            End If
            lsFile = IO.Path.Combine(lsPath, "SecondLogFileName.log")
            If IO.File.Exists(lsFile) Then
                loZip.Add(New StaticDiskDataSource(lsFile), IO.Path.GetFileName(lsFile))
            End If
            lbResult = True
        Catch ex As Exception
        Finally
            If loZip IsNot Nothing Then
                If loZip.IsUpdating Then
                    loZip.CommitUpdate()
                End If
                loZip.Close()
            End If
        End Try
        Return lbResult
    End Function

    ''' <summary>
    ''' Requires an open project. ProjectSaved is raised only when Save reports success.
    ''' </summary>
    Public Shared Function SaveProject() As Boolean
        If Project.Save() Then
            RaiseEvent ProjectSaved()
            Return True
        End If
        Return False
    End Function

    Public Shared Function SaveProject(ByVal asFile As String) As Boolean
        If Project.SaveAs(asFile) Then
            RaiseEvent ProjectSaved()
            Return True
        End If
        Return False
    End Function
#End Region

End Class

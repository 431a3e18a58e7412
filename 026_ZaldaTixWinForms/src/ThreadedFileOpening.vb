Imports LORDATIX
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms

    ''' <summary>
    ''' Launches the background worker that opens files
    ''' in independent thread rather than the UI thread 
    ''' thus allowing the UI thread to raise the Loading
    ''' dialog and the Application Idle time to be used
    ''' while data is read from disk and marshalled into
    ''' the Project
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ThreadedFileOpening
        Implements IDisposable

        Public Event FileLoaded(ByVal key As String)

        Private mbSuccess As Boolean
        Private meLastAction As BackgroundParameters.eAction
        Private moFrmLoading As New frmStatus
        Private mbIsDisposed As Boolean

        Private moFileErrorsList As List(Of String)  'List of invalid files

        Private WithEvents moBackgroundWorker As New System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' A value type. DoWork works on its own copy unboxed from e.Argument, so results reach
        ''' RunWorkerCompleted only through e.Result.
        ''' </summary>
        Private Structure BackgroundParameters
            Enum eAction As Integer
                ''' <summary>
                ''' Starts at 1, so a default-initialized structure (meAction = 0) matches no
                ''' action. DoWork then returns it with mbSuccess False.
                ''' </summary>
                Create = 1
                AddFile
                Recover
            End Enum

            Friend meAction As eAction
            Friend masFiles() As String
            Friend mbSuccess As Boolean

        End Structure

        ''' <summary>
        ''' Destroy the Background worker and the Form.
        ''' </summary>
        ''' <param name="disposing"></param>
        ''' <remarks></remarks>
        Private Sub Dispose(ByVal disposing As Boolean)

            ' Repeated calls do no harm: the worker and the form are disposed only on the first
            ' call.
            If Not Me.mbIsDisposed Then
                If disposing Then
                    moBackgroundWorker.Dispose()
                    moFrmLoading.Dispose()
                End If
            End If
            Me.mbIsDisposed = True

        End Sub

        ''' <summary>
        ''' Kill the background worker and the dialog box.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose

            'Dispose of items
            Dispose(True)

            'Take this object off the finalization stack and prevent finalization code from running again on this object
            GC.SuppressFinalize(Me)

        End Sub

        ''' <summary>
        ''' Get the list of files that were not supported.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInvalidFiles() As ObjectModel.ReadOnlyCollection(Of String)
            ' moFileErrorsList is created only by AddFiles, so call this after AddFiles. The
            ' collection wraps the list. A later AddFiles starts a new list and leaves this view
            ' on the old one.
            Return New ObjectModel.ReadOnlyCollection(Of String)(moFileErrorsList)
        End Function

        ''' <summary>
        ''' This is the main thread of the background worker.
        ''' Process the requested action.
        ''' </summary>
        Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, _
                                              ByVal e As System.ComponentModel.DoWorkEventArgs) _
                                              Handles moBackgroundWorker.DoWork

            ' Runs on a thread-pool thread, so FileLoaded and the project calls below execute off
            ' the UI thread. Handlers that touch controls must marshal back.
            Dim loParameters As BackgroundParameters
            Dim lsFileNames() As String
            Dim loFile As Profiles.File
            Dim lsThisFile As String

            loParameters = DirectCast(e.Argument, BackgroundParameters)
            Select Case loParameters.meAction
                Case BackgroundParameters.eAction.AddFile
                    'Do not print a report at end of Import as that increases time!
                    Common.Application.Project.AddingMultipleFiles = True

                    ' DialogPath is overwritten for every file, so it ends at the folder of the
                    ' last file.
                    lsFileNames = loParameters.masFiles

                    'Open the selected files In the project
                    For Each lsThisFile In lsFileNames
                        'Save the current path
                        Common.Application.DialogPath = System.IO.Path.GetDirectoryName(lsThisFile)

                        'Add any valid file to the project And get the file object
                        If Profiles.File.IsValidFileType(lsThisFile) Then
                            ' A Nothing from AddFile counts as a failure, just like an unsupported
                            ' type. Both go to the error list for the caller to report.
                            loFile = Common.Application.Project.AddFile(lsThisFile)
                            If loFile Is Nothing Then
                                moFileErrorsList.Add(lsThisFile)
                            Else
                                RaiseEvent FileLoaded(loFile.Key.GetValue)
                            End If

                        Else
                            moFileErrorsList.Add(lsThisFile)
                        End If

                    Next

                    'Set up the return value

                    Select Case moFileErrorsList.Count
                        ' Success only when every file loaded. A single rejected file makes the
                        ' whole call return False.
                        Case 0
                            'Success
                            loParameters.mbSuccess = True
                        Case Else
                            'There were errors
                            '   The message is displayed in the calling form
                            '   As it has access to these files that did not open
                    End Select

                Case BackgroundParameters.eAction.Create

                    ' Create and Recover use only the first entry of masFiles.
                    loParameters.mbSuccess = Common.Application.CreateProject(loParameters.masFiles(0))

                Case BackgroundParameters.eAction.Recover

                    loParameters.mbSuccess = Common.Application.RecoverProject(loParameters.masFiles(0))

            End Select


            ' Hands back the modified copy; the completed handler sees only what is stored here.
            e.Result = loParameters
        End Sub

        ''' <summary>
        ''' This runs after the background worker thread completes.
        ''' Receives the arguments used to pass in the action code 
        ''' and return success status.
        ''' Receives the notification of the creation of the project
        ''' or the appending of files to that project and
        ''' close the status dialog.
        ''' the result Is True And the data Is loaded
        ''' </summary>
        Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, _
                                                          ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                          Handles moBackgroundWorker.RunWorkerCompleted
            Dim loParameters As BackgroundParameters

            ' Runs on the thread that called RunWorkerAsync when that thread has a message loop,
            ' here the UI thread.
            If e.Error Is Nothing Then
                loParameters = DirectCast(e.Result, BackgroundParameters)
            Else
                loParameters.meAction = meLastAction
            End If

            Select Case loParameters.meAction
                Case BackgroundParameters.eAction.AddFile

                    ' Reset after the loop ends, whether or not all files loaded.
                    Common.Application.Project.AddingMultipleFiles = False

                    ' No message is shown here on failure; the caller reads GetInvalidFiles and
                    ' reports them.
                    If loParameters.mbSuccess Then
                        'Let the UI complete all tasks before showing the Dock

                        System.Windows.Forms.Application.DoEvents()
                        moFrmLoading.HideDialog()
                    Else
                        moFrmLoading.HideDialog()

                        'Else there was an error opening the file and we already told the user so all we need to do is suppress the default error.
                    End If

                Case BackgroundParameters.eAction.Create

                    If loParameters.mbSuccess Then
                        Common.Application.NotifyLoad()
                        System.Windows.Forms.Application.DoEvents()
                        moFrmLoading.HideDialog()
                    Else
                        moFrmLoading.HideDialog()
                        Utils.ShowMessageBox(Nothing, Languages.My.Resources.Strings.ErrorOpeningProject, Languages.My.Resources.Strings.ZaldaTix, _
                            Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If

                Case BackgroundParameters.eAction.Recover

                    If loParameters.mbSuccess Then

                        Common.Application.NotifyLoad()
                        System.Windows.Forms.Application.DoEvents()
                        moFrmLoading.HideDialog()
                    Else
                        moFrmLoading.HideDialog()
                        Utils.ShowMessageBox(Nothing, Languages.My.Resources.Strings.ErrorRecovering, Languages.My.Resources.Strings.ZaldaTix, _
                            Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If

            End Select

            ' OpenProject and AddFiles return this value after ShowDialog returns.
            mbSuccess = loParameters.mbSuccess

        End Sub

        ''' <summary>
        ''' Launch the background worker to create a new project or recover an existing file
        ''' and open the status dialog so that the user
        ''' is no longer able to do anything until the project creation
        ''' is complete
        ''' </summary>
        ''' <param name="filename"></param>
        ''' <param name="ownerForm"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OpenProject(ByVal filename As String, ByVal ownerForm As Windows.Forms.Form) As Boolean
            'So we have a copy of the database and it is ready to open
            Dim lsDescription As String
            Dim loArgs As BackgroundParameters

            ' A name ending in .bak, in any letter case, is recovered; any other name is opened as
            ' a project.
            If filename.EndsWith(".bak", StringComparison.OrdinalIgnoreCase) Then
                'Recover the project.
                lsDescription = Languages.My.Resources.Strings.RecoveringProject
                loArgs.meAction = BackgroundParameters.eAction.Recover
            Else
                lsDescription = Languages.My.Resources.Strings.OpeningProject
                loArgs.meAction = BackgroundParameters.eAction.Create
            End If

            ' The worker starts before the dialog is shown. RunWorkerAsync throws if an earlier
            ' run on this instance is still busy, so one instance handles one operation at a time.
            loArgs.masFiles = New String() {filename}
            meLastAction = loArgs.meAction

            'Launch the background worker thread to open the project
            'IMPORTANT! THIS CODE MUST BE REACHED BEFORE BEING CALLED by the Project Creation process
            moBackgroundWorker.RunWorkerAsync(loArgs)

            'Launch the status form after the worker starts running so the background worker
            'activities are the primary foreground thread.
            'Status form handles waiting for completion of the background worker process
            '    and returning to the correct person when complete.
            moFrmLoading.ShowDialog(ownerForm, Languages.My.Resources.Strings.ZaldaTix, lsDescription)

            Return mbSuccess

        End Function

        ''' <summary>
        ''' Launch the background worker to add one or more files to the project
        ''' and open the status dialog so that the user
        ''' is no longer able to do anything until the file reading and opening 
        ''' is complete
        ''' </summary>
        ''' <param name="files"></param>
        ''' <param name="ownerForm"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AddFiles(ByVal files As String(), ByVal ownerForm As Windows.Forms.Form) As Boolean
            'Launch the background worker to add files to the project each as a unique file
            moFileErrorsList = New List(Of String)

            ' moFileErrorsList was just replaced, so each call reports only its own invalid files.
            Dim loArgs As New BackgroundParameters

            loArgs.meAction = BackgroundParameters.eAction.AddFile
            loArgs.masFiles = files
            meLastAction = loArgs.meAction

            'Launch the background worker thread to open the files
            'IMPORTANT! THIS CODE MUST BE REACHED BEFORE BEING CALLED by the Project Creation process
            moBackgroundWorker.RunWorkerAsync(loArgs)

            'Launch the status form after the worker starts running so the background worker
            'activities are the primary foreground thread.
            'Status form handles waiting for completion of the background worker process
            '    and returning to the correct person when complete.
            moFrmLoading.ShowDialog(ownerForm, Languages.My.Resources.Strings.ZaldaTix, Languages.My.Resources.Strings.AddingFiles)

            Return mbSuccess

        End Function

    End Class

End Namespace

' Handles the project lifecycle inside the main ribbon form: a timer writes a recovery file for
' unsaved edits, and async routines reload units, close, open and save the workspace project.
' Heavy work runs through Task.Run, while status windows, content controls and the title are
' updated after each await. The recovery task is kept in a field so that closing can wait for a
' pending recovery write before the workspace drops the project.
Imports System.Diagnostics
Imports System.Windows
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Win32
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports ZaldaTix.Wpf.Controls.Dialogs
Imports LORDATIX.UI.Win
Imports System.Threading.Tasks
Imports System.Windows.Forms

Partial Public NotInheritable Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Async Sub tmrAutoRecovery_Tick(sender As Object, e As EventArgs)
        ' A tick does nothing when no project is open, nothing has changed, or the project reports
        ' itself busy.
        If Workspace.Project Is Nothing OrElse Not Workspace.Project.IsDirty OrElse Workspace.Project.Busy Then Return
        ' The null-conditional covers a project closed between the check and the background run.
        ' Storing the task lets CloseProject await it.
        _autoRecoverySaveTask = Task.Run(Function() Workspace.Project?.UpdateRecoveryFile())
        Await _autoRecoverySaveTask
    End Sub

#Region "Data Management Functions"

    Private Async Function ChangeUnits() As Task
        If Workspace.Project Is Nothing Then Return

        Dim statusMessage = WpfHost.CreateStatusWindow(New Wpf.StatusVM With {.Message = Strings.ChangingUnits}, ParentForm)
        statusMessage.Show()

        Await Task.Run(Sub() Workspace.Project.RefreshUnits())

        ' Each child of pnlContent is cast to IContentControl, so any other kind of control there
        ' would make the cast fail.
        For Each ctrl As IContentControl In pnlContent.Controls
            ctrl.UpdateData()
        Next

        ' mbReady is False only while UpdateUnitMenu rebuilds the menu.
        mbReady = False
        UpdateUnitMenu()
        mbReady = True

        statusMessage.Hide()
    End Function

    Private Async Function CloseProject() As Task
        ' Stopping the timer first keeps a new recovery write from starting during teardown.
        tmrAutoRecovery.Stop()
        If Workspace.Project IsNot Nothing Then
            ' Handlers are detached before closing so the old project no longer calls back into
            ' the form.
            RemoveHandler Workspace.Project.Dirty, AddressOf Project_Dirty
            RemoveHandler Workspace.Project.Files.NameChanged, AddressOf Files_NameChanged
        End If
        For Each lvw As IContentControl In pnlContent.Controls
            lvw.ClearData()
        Next
        ' Waits for any pending recovery write so it cannot overlap with the workspace closing the
        ' project.
        If _autoRecoverySaveTask IsNot Nothing Then Await _autoRecoverySaveTask
        CurrentWorkspace.CloseProject()
        SetTitle()
    End Function

    Private Async Function OpenProject(Byval aFile as String) As Task(Of Boolean)
        Using activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.OpenProject")
            If activity?.IsAllDataRequested Then
                ' Only the extension is recorded, uppercased: "b.pvp" gives ".PVP".
                activity.SetTag("File type", System.IO.Path.GetExtension(aFile).ToUpperInvariant())
            End If
            Dim result as Boolean = Await Task.Run(Function() CurrentWorkspace.CreateProject(aFile))
            ' Load listeners are notified only on success. A failure returns False with no message
            ' here.
            If result Then CurrentWorkspace.NotifyLoad
            Return result
        End Using
    End Function

    Private Async Function SaveProject() As Task(Of Boolean)
        Dim statusMessage = WpfHost.CreateStatusWindow(New Wpf.StatusVM With {.Message = Strings.SavingProject}, Me)
        ' A project without a filename first asks for one. Otherwise it saves to its existing
        ' file.
        If String.IsNullOrEmpty(Workspace.Project.Filename) Then
            Dim filename = Utils.AskFileSaveName(Me, ".pvp", "ZaldaTix Project (*.pvp)|*.pvp", "")
            Dim result As Boolean
            If filename.Length = 0 Then
                ' A cancelled dialog saves nothing: no warning is shown, and False keeps the
                ' callers from going on as if the project were saved.
                Return False
            Else
                Workspace.DialogPath = IO.Path.GetDirectoryName(filename)
                statusMessage.Show
                Using activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.SaveProject")
                    result = Await Task.Run(Function() CurrentWorkspace.SaveProject(filename))
                    ' The activity may be Nothing, hence the null-conditional when flagging a
                    ' failed save.
                    If Not result Then activity?.SetStatus(ActivityStatusCode.Error)
                End Using
            End If
            statusMessage.Hide
            If result Then
                SetTitle
            Else
                WindowsUtils.ShowMessageBox(Me, Strings.ErrorSavingProject, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return result
        Else
            statusMessage.Show
            Dim result As Boolean
            Using activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.SaveProject")
                result = Await Task.Run(Function() CurrentWorkspace.SaveProject())
                If Not result Then activity?.SetStatus(ActivityStatusCode.Error)
            End Using
            statusMessage.Hide

            If result Then
                SetTitle
            Else
                WindowsUtils.ShowMessageBox(Me, Strings.ErrorSavingProject, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return result
        End If
    End Function

#End Region
End Class

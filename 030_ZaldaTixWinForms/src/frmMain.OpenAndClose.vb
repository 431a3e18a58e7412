' Handles the main window's start-up, its shutdown and the add-files command. When the window is
' first shown, it reads the command-line arguments. If one of them is a project file, that project
' is opened; otherwise every argument is imported as a data file into a new project. mbReady is
' set at the end of each start-up path. On closing, a dirty project brings up a save or discard
' prompt. Because saving is asynchronous, the close is cancelled first and issued again with
' Close() once the project has been saved and closed. Both the command-line import and the button
' import run AddFiles on a pool thread behind a status window, and any files that fail are passed
' to frmImportFiles.
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports System.Threading

Imports DevExpress.XtraBars

Imports Telerik.Windows.Controls

Imports ZaldaTix.Common
Imports ZaldaTix.Common.ExtensionsMethods
Imports ZaldaTix.Properties
Imports ZaldaTix.Reports
Imports ZaldaTix.Wpf
Imports System.Collections.ObjectModel

Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win


Partial Public NotInheritable Class frmMain
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

  ''' <summary>
  ''' This is an Async Sub, so e.Cancel must be set before the first Await, because the form reads
  ''' it as soon as the handler yields. A close reason other than UserClosing, or
  ''' IsCloseReasonException, sets _hasUnhandledException. That flag picks the error prompt, and
  ''' when the final Close() raises this event again, it makes the handler return at once so the
  ''' close goes through.
  ''' </summary>
  Private Async Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs)
    If _hasUnhandledException OrElse IsDisposed Then Exit Sub
    If e.CloseReason <> CloseReason.UserClosing OrElse Me.IsCloseReasonException Then _hasUnhandledException = True

    Dim closeResult As DialogResult = DialogResult.None
    If Workspace.Project?.IsDirty Then
      ' A minimized window is restored to its saved state, and messages are pumped so the prompt
      ' appears over a visible, active window.
      If WindowState = FormWindowState.Minimized Then
        If Workspace.Options.MainWindowMaximized Then
          WindowState = FormWindowState.Maximized
        Else
          WindowState = FormWindowState.Normal
        End If
        Application.DoEvents()
        Activate()
        Application.DoEvents()
      End If

      ' After an unhandled exception, no Cancel button is offered, so the user can only save or
      ' discard.
      If _hasUnhandledException Then
        Using dlg As New MessageBoxEx
          dlg.Text = Languages.Strings.CloseProject
          dlg.IconType = MessageBoxIcon.Error
          dlg.Message = Languages.Strings.UnhandledException & Environment.NewLine & Languages.Strings.CloseProjectMessage
          dlg.AddButton(Languages.Strings.Save, DialogResult.Yes)
          dlg.AddButton(Languages.Strings.Discard, DialogResult.No)
          closeResult = dlg.ShowDialog(Me)
        End Using
      Else
        Using dlg As New MessageBoxEx
          dlg.Text = Languages.Strings.CloseProject
          dlg.IconType = MessageBoxIcon.Exclamation
          dlg.Message = Languages.Strings.CloseProjectMessage
          dlg.AddButton(Languages.Strings.Save, DialogResult.Yes)
          dlg.AddButton(Languages.Strings.Discard, DialogResult.No)
          dlg.AddButton(Languages.Strings.Cancel, DialogResult.Cancel)
          closeResult = dlg.ShowDialog(Me)
        End Using
      End If
    ElseIf _hasUnhandledException Then
      ' The project is clean but the close is abnormal, so the exception is only reported and
      ' closeResult stays None.
      MessageBox.Show(Languages.Strings.UnhandledException, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End If

    ' None (no project, or a clean one) and No (discard) both fall through to the last branch,
    ' which closes any open project without saving it.
    If closeResult = DialogResult.Cancel Then
      e.Cancel = True
    ElseIf closeResult = DialogResult.Yes Then
      ' The close is cancelled before the Await. If SaveProject returns False, the window stays
      ' open with the project still loaded; otherwise Close() raises this event again for the
      ' final close.
      e.Cancel = True
      If Await SaveProject() Then
        Await CloseProject()
        Close()
      End If
    Else
      If Workspace.Project IsNot Nothing Then Await CloseProject()
    End If
  End Sub

  Private Async Sub frmMain_Shown(sender As Object, e As EventArgs)
    Dim args As String()
    If Workspace.Options.FirstStart Then
      Using formWelcome As New frmWelcome
        formWelcome.ShowDialog()
      End Using
    End If
    ' Element 0 of GetCommandLineArgs is the executable path, so Skip(1) leaves only the user's
    ' arguments.
    args = Environment.GetCommandLineArgs().Skip(1).ToArray()


    If args.Length > 0 Then
      ' The first argument that Project.IsProjectFilename accepts is opened; if none is accepted,
      ' all arguments are passed to AddFiles.
      Dim projectFile As String = args.FirstOrDefault(Function(item) Project.IsProjectFilename(item))
      If String.IsNullOrEmpty(projectFile) Then
        '' It's a file import action. 
        Dim statusViewModel As New StatusVM() With {.Message = Languages.Strings.AddingFiles}
        Dim statusWindow = WpfHost.CreateStatusWindow(statusViewModel, Me.ParentForm)

        statusWindow.Show()
        Dim result As ReadOnlyCollection(Of AddFileResult) = Nothing
        Using Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(frmMain_Shown)}")
          ' AddFiles runs only when CreateProject succeeds. Otherwise result stays Nothing, and
          ' neither the dialog path nor the import dialog is touched.
          If CurrentWorkspace.CreateProject() Then
            CurrentWorkspace.NotifyLoad()
            ' Task.Run makes the blocking .Result wait happen on a pool thread rather than the UI
            ' thread, so the status window stays responsive.
            result = Await System.Threading.Tasks.Task.Run(Function() CurrentWorkspace.AddFiles(args).Result)
          End If
        End Using
        statusWindow.Hide()
        ' When result is Nothing, result?.All gives Nothing, which If treats as False, and the
        ' ElseIf then fails too, so nothing is shown.
        If result?.All(Function(item) item.Success) Then
          '' Set the Dialog path
          Workspace.DialogPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(result(0).OriginalFile))
        ElseIf result IsNot Nothing Then
          ' Only the failed files are listed in frmImportFiles.
          Dim lFilePaths As IEnumerable(Of String) = (From lResult In result Where Not lResult.Success Select lResult.OriginalFile)
          Using dataFileManager As New frmImportFiles(lFilePaths, _dataFileProcessor)
            dataFileManager.ShowDialog(Me.ParentForm)
          End Using
        End If
        mbReady = True
      Else
        Dim statusViewModel As New StatusVM() With {.Message = Languages.Strings.OpeningProject}
        Dim statusWindow = WpfHost.CreateStatusWindow(statusViewModel, Me.ParentForm)

        statusWindow.Show()
        Dim result As Boolean
        Using Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(frmMain_Shown)}")
          result = Await Me.OpenProject(projectFile)
        End Using
        statusWindow.Hide()
        If result Then
          Workspace.DialogPath = System.IO.Path.GetDirectoryName(projectFile)
        Else
          ' A failed open falls back to the empty view before the message is shown.
          SetView(eProjectView.None, False)
          WindowsUtils.ShowMessageBox(Nothing,
                                      Languages.Strings.ErrorOpeningProject,
                                      Languages.Strings.ZaldaTix,
                                      MessageBoxButtons.OK,
                                      MessageBoxIcon.Exclamation)
        End If
        mbReady = True
      End If
    Else
      '' No file to open, show the empty view. 
      SetView(eProjectView.None, False)
      mbReady = True
    End If
  End Sub

  Private Async Sub btnAddFile_ItemClick(sender As Object, e As ItemClickEventArgs)
    Using fileDialog As New OpenFileDialog()
      fileDialog.InitialDirectory = Workspace.DialogPath
      fileDialog.Multiselect = True
      ' Filter indexes are 1-based and follow this order. All Files=1, LordaTixProfile_v4=2,
      ' DTI_LW=3, MaxProfiler=4, Bstan7710=5, Atom_DB9_RPLR=6, Atom_DB9_Binary=7. The Select below
      ' must be kept in step with it.
      fileDialog.Filter = "All Files (*.*)|*.*|" & FileType.Filter(FileType.eFileType.PavementProfile) & "|" &
          FileType.Filter(FileType.eFileType.Dynatest) & "|" &
          FileType.Filter(FileType.eFileType.ERD) & "|" &
          FileType.Filter(FileType.eFileType.Texas) & "|" &
          FileType.Filter(FileType.eFileType.Ames) & "|" &
          FileType.Filter(FileType.eFileType.KJLaw)
      ' Maps the saved default file type to its position in the filter; None selects All Files.
      Select Case Workspace.Options.DefaultFileType
        Case FileType.eFileType.PavementProfile
          fileDialog.FilterIndex = 2
        Case FileType.eFileType.Dynatest
          fileDialog.FilterIndex = 3
        Case FileType.eFileType.ERD
          fileDialog.FilterIndex = 4
        Case FileType.eFileType.Texas
          fileDialog.FilterIndex = 5
        Case FileType.eFileType.None
          fileDialog.FilterIndex = 1
        Case FileType.eFileType.Ames
          fileDialog.FilterIndex = 6
        Case FileType.eFileType.KJLaw
          fileDialog.FilterIndex = 7
        Case Else

          fileDialog.FilterIndex = 6
      End Select

      If fileDialog.ShowDialog() = DialogResult.OK Then
        Dim statusViewModel As New StatusVM() With {.Message = Languages.Strings.AddingFiles}
        Dim statusWindow = WpfHost.CreateStatusWindow(statusViewModel, Me.ParentForm)
        Dim result As ReadOnlyCollection(Of AddFileResult)
        statusWindow.Show()

        ' The same pool-thread pattern as the command-line import keeps the UI thread free while
        ' the files are added.
        result = Await System.Threading.Tasks.Task.Run(Function() CurrentWorkspace.AddFiles(fileDialog.FileNames).Result)

        statusWindow.Hide()
        ' Any file that could not be added is listed in frmImportFiles.
        If (result.Any(Function(item) Not item.Success)) Then
          Dim lFilePaths As IEnumerable(Of String) = (From lResult In result Where Not lResult.Success Select lResult.OriginalFile)
          Using dataFileManager As New frmImportFiles(lFilePaths, _dataFileProcessor)
            dataFileManager.ShowDialog(Me)
          End Using
        End If
        ' The next dialog opens in the folder of the first selected file, whether or not the files
        ' were added.
        Workspace.DialogPath = System.IO.Path.GetDirectoryName(fileDialog.FileNames(0))
      End If
    End Using
  End Sub

End Class

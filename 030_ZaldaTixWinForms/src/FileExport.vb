' Shows a dialog where the user ticks data files and exports the ticked ones, either into one
' project file or into a chosen folder. FileExportFactory builds the view model from the data
' files and hands it to the form, which binds to it and copies its file list into the checked list
' box. Each check change in the list box is passed by index to the view model. The view model
' keeps a running count of checked items and sets both export-enabled flags only while that count
' is above zero. Each export sends the keys of the checked items to an exporter inside a telemetry
' activity, which is marked as an error when the export fails.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Friend Class FileExport
    Friend Sub New(aoModel As FileExportVM)

        ' This call is required by the designer.
        InitializeComponent()

        Me.Font = SystemFonts.MessageBoxFont ' On 4K monitors the Form font may be wrong

        ' Add any initialization after the InitializeComponent() call.
        Me.ViewModel = aoModel
        Me.FileExportVMBindingSource.DataSource = aoModel
        Utils.FollowPropertyChanged(Me.FileExportVMBindingSource, aoModel)

        ' Redraw is suspended while items are added. Items go in the same order as FileList, so a
        ' list box index is also an index into the view model's list, which CheckItem relies on.
        lboxFiles.BeginUpdate()

        For Each loItem As CheckedListItem(Of String) In aoModel.FileList
            lboxFiles.Items.Add(loItem)
        Next

        lboxFiles.EndUpdate()
    End Sub
    
    Private Property ViewModel As FileExportVM

    Private Sub btnExportToProject_Click(sender As Object, e As EventArgs) Handles btnExportToProject.Click
        Dim lbSuccess As Boolean = True
        ' An empty name means the user cancelled. In that case lbSuccess stays True and no error
        ' message is shown.
        Dim lsFilename As String = Utils.AskFileSaveName(Me, "pvp", "ZaldaTix Project (*.pvp)|*.pvp", "")

        If lsFilename.Length > 0 Then
            lbSuccess = ViewModel.ExportToProject(lsFilename)
        End If

        If Not lbSuccess Then
            WindowsUtils.ShowMessageBox(Me, Strings.ErrorExportingFile, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnExportToFiles_Click(sender As Object, e As EventArgs) Handles btnExportToFiles.Click
        Dim lbSuccess As Boolean = True

        Using loDialog As New FolderBrowserDialog
            loDialog.SelectedPath = Workspace.DialogPath

            ' On cancel nothing is exported and no error is shown. The chosen folder is saved as
            ' the next starting path before the export, so it is kept even if the export fails.
            If loDialog.ShowDialog = DialogResult.OK Then
                Workspace.DialogPath = loDialog.SelectedPath
                lbSuccess = ViewModel.ExportToFiles(loDialog.SelectedPath)
            End If
        End Using

        If Not lbSuccess Then
            WindowsUtils.ShowMessageBox(Me, Strings.ErrorExportingFile, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

    Private Sub lboxFiles_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lboxFiles.ItemCheck
        ' ItemCheck fires before the box changes state, so the new state is read from e.NewValue
        ' rather than from the list box.
        ViewModel.CheckItem(e.Index, e.NewValue = CheckState.Checked)
    End Sub

End Class

''' <summary>
''' Holds one exporter and passes it to every view model it creates.
''' </summary>
Public Class FileExportFactory

    Private ReadOnly _projectExporter As ProjectExporter

    Public Sub New(aProjectExporter As ProjectExporter)
        _projectExporter = aProjectExporter
    End Sub

    Friend Function CreateView(aFiles As IEnumerable(Of DataFile)) As FileExport
        Dim loModel As FileExportVM = CreateViewModel(aFiles)

        Return New FileExport(loModel)
    End Function

    Friend Function CreateViewModel(aFiles As IEnumerable(Of DataFile)) As FileExportVM
        Return New FileExportVM(aFiles, _projectExporter)
    End Function

End Class

Friend NotInheritable Class FileExportVM : Implements INotifyPropertyChanged

    Private ReadOnly _projectExporter As ProjectExporter
    Friend Sub New(aoFiles As IEnumerable(Of DataFile), aProjectExporter As ProjectExporter)
        _projectExporter = aProjectExporter
        moFileList = New List(Of CheckedListItem(Of String))
        For Each loFile As DataFile In aoFiles
            ' The list shows the file's name, and its value is the key string that the export
            ' methods send on.
            Dim loItem As New CheckedListItem(Of String)(loFile.Name, loFile.Key.GetValue)
            moFileList.Add(loItem)
        Next

        OkText = Strings.OK
        ExportToFilesText = "To files"
        ExportToProjectText = "To project"
        TitleText = "Export files"
        ' No item has been counted as checked yet, so both exports start disabled.
        ExportToFilesEnabled = False
        ExportToProjectEnabled = False
    End Sub

    Private Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property OkText As String
    Private mbExportToFilesEnabled As Boolean
    Private mbExportToProjectEnabled As Boolean

    Public Property ExportToFilesEnabled As Boolean
        Get
            Return mbExportToFilesEnabled
        End Get
        Set(value As Boolean)
            mbExportToFilesEnabled = value
            NotifyPropertyChanged("ExportToFilesEnabled")
        End Set
    End Property
    Public Property ExportToProjectEnabled As Boolean
        Get
            Return mbExportToProjectEnabled
        End Get
        Set(value As Boolean)
            mbExportToProjectEnabled = value
            NotifyPropertyChanged("ExportToProjectEnabled")
        End Set
    End Property
    Public Property ExportToFilesText As String
    Public Property ExportToProjectText As String
    Public Property TitleText As String

    Private ReadOnly moFileList As List(Of CheckedListItem(Of String))
    Public ReadOnly Property FileList As IEnumerable(Of CheckedListItem(Of String))
        Get
            Return moFileList
        End Get
    End Property

    Private Property CheckedItemCount As Integer

    ''' <summary>
    ''' The count only changes by one per call, so it stays correct only if every call is a real
    ''' toggle of the item at that index. For example, checking two items gives 2, and unchecking
    ''' one gives 1, so both flags stay on. Unchecking the other gives 0, and both flags turn off.
    ''' </summary>
    Friend Sub CheckItem(aiIndex As Integer, abChecked As Boolean)
        moFileList(aiIndex).Checked = abChecked
        If abChecked Then
            CheckedItemCount += 1
        Else
            CheckedItemCount -= 1
        End If

        If CheckedItemCount = 0 Then
            ExportToFilesEnabled = False
            ExportToProjectEnabled = False
        Else
            ExportToFilesEnabled = True
            ExportToProjectEnabled = True
        End If

    End Sub

    Friend Function ExportToProject(asFilename As String) As Boolean
        Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(FileExportVM)}.{NameOf(ExportToProject)}")
            ' Keys of the checked items are taken in list order, copied into a new list, and
            ' passed as a read-only collection.
            Dim lbSuccess = _projectExporter.ExportFilesToProject(Workspace.Project, asFilename, New ReadOnlyCollection(Of String)(New List(Of String)(From loItem In FileList
                                                                                                                                                      Where loItem.Checked
                                                                                                                                                      Select loItem.Value)))
            ' StartActivity returns Nothing when nothing is listening, so the status is set only
            ' if an activity exists.
            If Not lbSuccess Then loActivity?.SetStatus(ActivityStatusCode.Error)
            Return lbSuccess
        End Using
    End Function

    Friend Function ExportToFiles(asFolder As String) As Boolean
        Using loActivity = TelemetryUtils.Instrumentation.StartActivity($"{NameOf(FileExportVM)}.{NameOf(ExportToFiles)}")
            ' The query is passed unevaluated. It reads the Checked flags only when ExportToFiles
            ' enumerates it.
            Dim lbSuccess = Workspace.Project.ExportToFiles(asFolder, From loItem In FileList
                                                                       Where loItem.Checked
                                                                       Select loItem.Value)
            If Not lbSuccess Then loActivity?.SetStatus(ActivityStatusCode.Error)
            Return lbSuccess
        End Using
    End Function

End Class

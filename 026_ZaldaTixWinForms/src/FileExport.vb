' A dialog lets the user tick files from a list and export the ticked ones either into a project
' file or into a folder. FileExportVM builds one checked item per supplied file, and the form
' copies those items into its checked list box in the same order, so list box indexes match
' FileList positions. Each tick change is forwarded to the view model by index, which keeps a
' running count and switches both export actions on or off together. The export buttons pick a
' destination, then pass only the ticked items' values to the current project.
Imports System.Collections.Generic
Imports System.Resources
Imports System.Windows.Forms
Imports ZaldaTix.Common
Imports LORDATIX.Profiles
Imports ZaldaTix.WinCharts
Imports LORDATIX
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace ZaldaTix.WinForms
Friend NotInheritable Class FileExport
    Inherits LORDATIX.UI.Win.DimmingWindow

    ''' <summary>
    ''' Binds the form to the view model and fills the list box once, with repainting suspended
    ''' between BeginUpdate and EndUpdate. Adding items in FileList order is what lets CheckItem
    ''' find an item by list box index.
    ''' </summary>
    Friend Sub New(ByVal ve As FileExportVM)
        InitializeComponent()
        fevm = ve
        Me.FileExportVMBindingSource.DataSource = ve
        lboxFiles.BeginUpdate()
        For Each file As CheckedListItem(Of String) In ve.FileList
            lboxFiles.Items.Add(file)
        Next
        lboxFiles.EndUpdate()
    End Sub

    Private Sub btnExportToProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportToProject.Click
        AddTrace("FileExport", "btnExportToProject_Click")
        ' The export runs only when a non-empty file name comes back.
        Dim filename As String = AskFileSaveName(Me, "ExportResultsTitle", "ZaldaTix Project Files (*.provl)|*.provl", String.Empty)
        If filename.Length <> 0 Then
            fevm.ExportToProject(filename)
        End If
    End Sub

    Private Sub btnExportToFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportToFiles.Click
        AddTrace("FileExport", "btnExportToFiles_Click")
        Using folderDialog As New FolderBrowserDialog
            ' The folder dialog opens at the application's stored dialog path.
            folderDialog.SelectedPath = ZaldaTix.Common.Application.DialogPath
            If folderDialog.ShowDialog() = DialogResult.OK Then
                fevm.ExportToFiles(folderDialog.SelectedPath)
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        AddTrace("FileExport", "btnOK_Click")
        Me.Close()
    End Sub

    Private Sub lboxFiles_ItemCheck(ByVal sender As System.Object, ByVal e As ItemCheckEventArgs) Handles lboxFiles.ItemCheck
        AddTrace("FileExport", "lboxFiles_ItemCheck")
        ' ItemCheck fires before the list box applies the change, so e.NewValue rather than the
        ' item's current state carries the new tick.
        fevm.CheckItem(e.Index, e.NewValue = CheckState.Checked)
    End Sub

    Private Property fevm As FileExportVM
End Class

Friend NotInheritable Class FileExportVM
    Implements INotifyPropertyChanged

    Friend Sub New(ByVal flist As IEnumerable(Of LORDATIX.Profiles.File))
        For Each fl As LORDATIX.Profiles.File In flist
            ' The list shows the file's name, and the key's value is what the export calls later
            ' receive.
            Dim cli As New CheckedListItem(Of String)(fl.Name, fl.Key.GetValue)
            _files.Add(cli)
        Next
        OkText = My.Resources.Strings.Close
        ExportToFilesText = "Export To Files"
        ExportToProjectText = "Export To Project"
        TitleText = "Select File"
        ' Both exports start disabled because no item is ticked yet.
        ExportToFilesEnabled = False
        ExportToProjectEnabled = False
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property OkText As String
    Public Property ExportToFilesEnabled As Boolean
        Get
            Return _exporttofilesenabled
        End Get
        Set(value As Boolean)
            _exporttofilesenabled = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property ExportToProjectEnabled As Boolean
        Get
            Return _exportresultstoprojectenabled
        End Get
        Set(value As Boolean)
            _exportresultstoprojectenabled = value
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property ExportToFilesText As String
    Public Property ExportToProjectText As String
    Public Property TitleText As String
    Public ReadOnly Property FileList As IEnumerable(Of CheckedListItem(Of String))
        Get
            Return _files
        End Get
    End Property
    ''' <summary>
    ''' CheckItem adds one on each check and subtracts one on each uncheck. For example, ticking two
    ''' files gives 2, and unticking one gives 1, so both exports stay enabled. Unticking the other
    ''' gives 0, which disables both.
    ''' </summary>
    Private Property CheckedItemCount As Integer

    ''' <summary>
    ''' CallerMemberName supplies the calling property's name, so each setter raises PropertyChanged
    ''' for itself.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Friend Sub CheckItem(ByVal index As Integer, ByVal check As Boolean)
        _files(index).Checked = check
        If check Then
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

    Friend Sub ExportToProject(filepath As String)
        ' The ticked values are copied into a list, then wrapped read-only before being handed to
        ' the project.
        Dim ItemsToExport As New List(Of String)(From i In FileList Where i.Checked Select i.Value)
        ZaldaTix.Common.Application.Project.ExportFilesToProject(filepath, New System.Collections.ObjectModel.ReadOnlyCollection(Of String)(ItemsToExport))
    End Sub

    Friend Sub ExportToFiles(filepath As String)
        ' The query is passed without being run, so it is evaluated when the project enumerates it
        ' and reflects the ticks at that moment.
        Dim ItemsToExport = From i In FileList Where i.Checked Select i.Value
        ZaldaTix.Common.Application.Project.ExportToFiles(filepath, ItemsToExport)
    End Sub

    Private _exportresultstoprojectenabled As Boolean
    Private _exporttofilesenabled As Boolean
    Private _files As New List(Of CheckedListItem(Of String))
End Class

End Namespace

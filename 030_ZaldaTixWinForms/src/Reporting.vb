' Dialog form for choosing, creating and opening reports, driven by a ReportingVM that holds the
' selected folder, report type, results and enabled states. The constructor binds the view model
' and fills lvReports with only the report types the generator allows. Selecting a report stores
' its type in the view model, and Create, a double-click or Enter runs CreateReport. CreateReport
' runs the view model's generation on a worker thread inside a telemetry activity, then lists the
' output files in lvFiles and shows a message for any failed status. Those files are opened by
' their index in lvFiles.
Imports System.ComponentModel
Imports System.IO
Imports LORDATIX.UI.Win
Imports ZaldaTix.Wpf
Imports ZaldaTix.Languages.Strings
Imports ZaldaTix.Reports

Friend NotInheritable Class Reporting

#Region " Constructors "

  Friend Sub New(ByVal aoModel As ReportingVM)

    InitializeComponent()

    ' Set after InitializeComponent so it replaces the font applied by the designer code.
    Me.Font = SystemFonts.MessageBoxFont

    ViewModel = aoModel

    ReportingVMBindingSource.DataSource = ViewModel
    ' Called after DataSource is assigned, so it works with a binding source that already holds
    ' the view model.
    Utils.FollowPropertyChanged(ReportingVMBindingSource, ViewModel)

    ' Set literal strings.
    Me.Text = Report
    lblFolder.Text = ReportFolder
    btnOpenFolder.Text = "Open folder"
    btnSelectFolder.Text = SelectFolder
    btnOpenFile.Text = "Open file"
    btnCreate.Text = "Create"
    mnuFileOpen.Text = "Open"

    ' Update accessibility
    txtPath.AccessibleName = lblFolder.Text

    ' Fill all types of reports which can be generated with a simple double click.
    lvReports.BeginUpdate()
    ' Two columns: the item text is the title and its first subitem is the description.
    lvReports.Columns.Add("title")
    lvReports.Columns.Add("description")
    Dim loItem As ListViewItem
    Dim loGroup As ListViewGroup = lvReports.Groups.Add("summary", "Summary reports")


    ' A report type is listed only when AllowedReports contains it. Each item stores its
    ' eReportType in Tag, which lvReports_SelectedIndexChanged reads back, and its image index
    ' picks the icon (Excel uses 1 in both groups).
    If ViewModel.ReportGenerator.AllowedReports.Contains(eReportType.SummaryPDF) Then
      loItem = New ListViewItem("PDF", 0, loGroup)
      loItem.Name = eReportType.SummaryPDF.ToString()
      loItem.SubItems.Add("Secure PDF with charts.")
      loItem.Tag = eReportType.SummaryPDF
      lvReports.Items.Add(loItem)
    End If

    If ViewModel.ReportGenerator.AllowedReports.Contains(eReportType.SummaryXLS) Then
      loItem = New ListViewItem("Excel", 1, loGroup)
      loItem.Name = eReportType.SummaryXLS.ToString()
      loItem.SubItems.Add("Includes analysis tables only.")
      loItem.Tag = eReportType.SummaryXLS
      lvReports.Items.Add(loItem)
    End If

    If ViewModel.ReportGenerator.AllowedReports.Contains(eReportType.SummaryTXT) Then
      loItem = New ListViewItem("Text", 2, loGroup)
      loItem.Name = eReportType.SummaryTXT.ToString()
      loItem.SubItems.Add("Text file for each table.")
      loItem.Tag = eReportType.SummaryTXT
      lvReports.Items.Add(loItem)
    End If

    If ViewModel.ReportGenerator.AllowedReports.Contains(eReportType.DetailedXLS) Then
      ' The detailed group is created only here; the DetailedTXT item below takes whatever group
      ' loGroup holds at that point.
      loGroup = lvReports.Groups.Add("detailed", "Detailed reports")
      loItem = New ListViewItem("Excel", 1, loGroup)
      loItem.Name = eReportType.DetailedXLS.ToString()
      loItem.SubItems.Add("Includes all data.")
      loItem.Tag = eReportType.DetailedXLS
      lvReports.Items.Add(loItem)
    End If

    If ViewModel.ReportGenerator.AllowedReports.Contains(eReportType.DetailedTXT) Then
      loItem = New ListViewItem("Text", 2, loGroup)
      loItem.Name = eReportType.DetailedTXT.ToString()
      loItem.SubItems.Add("Includes all data.")
      loItem.Tag = eReportType.DetailedTXT
      lvReports.Items.Add(loItem)
    End If

    ' Add the view column in the lvFiles list view...
    lvReports.EndUpdate()
    ' The single header comes from the imported Files string; CreateReport resizes it after each
    ' run.
    lvFiles.Columns.Add(Files)

  End Sub

#End Region


#Region " Properties "

  ''' <summary>
  ''' Assigned once in the constructor; every handler reads and writes state through it.
  ''' </summary>
  Private Property ViewModel As ReportingVM

#End Region


#Region " Events handlers "

  ' Process the specified command key. In this case, process the Escape key.
  ' msg: The message.
  ' keyData: A KeyData that specifies the key to process.
  Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

    ' First check the key pressed.
    If keyData = Keys.Escape Then
      ' Then close form.
      Me.Close()
      ' Returning True marks Escape as handled so the base class does not process it again.
      Return True
    End If

    ' To finish, execute process from base class.
    Return MyBase.ProcessCmdKey(msg, keyData)

  End Function


  ' Handles the click event on 'btnSelectFolder'.
  Private Sub btnSelectFolder_Click(sender As Object, e As EventArgs) Handles btnSelectFolder.Click
    
    Using loDlg As New FolderBrowserDialog

      ' Config dialog.
      loDlg.Description = ReportFolderHelp
      ' The dialog opens at the current folder, and SelectedFolder changes only when the user
      ' confirms with OK.
      loDlg.SelectedPath = ViewModel.SelectedFolder

      If loDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
        ViewModel.SelectedFolder = loDlg.SelectedPath

      End If

    End Using

  End Sub


  ' Handles the click event on 'btnOpenFile'.
  Private Sub btnOpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
    
    If lvFiles.SelectedIndices.Count > 0 Then
      ViewModel.OpenReport(lvFiles.SelectedIndices(0))

    End If

  End Sub


  ' Handles the click event on 'btnOpenFolder'.
  Private Sub btnOpenFolder_Click(sender As Object, e As EventArgs) Handles btnOpenFolder.Click
    
    ViewModel.OpenSelectedFolder()

  End Sub


  Private Sub lvReports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvReports.SelectedIndexChanged
    
    ' Only a single selection sets a type. With no selection the view model gets None, which
    ' CreateReport treats as nothing to do.
    If lvReports.SelectedIndices.Count = 1 Then
      ViewModel.SelectedReport = CType(lvReports.SelectedItems(0).Tag, eReportType)

    Else
      ViewModel.SelectedReport = eReportType.None

    End If

  End Sub


  Private Sub lvFiles_DoubleClick(sender As Object, e As EventArgs) Handles lvFiles.DoubleClick
    
    If lvFiles.SelectedIndices.Count > 0 Then
      ViewModel.OpenReport(lvFiles.SelectedIndices(0))

    End If

  End Sub


  Private Sub lvFiles_KeyUp(sender As Object, e As KeyEventArgs) Handles lvFiles.KeyUp
    
    ' Only a plain Enter counts; with Shift, Ctrl or Alt held the key is ignored.
    If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso lvFiles.SelectedIndices.Count > 0 Then
      ViewModel.OpenReport(lvFiles.SelectedIndices(0))

    End If

  End Sub


  Private Sub lvFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFiles.SelectedIndexChanged

    ' Keeps the view model's flag in step with the list, including when CreateReport clears it or
    ' selects its first item.
    ViewModel.IsOutputFileSelected = (lvFiles.SelectedIndices.Count > 0)

  End Sub


  Private Sub mnuFile_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mnuFile.Opening
    
    ' Cancelling the menu when no file is selected means mnuFileOpen_Click can read index 0 when
    ' it is reached through this menu.
    e.Cancel = (lvFiles.SelectedIndices.Count = 0)

  End Sub


  Private Sub mnuFileOpen_Click(sender As Object, e As EventArgs) Handles mnuFileOpen.Click

    ViewModel.OpenReport(lvFiles.SelectedIndices(0))

  End Sub


  Private Async Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
    
    Await CreateReport()

  End Sub


  Private Async Sub lvReports_DoubleClick(sender As Object, e As EventArgs) Handles lvReports.DoubleClick
    
    ' The CreateEnabled check keeps a double-click from starting a run when creation is not
    ' enabled.
    If ViewModel.CreateEnabled Then Await CreateReport()

  End Sub


  Private Async Sub lvReports_KeyUp(sender As Object, e As KeyEventArgs) Handles lvReports.KeyUp
    
    If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso ViewModel.CreateEnabled Then
      Await CreateReport()

    End If

  End Sub

#End Region


#Region " Support methods "

  Private Async Function CreateReport() As Task(Of Boolean)
    
    ' Checks.
    If ViewModel.SelectedReport = eReportType.None Then Return False

    ' Show status.
    Dim loStatusVM As New StatusVM With {.Message = CreatingReport}
    ' The status window stays visible while the report is generated and is hidden only after the
    ' file list has been filled.
    Dim loStatusV = Wpf.WpfHost.CreateStatusWindow(loStatusVM, ParentForm)
    loStatusV.Show()

    ' Clean up form.
    lvFiles.Items.Clear()

    ' The activity name is built from the class and method names, giving "Reporting.CreateReport".
    ' The Using disposes the activity once generation finishes.
    Using loActivity = TelemetryUtils.Instrumentation.StartActivity(String.Format("{0}.{1}", NameOf(Reporting), NameOf(CreateReport)))
      ' When loActivity is Nothing, the comparison yields Nothing, which If treats as False, so no
      ' tag is set.
      If loActivity?.IsAllDataRequested = True Then
        ' Add tag for observability.
        loActivity.SetTag("Type", ViewModel.SelectedReport.ToString())
      End If
      ' The generation runs on a thread-pool thread so the form stays responsive. The code after
      ' Await resumes on the UI thread, so the controls below can be updated directly.
      Await System.Threading.Tasks.Task.Run(AddressOf ViewModel.CreateReport)
      ' The activity is marked as an error only for results other than Success. The status text
      ' is tagged only when full data is requested.
      If ViewModel.Results.Result <> ZaldaTix.Reports.eReportStatus.Success AndAlso loActivity IsNot Nothing Then
        loActivity.SetStatus(ActivityStatusCode.Error)
        If loActivity.IsAllDataRequested = True Then
          loActivity.SetTag("StatusDescription", ViewModel.Results.Result.ToString)
        End If
      End If
    End Using

    ' Fill in control.
    For Each lsFile As String In ViewModel.Results.Files
      ' Only file names are shown, but items are added in the order of Results.Files, so a list
      ' index matches a position in that collection for OpenReport.
      lvFiles.Items.Add(Path.GetFileName(lsFile))

    Next

    ' Column resize.
    If lvFiles.Columns.Count > 0 Then
      If lvFiles.Items.Count > 0 Then
        ' Selecting the first file raises lvFiles_SelectedIndexChanged, which sets
        ' IsOutputFileSelected before RefreshControlStates runs.
        lvFiles.Items(0).Selected = True
        lvFiles.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

      Else
        ' With no files the column is sized to its header so it does not collapse to zero width.
        lvFiles.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

      End If

    End If

    ' Refresh state.
    ViewModel.RefreshControlStates()

    ' Hide status.
    loStatusV.Hide()

    ' Check error.
    Dim lsError As String
    ' An empty string means no message box; only the failure cases below set it.
    lsError = ""

    Select Case ViewModel.Results.Result
      ' A report that did no work (None) shows no message, because lsError stays empty.
      Case eReportStatus.None

      Case eReportStatus.DirectoryNotFound
        lsError = ReportErrorDirectoryNotFound

      Case eReportStatus.ExcelFileLocked
        lsError = ReportErrorExcelFileLocked

      Case eReportStatus.ExcelRowLimitExceeded
        lsError = ReportErrorExcelRowLimit

      Case eReportStatus.Failed
        lsError = ReportErrorFailed

      Case eReportStatus.FileLocked
        lsError = ReportErrorFileLocked

      Case eReportStatus.AccessDenied
        lsError = ReportErrorAccessDenied

      Case eReportStatus.PathTooLong
        lsError = ReportErrorPathTooLong

      Case eReportStatus.UnknownSaveError
        lsError = ReportErrorSave

    End Select

    ' Statuses with no case here, such as Success, leave lsError empty and show nothing.
    If Not String.IsNullOrEmpty(lsError) Then
      ' The message box is owned by this form, titled with the ZaldaTix string and shown with an
      ' exclamation icon.
      WindowsUtils.ShowMessageBox(Me,
                                  lsError,
                                  Languages.Strings.ZaldaTix,
                                  MessageBoxButtons.OK,
                                  MessageBoxIcon.Exclamation
                                  )
    End If

    ' True means a run was attempted, whatever its status; False comes only from the None check at
    ' the top. The handlers shown here await the call and ignore the value.
    Return True

  End Function


#End Region

End Class

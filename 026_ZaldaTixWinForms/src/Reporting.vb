' A dimmed WinForms window that lists the report types the view model's generator allows, lets the
' user choose an output folder, builds the chosen report on a background worker and opens the
' files it produced. The constructor binds the view model, sets the localized captions and adds
' one lvReports item per allowed type, with its eReportType stored in the item's Tag. Selecting an
' item writes SelectedReport, and CreateReport then clears lvFiles, starts bwReporting and shows
' the status dialog. On completion the produced file names are listed, control states are
' refreshed and any failure status is shown. Opening a file passes its lvFiles index back to the
' view model.
Imports System.ComponentModel
Imports LORDATIX.UI.Win

Imports ZaldaTix.Reports

Namespace ZaldaTix.WinForms
Friend NotInheritable Class Reporting : Inherits DimmingWindow

#Region " CONTROL MEMBER VARIABLES "

    ''' <summary>
    ''' Created once in the constructor, shown during each report run, hidden in RunWorkerCompleted
    ''' and disposed in FormClosed.
    ''' </summary>
    Private dlgStatus As frmStatus

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Holds the selected folder, the selected report, the results and the control states that this
    ''' window reads and writes.
    ''' </summary>
    Private vmReporting As ReportingVM

#End Region

#Region " CONSTRUCTOR "

    Friend Sub New(ByVal ViewModel As ReportingVM)

        ' Triggers the application log
        Utils.AddDebugTrace(Me.GetType.Name)

        Me.InitializeComponent()

        Me.dlgStatus = New frmStatus

        Me.vmReporting = ViewModel

        ' Any control bound through ReportingVMBindingSource now reads from this view model
        ' instance.
        Me.ReportingVMBindingSource.DataSource = Me.vmReporting

        Me.Text = Languages.My.Resources.Strings.Report

        Me.grpFolder.Text = Languages.My.Resources.Strings.ReportFolder
        Me.btnOpenFolder.Text = Languages.My.Resources.Strings.btnBrowse
        Me.btnSelectFolder.Text = Languages.My.Resources.Strings.SelectFolder
        Me.btnOpenFile.Text = Languages.My.Resources.Strings.btnOpen
        Me.btnCreate.Text = Languages.My.Resources.Strings.btnReport
        Me.mnuFileOpen.Text = Languages.My.Resources.Strings.btnOpen
        Me.txtPath.AccessibleName = Me.grpFolder.Text

        ' Repainting is suspended while the columns, groups and items are added, and EndUpdate
        ' further down resumes it.
        Me.lvReports.BeginUpdate()
        Me.lvReports.Columns.Add(Languages.My.Resources.Strings.Report)
        Me.lvReports.Columns.Add(Languages.My.Resources.Strings.Description)

        Dim lviPDF As Windows.Forms.ListViewItem

        ' The Summary group is added even when no summary type is allowed. The same variable is
        ' later reassigned to the Detailed group.
        Dim group = Me.lvReports.Groups.Add("Summary", "Summary")

        ' Each item's Tag holds its eReportType, which lvReports_SelectedIndexChanged casts back,
        ' and its Name holds the enum's string form. The second constructor argument is the image
        ' index.
        If Me.vmReporting.ReportGenerator.AllowedReports.Contains(eReportType.SummaryPDF) Then

            lviPDF = New Windows.Forms.ListViewItem("PDF", 0, group)
            lviPDF.Name = eReportType.SummaryPDF.ToString
            lviPDF.SubItems.Add("Adobe Acrobat PDF Summary Report")
            lviPDF.Tag = eReportType.SummaryPDF
            Me.lvReports.Items.Add(lviPDF)

        End If

        If Me.vmReporting.ReportGenerator.AllowedReports.Contains(eReportType.SummaryXLS) Then

            Dim lviXLS = New Windows.Forms.ListViewItem("Microsoft Excel", 1, group)
            lviXLS.Name = eReportType.SummaryXLS.ToString
            lviXLS.SubItems.Add("Microsoft Excel Workbook Summary Report")
            lviXLS.Tag = eReportType.SummaryXLS
            Me.lvReports.Items.Add(lviXLS)

        End If

        If Me.vmReporting.ReportGenerator.AllowedReports.Contains(eReportType.SummaryTXT) Then

            Dim lviTXT = New Windows.Forms.ListViewItem("Text", 2, group)
            lviTXT.Name = eReportType.SummaryTXT.ToString
            lviTXT.SubItems.Add("CSV Summary Report")
            lviTXT.Tag = eReportType.SummaryTXT
            Me.lvReports.Items.Add(lviTXT)

        End If

        If Me.vmReporting.ReportGenerator.AllowedReports.Contains(eReportType.DetailedXLS) Then

            ' The Detailed group is added only when at least one detailed type is allowed, and
            ' this branch adds it first when DetailedXLS is allowed.
            group = Me.lvReports.Groups.Add("Detailed", "Detailed")

            Dim lviXLS = New Windows.Forms.ListViewItem("Microsoft Excel", 1, group)
            lviXLS.Name = eReportType.DetailedXLS.ToString
            lviXLS.SubItems.Add("Microsoft Excel Workbook Detailed Report")
            lviXLS.Tag = eReportType.DetailedXLS
            Me.lvReports.Items.Add(lviXLS)

        End If

        If Me.vmReporting.ReportGenerator.AllowedReports.Contains(eReportType.DetailedTXT) Then

            ' The name check stops a second Detailed group being added after the DetailedXLS
            ' branch. If only DetailedTXT is allowed, group still refers to Summary, so the group
            ' is added here.
            If group.Name <> "Detailed" Then group = Me.lvReports.Groups.Add("Detailed", "Detailed")

            Dim lviTXT = New Windows.Forms.ListViewItem("Text", 2, group)
            lviTXT.Name = eReportType.DetailedTXT.ToString
            lviTXT.SubItems.Add("Microsoft Excel Workbook Detailed Report")
            lviTXT.Tag = eReportType.DetailedTXT
            Me.lvReports.Items.Add(lviTXT)

        End If

        Me.lvReports.EndUpdate()

        ' The single column is filled with file names when a run completes.
        Me.lvFiles.Columns.Add(Languages.My.Resources.Strings.Files)

    End Sub

#End Region

#Region " FORM EVENTS "

    Private Sub Reporting_FormClosed(ByVal sender As Object, ByVal e As Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Utils.AddDebugTrace(Me.Name)

        ' The status dialog is reused across runs, so it is disposed only when the window closes.
        Me.dlgStatus.Dispose()

    End Sub

    Protected Overrides Function ProcessCmdKey( _
             ByRef msg As Windows.Forms.Message, _
             ByVal keyData As Windows.Forms.Keys) As Boolean

        ' Escape closes the window whichever control has focus. Returning True marks the key as
        ' handled, so it is not processed further.
        If keyData = Windows.Forms.Keys.Escape Then

            Me.Close()

            Return True

        Else

            Return MyBase.ProcessCmdKey(msg, keyData)

        End If

    End Function

#End Region

#Region " BASIC IO EVENTS "

    Private Sub btnSelectFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFolder.Click

        Utils.AddTrace(Me.GetType.Name)

        Using objBrowser As New Windows.Forms.FolderBrowserDialog

            objBrowser.Description = Languages.My.Resources.Strings.ReportFolderHelp
            ' The browser opens at the current folder, and only an OK result overwrites
            ' SelectedFolder, so cancelling keeps the previous choice.
            objBrowser.SelectedPath = Me.vmReporting.SelectedFolder

            If objBrowser.ShowDialog = Windows.Forms.DialogResult.OK Then

                Me.vmReporting.SelectedFolder = objBrowser.SelectedPath

            End If

        End Using

    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click

        Utils.AddTrace(Me.GetType.Name)

        ' The position in lvFiles matches the position in Results.Files, because the list is
        ' cleared before each run and filled in that order.
        Me.vmReporting.OpenReport(Me.lvFiles.SelectedIndices(0))

    End Sub

    Private Sub btnOpenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFolder.Click

        Utils.AddTrace(Me.GetType.Name)

        ' Starting a process with a folder path opens that folder through the shell.
        Process.Start(Me.vmReporting.SelectedFolder)

    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click

        Utils.AddTrace(Me.GetType.Name)

        Me.CreateReport()

    End Sub

    Private Sub bwReporting_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwReporting.DoWork
        Utils.AddDebugTrace(Me.GetType.Name)

        ' DoWork runs on a worker thread. The outcome is read later from vmReporting.Results on
        ' the UI thread, in RunWorkerCompleted.
        Me.vmReporting.CreateReport()
    End Sub

    Private Sub bwReporting_ProgressChanged(ByVal sender As Object, _
            ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwReporting.ProgressChanged
        ' Progress reports are only traced and change nothing on screen.
        Utils.AddDebugTrace(Me.GetType.Name)

    End Sub

    Private Sub bwReporting_RunWorkerCompleted(ByVal sender As Object, _
            ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwReporting.RunWorkerCompleted
        Utils.AddDebugTrace(Me.GetType.Name)

        ' Only file names are shown. The full paths stay in Results.Files, and OpenReport receives
        ' the list index.
        For Each filePath As String In Me.vmReporting.Results.Files

            Me.lvFiles.Items.Add(IO.Path.GetFileName(filePath))

        Next

        ' A nonzero count converts to True. Selecting the first file raises
        ' lvFiles_SelectedIndexChanged, which sets IsOutputFileSelected.
        If Me.lvFiles.Items.Count Then

            Me.lvFiles.Items(0).Selected = True

        End If

        ' The column is widened to fit the longest file name.
        Me.lvFiles.Columns(0).AutoResize(Windows.Forms.ColumnHeaderAutoResizeStyle.ColumnContent)

        Me.vmReporting.RefreshControlStates()

        ' The status dialog is hidden before any message box appears.
        Me.dlgStatus.HideDialog()

        ' Success shows nothing, and None is treated the same as Failed. Any status not listed
        ' passes without a message.
        Select Case Me.vmReporting.Results.Result

            Case eReportStatus.ExcelRowLimitExceeded

                LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.ReportErrorExcelRowLimit, _
                                Languages.My.Resources.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, _
                                Windows.Forms.MessageBoxIcon.Exclamation)

            Case eReportStatus.Success

            Case eReportStatus.PDFLocked

                LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.ReportErrorPDFLocked, _
                                Languages.My.Resources.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, _
                                Windows.Forms.MessageBoxIcon.Exclamation)

            Case eReportStatus.None, eReportStatus.Failed

                LORDATIX.UI.Win.Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.ReportErrorFailed, _
                                Languages.My.Resources.Strings.ZaldaTix, Windows.Forms.MessageBoxButtons.OK, _
                                Windows.Forms.MessageBoxIcon.Exclamation)

        End Select

    End Sub

    Private Sub lvReports_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvReports.DoubleClick

        Utils.AddDebugTrace(Me.GetType.Name)

        Me.CreateReport()

    End Sub

    Private Sub lvReports_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvReports.KeyUp

        Utils.AddDebugTrace(Me.GetType.Name)

        ' Only a plain Enter starts a report; Enter with Shift, Ctrl or Alt is ignored.
        If e.KeyCode = Windows.Forms.Keys.Enter AndAlso e.Modifiers = Windows.Forms.Keys.None Then

            Me.CreateReport()

        End If

    End Sub

    Private Sub lvReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvReports.SelectedIndexChanged

        Utils.AddDebugTrace(Me.GetType.Name)

        ' A report is chosen only when exactly one item is selected. Zero or several selections
        ' reset SelectedReport to None, and CreateReport then does nothing.
        If Me.lvReports.SelectedIndices.Count = 1 Then

            Me.vmReporting.SelectedReport = CType(Me.lvReports.SelectedItems(0).Tag, eReportType)

        Else

            Me.vmReporting.SelectedReport = eReportType.None

        End If

    End Sub

    Private Sub lvFiles_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFiles.DoubleClick

        Utils.AddDebugTrace(Me.GetType.Name)

        Me.vmReporting.OpenReport(Me.lvFiles.SelectedIndices(0))

    End Sub

    Private Sub lvFiles_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvFiles.KeyUp

        Utils.AddDebugTrace(Me.GetType.Name)

        ' Unlike the click and menu paths, this checks that a file is selected before reading the
        ' first selected index.
        If e.KeyCode = Windows.Forms.Keys.Enter AndAlso e.Modifiers = Windows.Forms.Keys.None _
                AndAlso Me.lvFiles.SelectedIndices.Count > 0 Then

            Me.vmReporting.OpenReport(Me.lvFiles.SelectedIndices(0))

        End If

    End Sub

    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvFiles.SelectedIndexChanged

        ' True whenever at least one produced file is selected, including the automatic selection
        ' made after a run.
        Me.vmReporting.IsOutputFileSelected = (Me.lvFiles.SelectedIndices.Count > 0)

    End Sub

    Private Sub mnuFile_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuFile.Opening

        ' Cancelling the opening when no file is selected stops the menu from showing, so
        ' mnuFileOpen_Click runs only when a file is selected.
        e.Cancel = (Me.lvFiles.SelectedIndices.Count = 0)

    End Sub

    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click

        Me.vmReporting.OpenReport(Me.lvFiles.SelectedIndices(0))

    End Sub

#End Region

#Region " OTHER EVENTS "

    Private Sub CreateReport()

        ' None means that no single report type is selected.
        If Me.vmReporting.SelectedReport <> eReportType.None Then

            ' Clearing first keeps earlier runs out of the list, so list indices line up with the
            ' new Results.Files.
            Me.lvFiles.Items.Clear()

            ' The worker is started before the status dialog is shown. RunWorkerCompleted hides
            ' the dialog when generation ends.
            Me.bwReporting.RunWorkerAsync()

            dlgStatus.ShowDialog(Me, Languages.My.Resources.Strings.ZaldaTix, _
                                 Languages.My.Resources.Strings.CreatingReport)

        End If

    End Sub

#End Region

End Class
End Namespace

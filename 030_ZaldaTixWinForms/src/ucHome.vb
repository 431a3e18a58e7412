' Start page for the main window. It puts New, Open and Clear buttons into the first ribbon page,
' lists recent projects and the newest auto-recovery file as links, and can download and show a
' news feed. Every way of opening work (open dialog, drag and drop, recent link, recovery link)
' follows the same steps: show a status window, run the slow workspace call on a worker thread
' inside a telemetry activity, call NotifyLoad on success, then hide the window. Initialize must
' run before Show, because only Initialize puts the ribbon group into the ribbon. Recent projects
' and the dialog folder live in workspace options and are shared with the rest of the program.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Net.Http
Imports System.Xml
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports LORDATIX.UI.Win.WindowsUtils

''' <summary>
''' The host drives this control through the overridden Initialize, Show, Hide, UpdateData,
''' ClearData and UpdateLanguage calls.
''' </summary>
Friend NotInheritable Class ucHome
    Inherits IContentControl
    ''' <summary>
    ''' Prefix for telemetry activity names, giving names such as "ucHome.tbbNew_ItemClick".
    ''' </summary>
    Private Const csName As String = NameOf(ucHome)

    ''' <summary>
    ''' Set in a Finally block after the download attempt, whether it worked or failed, so the feed
    ''' is fetched at most once per control instance.
    ''' </summary>
    Private mbOnlineDownloaded As Boolean
    ''' <summary>
    ''' Set by Show and cleared by Hide, so Hide does nothing unless Show has run since the last
    ''' Hide.
    ''' </summary>
    Private mbShown As Boolean

    Private ReadOnly _dataFileProcessor As DataFileProcessor

    ''' <summary>
    ''' Raw feed text. It stays empty when the download fails, so parsing in LoadNews fails and the
    ''' no-news label is shown instead.
    ''' </summary>
    Private msNews As String = ""

    ''' <summary>
    ''' One context menu shared by every recent-project link; the path it acts on is stored in
    ''' mnuRecentOpenFolder.Tag.
    ''' </summary>
    Private ReadOnly mnuRecent As ContextMenuStrip
    Private ReadOnly mnuRecentOpenFolder As ToolStripMenuItem

    Private WithEvents tbbNew As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbOpen As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbClear As New DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' Created hidden; Show and Hide switch its visibility together with the control's own.
    ''' </summary>
    Private ReadOnly moRibbonPageGroup As RibbonPageGroup

    Private ReadOnly Property CurrentWorkspace As Workspace

    Public Sub New(
        aWorkspace As Workspace,
        aDataFileProcessor As DataFileProcessor
    )
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _CurrentWorkspace = aWorkspace
        _dataFileProcessor = aDataFileProcessor

        ' Starts invisible so nothing appears in the ribbon until Show runs.
        moRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup(Strings.GetStarted) With {
            .AllowMinimize = False,
            .Name = "home",
            .ShowCaptionButton = False,
            .Visible = False
        }

        With tbbNew
            .LargeGlyph = My.Resources.NewProject_32x32
            ' Only New and Open get keyboard shortcuts (Ctrl+N and Ctrl+O).
            .ItemShortcut = New DevExpress.XtraBars.BarShortcut(Shortcut.CtrlN)
        End With
        With tbbOpen
            .LargeGlyph = My.Resources.OpenProject_32x32
            .ItemShortcut = New DevExpress.XtraBars.BarShortcut(Shortcut.CtrlO)
        End With
        With tbbClear
            .LargeGlyph = My.Resources.ClearFiles_32
        End With

        mnuRecent = New ContextMenuStrip
        mnuRecentOpenFolder = New ToolStripMenuItem
        ' The Text values set here are placeholders; UpdateLanguage replaces the menu item's text
        ' with the localized caption.
        mnuRecent.SuspendLayout()
        mnuRecent.Items.AddRange(New ToolStripItem() {mnuRecentOpenFolder})
        mnuRecent.Name = NameOf(mnuRecent)
        mnuRecent.Size = New Size(218, 26)
        mnuRecent.Text = NameOf(mnuRecent)

        ' 
        ' mnuRecentOpenFolder
        ' 
        mnuRecentOpenFolder.Name = NameOf(mnuRecentOpenFolder)
        mnuRecentOpenFolder.Size = New Size(217, 22)
        mnuRecentOpenFolder.Text = NameOf(mnuRecentOpenFolder)
        mnuRecent.ResumeLayout()

        Dim lblLink As New LinkLabel With {
            .Dock = DockStyle.Top,
            .Font = New Font(Font.FontFamily, 12),
            .Text = "Visit workshopsite.example for the workshop calendar"
        }
        ' The link area spans the whole text, so any part of the label is clickable; the target is
        ' kept in LinkData for WorkshopLink_LinkClicked.
        lblLink.LinkArea = New LinkArea(0, lblLink.Text.Length)
        lblLink.Links(0).LinkData = "https://www.workshopsite.example/zaldatix-workshops/"
        AddHandler lblLink.LinkClicked, AddressOf WorkshopLink_LinkClicked
        Dim pnl As New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Fill}
        pnl.Controls.Add(lblLink)
        pnlWorkshops.Controls.Add(pnl)

        ' The feed download is attached to Load only if the option is on when the control is
        ' built. UpdateData later changes only the layout.
        If Workspace.Options.ShowOnlineOnStartPage Then
            AddHandler Load, AddressOf LoadHandler
        End If

        AddHandler mnuRecentOpenFolder.Click, AddressOf mnuRecentOpenFolder_Click
    End Sub

    ''' <summary>
    ''' Accepts any drag that carries file paths. Which files are opened or added is decided in the
    ''' DragDrop handler.
    ''' </summary>
    Private Sub ucHome_DragOver(sender As Object, e As DragEventArgs) Handles Me.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Empties and saves the stored recent list, clears the workspace's files, then rebuilds the
    ''' lists so the links and the Clear button state match.
    ''' </summary>
    Private Sub tbbClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbClear.ItemClick
        Workspace.Options.RecentProjects.Clear()
        Workspace.Options.Save()
        CurrentWorkspace.ClearFiles(True)
        UpdateFileLists()
    End Sub

    Private Sub tbbNew_ItemClick(
        sender As Object,
        e As DevExpress.XtraBars.ItemClickEventArgs
    ) Handles tbbNew.ItemClick
        Dim lbCreateProject As Boolean
        ' The activity covers only project creation; NotifyLoad runs after it closes, and only
        ' when a project was actually created.
        Using TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(tbbNew_ItemClick)}")
            lbCreateProject = CurrentWorkspace.CreateProject()
        End Using

        If lbCreateProject Then
            CurrentWorkspace.NotifyLoad()
        End If
    End Sub

    Private Sub lnkRecentProject_MouseDown(sender As Object, e As MouseEventArgs)
        ' Right-clicking a link raises MouseDown before the shared context menu opens, so Tag
        ' holds that link's path when the menu item is clicked.
        mnuRecentOpenFolder.Tag = CType(sender, LinkLabel).Links(0).LinkData
    End Sub

    Private Sub pnlRecentProjects_MouseEnter(sender As Object, e As EventArgs) Handles pnlRecentProjects.MouseEnter
        pnlRecentProjects.Select()
    End Sub
    Private Sub WorkshopLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        If e.Button = MouseButtons.Left Then
            Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(WorkshopLink_LinkClicked)}")
                Try
                    ' Opens the URL stored in LinkData; a failure is recorded on the activity
                    ' instead of being shown to the user.
                    Process.Start(CStr(e.Link.LinkData))
                Catch ex As Exception
                    _Activity?.AddException(ex)
                    _Activity?.SetStatus(ActivityStatusCode.Error)
                End Try
            End Using
        End If
    End Sub

    Private Sub mnuRecentOpenFolder_Click(sender As Object, e As EventArgs)
        Dim lsPath As String = DirectCast(mnuRecentOpenFolder.Tag, String)
        Try
            ' The explorer "/select," switch opens the folder with the file highlighted. The
            ' quotes keep a path with spaces as one argument, for example /select,"C:\My
            ' Projects\Road.pvp". Any error is swallowed.
            Using Process.Start("explorer.exe", "/select," & Chr(34) & lsPath & Chr(34))
            End Using
        Catch
        End Try
    End Sub

    Public Overrides Sub Hide()
        If mbShown Then
            moRibbonPageGroup.Visible = False
            MyBase.Visible = False
            mbShown = False
        End If
    End Sub

    Public Overrides Sub Initialize(aoRibbon As RibbonControl)
        ' Inserting at index 0 of the first page places the group leftmost. Captions and layout
        ' are then applied, because the buttons were created without text.
        aoRibbon.Pages(0).Groups.Insert(0, moRibbonPageGroup)
        moRibbonPageGroup.ItemLinks.Add(tbbNew)
        moRibbonPageGroup.ItemLinks.Add(tbbOpen)
        moRibbonPageGroup.ItemLinks.Add(tbbClear)

        UpdateData()
        UpdateLanguage()
    End Sub

    Public Overrides Sub Show(aoRibbon As RibbonControl)
        ' The file lists are rebuilt on every Show, so recent-list changes made while the page was
        ' hidden appear.
        UpdateFileLists()
        moRibbonPageGroup.Visible = True
        MyBase.Visible = True
        mbShown = True
    End Sub

    Public Overrides Sub ClearData()
        ' Nothing here holds project data, so clearing only reapplies the layout.
        UpdateData()
    End Sub

    Public Overrides Sub UpdateData()
        If Workspace.Options.ShowOnlineOnStartPage Then
            ' With the online section shown, the getting-started panel docks left and leaves room
            ' for grpOnline; without it, the panel fills the control.
            pnlGettingStarted.Dock = DockStyle.Left
            grpOnline.Visible = True
        Else
            grpOnline.Visible = False
            pnlGettingStarted.Dock = DockStyle.Fill
        End If
    End Sub

    Private Sub LoadNews()
        Dim loItem As ucNewsItem
        Dim loNodes As XmlNode
        Dim loControls As New List(Of ucNewsItem)

        pnlNews.SuspendLayout()
        ClearControls(pnlNews.Controls)
        Dim loXmlDoc As New XmlDocument
        Try
            Using loStream = New StringReader(msNews)
                Using loXML = XmlReader.Create(loStream, New XmlReaderSettings)
                    loXmlDoc.Load(loXML)
                End Using
            End Using

            ' Reads each channel/item node under the root element, the layout of an RSS feed.
            For Each loNodes In loXmlDoc.DocumentElement.SelectNodes("channel/item")
                loItem = New ucNewsItem(loNodes, Strings.RSSCampaign)
                loItem.Dock = DockStyle.Top

                ' Items are inserted in reverse order. Top-docked controls stack in reverse order
                ' of their index, so after AddRange the first feed item ends up at the top.
                loControls.Insert(0, loItem)
            Next
        Catch
        Finally
            ' Runs in Finally, so items parsed before an error are still shown.
            If loControls.Count > 0 Then pnlNews.Controls.AddRange(loControls.ToArray)
        End Try

        ' Reached when nothing was added, for example when the download failed and msNews stayed
        ' empty.
        If pnlNews.Controls.Count = 0 Then
            Dim loPanel As New DevExpress.XtraEditors.PanelControl With {.Dock = DockStyle.Fill, .AutoSize = True}
            pnlNews.Controls.Add(loPanel)
            Dim lblNews As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Font = New Font(Font.FontFamily, Font.Size + 4), .Text = Strings.NoNews}
            loPanel.Controls.Add(lblNews)
        End If

        pnlNews.ResumeLayout()
    End Sub

    Private Sub UpdateFileLists()
        Dim lsFiles() As String
        Dim lnkFile As LinkLabel

        pnlRecentProjects.SuspendLayout()
        ClearControls(pnlRecentProjects.Controls)
        Workspace.Options.CleanRecentProjects()
        ' Each recent path becomes a link showing only the file name without extension. The full
        ' path goes into the tooltip and into LinkData, which the click and MouseDown handlers
        ' read.
        For Each lsFile As String In Workspace.Options.RecentProjects
            lnkFile = New LinkLabel With {
                .AutoSize = True,
                .Margin = New Padding(2),
                .Font = New Font(Font.FontFamily, 12),
                .LinkBehavior = LinkBehavior.HoverUnderline,
                .Text = Path.GetFileNameWithoutExtension(lsFile),
                .ContextMenuStrip = mnuRecent
            }
            ToolTip1.SetToolTip(lnkFile, lsFile)
            lnkFile.Links(0).LinkData = lsFile
            AddHandler lnkFile.LinkClicked, AddressOf lnkRecentProject_LinkClicked
            AddHandler lnkFile.MouseDown, AddressOf lnkRecentProject_MouseDown
            pnlRecentProjects.Controls.Add(lnkFile)
        Next

        ' Only auto-recovery files matching *_*.pvpar count, and only the first path returned is
        ' offered.
        lsFiles = Directory.GetFiles(Workspace.AutoRecoveryPath, "*_*.pvpar")
        If lsFiles.Length = 0 Then
            pnlRecover.Visible = False
            ' Without a recovery file, the recent list stretches to the bottom of the
            ' getting-started panel; with one, it stops 2 pixels above pnlRecover.
            grpRecentProjects.Height = pnlGettingStarted.Height - grpRecentProjects.Top
        Else
            ' The recovery link shows the text after the first underscore of the file name,
            ' without extension; for C:\Recovery\7_Road.pvpar it shows Road.
            Dim lsRecoverName As String = Path.GetFileName(lsFiles(0))
            Dim liIndex As Integer = lsRecoverName.IndexOf("_", StringComparison.Ordinal)
            lnkRecover.Links(0).LinkData = lsFiles(0)
            lnkRecover.Text = Path.GetFileNameWithoutExtension(lsRecoverName.Substring(liIndex + 1))
            ' The tooltip shows the file's last write time in the current culture's format.
            ToolTip1.SetToolTip(lnkRecover, File.GetLastWriteTime(lsFiles(0)).ToString(CultureInfo.CurrentCulture))
            pnlRecover.Visible = True
            grpRecentProjects.Height = pnlRecover.Top - 2
        End If
        pnlRecentProjects.ResumeLayout()
        ' Clearing stays enabled while there is a recent link or a recovery file. The file count is
        ' read, since Visible reads False while the view itself is hidden, as it is in Show.
        tbbClear.Enabled = pnlRecentProjects.Controls.Count <> 0 OrElse lsFiles.Length <> 0
    End Sub

    Public Overrides Sub UpdateLanguage()
        ' All captions are re-read from Strings, so calling this after a language change relabels
        ' the page without rebuilding it.
        tbbNew.Caption = Strings.NewProject
        tbbOpen.Caption = Strings.OpenProject

        grpRecentProjects.Text = Strings.RecentProjects
        grpOnline.Text = Strings.ZaldaTixOnline

        tbbClear.Caption = Strings.ClearHistory
        tbbClear.Hint = Strings.ClearHistoryHint

        lblWorkshops.Text = Strings.Workshops
        lblNews.Text = Strings.News
        mnuRecentOpenFolder.Text = Strings.OpenFileLocation
    End Sub

    Private Async Sub ucHome_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        Dim lsProjectFile As String
        Dim lsFiles = TryCast(e.Data.GetData(DataFormats.FileDrop), String())

        If lsFiles IsNot Nothing Then
            ' If any dropped path is a project file, only the first such file is opened and the
            ' rest are ignored. Otherwise all dropped files are added to a new project.
            lsProjectFile = lsFiles.FirstOrDefault(Function(item) Project.IsProjectFilename(item))
            If String.IsNullOrEmpty(lsProjectFile) Then
                Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.AddingFiles}, ParentForm)
                loStatusForm.Show()

                Dim loResults As ReadOnlyCollection(Of AddFileResult) = Nothing
                Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(ucHome_DragDrop)}")
                    ' Files are added only if a new project was created. Otherwise loResults stays
                    ' Nothing and neither branch below runs.
                    If CurrentWorkspace.CreateProject() Then
                        CurrentWorkspace.NotifyLoad()
                        loResults = Await AddFiles(lsFiles)
                    End If
                End Using
                loStatusForm.Hide()

                If loResults IsNot Nothing AndAlso loResults.All(Function(item) item.Success) Then
                    ' The dialog folder goes two levels up from the first file: for
                    ' C:\Data\Run1\a.ppf it becomes C:\Data.
                    Workspace.DialogPath = Path.GetDirectoryName(Path.GetDirectoryName(lsFiles(0)))
                ElseIf loResults IsNot Nothing Then
                    'import data to project
                    Dim lsUnsuccessfulFiles = loResults.Where(Function(lResult) Not lResult.Success).Select(Function(lResult) lResult.OriginalFile)
                    Using loFrmImportFiles As New frmImportFiles(lsUnsuccessfulFiles, _dataFileProcessor)
                        loFrmImportFiles.ShowDialog(ParentForm)
                    End Using
                End If
            Else
                Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.OpeningProject}, ParentForm)
                loStatusForm.Show()

                Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(ucHome_DragDrop)}")
                    ' The result of OpenProject is not checked here; DialogPath is updated whether
                    ' or not the open succeeded.
                    Await OpenProject(lsProjectFile)
                End Using

                Workspace.DialogPath = Path.GetDirectoryName(lsProjectFile)
                loStatusForm.Hide()
            End If
        End If
    End Sub

    Private Async Sub LoadHandler(sender As Object, e As EventArgs)
        ' The download happens once, on the first Load. Once the await finishes, LoadNews runs
        ' back on the UI thread and builds the news controls.
        If Not mbOnlineDownloaded Then
            Try
                Using loWebClient As New HttpClient
                    msNews = Await loWebClient.GetStringAsync(New Uri("https://www.workshopsite.example/feed/"))
                End Using
            Catch
            Finally
                mbOnlineDownloaded = True
            End Try

            LoadNews()
        End If
    End Sub

    Private Async Sub tbbOpen_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbOpen.ItemClick
        Dim lsProjectFile As String
        Dim lsFiles() As String
        Using loOFD As New OpenFileDialog
            loOFD.InitialDirectory = Workspace.DialogPath
            ' Three filter entries: all supported types (the default), project files only, and
            ' profile data only.
            loOFD.Filter = "Supported files (*.pvp;*.pv3;*.pv2;*.ppf;*.adf;*.ard;*.elv;*.erd;*.pro;*.rsp)|*.pvp;*.pv3;*.pv2;*.ppf;*.adf;*.ard;*.elv;*.erd;*.pro;*.rsp|" & Strings.ZaldaTixProject & " (*.pvp;*.pv3;*.pv2)|*.pvp;*.pv3;*.pv2|Profile data (*.ppf;*.ard;*.adf;*.elv;*.erd;*.pro;*.rsp)|*.ppf;*.ard;*.adf;*.elv;*.erd;*.pro;*.rsp"
            If loOFD.ShowDialog = DialogResult.OK Then
                ' FileNames returns an array, so one code path serves both the project case and
                ' the add-files case. With Multiselect at its default, it holds the single chosen
                ' file.
                lsFiles = loOFD.FileNames
            Else
                ' Cancelling yields an empty array, so neither branch below does anything.
                lsFiles = {}
            End If
        End Using

        lsProjectFile = lsFiles.FirstOrDefault(Function(item) Project.IsProjectFilename(item))
        If Not String.IsNullOrEmpty(lsProjectFile) Then
            Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.OpeningProject}, ParentForm)
            loStatusForm.Show()

            Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(tbbOpen_ItemClick)}")
                Await OpenProject(lsProjectFile)
            End Using

            Workspace.DialogPath = Path.GetDirectoryName(lsProjectFile)

            loStatusForm.Hide()
        Else
            If lsFiles.Length > 0 Then
                Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.AddingFiles}, ParentForm)
                loStatusForm.Show()

                Dim loResults As ReadOnlyCollection(Of AddFileResult) = Nothing
                Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(tbbOpen_ItemClick)}")
                    If CurrentWorkspace.CreateProject() Then
                        CurrentWorkspace.NotifyLoad()
                        loResults = Await AddFiles(lsFiles)
                    End If
                End Using
                loStatusForm.Hide()

                If loResults IsNot Nothing AndAlso loResults.All(Function(item) item.Success) Then
                    Workspace.DialogPath = Path.GetDirectoryName(Path.GetDirectoryName(lsFiles(0)))
                ElseIf loResults IsNot Nothing Then
                    'import data to project
                    Dim lsUnsuccessfulFiles = loResults.Where(Function(lResult) Not lResult.Success).Select(Function(lResult) lResult.OriginalFile)
                    Using loFrmImportFiles As New frmImportFiles(lsUnsuccessfulFiles, _dataFileProcessor)
                        loFrmImportFiles.ShowDialog(ParentForm)
                    End Using
                End If
            End If
        End If
    End Sub

    Private Async Sub lnkRecover_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkRecover.LinkClicked
        If e.Button = MouseButtons.Left Then
            Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.RecoveringProject}, ParentForm)
            loStatusForm.Show()
            Dim lsFile As String = e.Link.LinkData
            ' The dialog folder moves to the recovery folder before recovery starts, so it changes
            ' even if recovery fails.
            Workspace.DialogPath = Path.GetDirectoryName(lsFile)

            Dim llSuccess As Boolean
            Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(lnkRecover_LinkClicked)}")
                ' Recovery runs on a worker thread. NotifyLoad and the message box run on the UI
                ' thread after the await.
                llSuccess = Await Task.Run(Function() CurrentWorkspace.RecoverProject(lsFile))
            End Using

            If llSuccess Then
                CurrentWorkspace.NotifyLoad()
                loStatusForm.Hide()
            Else
                ' The status window is hidden before the warning is shown, in both outcomes.
                loStatusForm.Hide()
                ShowMessageBox(Nothing, Strings.ErrorRecovering, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Async Sub lnkRecentProject_LinkClicked(
        sender As Object,
        e As LinkLabelLinkClickedEventArgs
    )
        If e.Button = MouseButtons.Left Then
            Dim lsFile As String
            Dim loStatusForm = WpfHost.CreateStatusWindow(New StatusVM With {.Message = Strings.OpeningProject}, ParentForm)
            loStatusForm.Show()

            lsFile = e.Link.LinkData
            Workspace.DialogPath = Path.GetDirectoryName(lsFile)

            Dim llSuccess As Boolean
            Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(lnkRecentProject_LinkClicked)}")
                ' With no listener the activity is Nothing, and the null-conditional test skips
                ' tagging. A file named road.pvp is tagged ".PVP".
                If _Activity?.IsAllDataRequested Then
                    _Activity.SetTag("File type", Path.GetExtension(lsFile).ToUpperInvariant())
                End If
                ' OpenProject already calls NotifyLoad on success, so this handler only adds the
                ' failure message.
                llSuccess = Await OpenProject(lsFile)
            End Using
            loStatusForm.Hide()

            If Not llSuccess Then
                ShowMessageBox(Nothing, Strings.ErrorOpeningProject, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the project's AddFiles on a worker thread. Callers read Success and OriginalFile from
    ''' each result to find the files needing import.
    ''' </summary>
    Private Async Function AddFiles(
        aFiles() As String
    ) As Task(Of ReadOnlyCollection(Of AddFileResult))
        Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(AddFiles)}")
            Return Await Task.Run(Function() Workspace.Project.AddFiles(aFiles))
        End Using
    End Function

    ''' <summary>
    ''' Creates the project from the file on a worker thread, then calls NotifyLoad on the calling
    ''' thread only on success. The Boolean lets each caller decide whether to show an error.
    ''' </summary>
    Private Async Function OpenProject(aFile As String) As Task(Of Boolean)
        Dim llSuccess As Boolean
        Using _Activity As Activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(OpenProject)}")
            If _Activity?.IsAllDataRequested Then
                _Activity.SetTag("File type", Path.GetExtension(aFile).ToUpperInvariant())
            End If
            llSuccess = Await Task.Run(Function() CurrentWorkspace.CreateProject(aFile))

            If llSuccess Then
                CurrentWorkspace.NotifyLoad()
            End If
            Return llSuccess
        End Using
    End Function

End Class

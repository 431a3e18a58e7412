' Builds the start page of the application: a ribbon group with New, Open and Clear History
' buttons, a panel of recent project links, a link to an auto-recovery file, and an online area
' whose news is downloaded in the background. Initialize must run first, because it creates the
' file opener that every open path uses and inserts the ribbon group. Show and Hide switch the
' group and the control together with the mbVisible flag. A project reaches the opener from four
' places: drag and drop, the Open dialog, a recent link and the recovery link. UpdateData rebuilds
' the file lists while the page is hidden and, when online content is enabled, starts one
' background download whose completion handler fills the news panel.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucHome
    Inherits IContentControl

    ''' <summary>
    ''' Set by the download worker and read by UpdateData to decide whether a download is still
    ''' needed.
    ''' </summary>
    Private mbDataLoaded As Boolean = False
    ''' <summary>
    ''' Tracks Show and Hide. UpdateData rebuilds the recent and recovery lists only while this is
    ''' False.
    ''' </summary>
    Private mbVisible As Boolean = False
    ''' <summary>
    ''' Created in Initialize. Every handler that opens or imports a project goes through it, so
    ''' none of them may run before Initialize.
    ''' </summary>
    Private moFileOpening As ThreadedFileOpening

    ''' <summary>
    ''' Raw feed text written on the worker thread and parsed by LoadNews after completion. If a
    ''' download fails it stays empty, LoadXml then throws, and the no-news label appears.
    ''' </summary>
    Private msNewsString As String = String.Empty
    Private msWorkshopsString As String = String.Empty

    Private WithEvents moBackgroundWorker As New System.ComponentModel.BackgroundWorker

    Private WithEvents tbbNew As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbOpen As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbClear As New DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' Added as the first group of the ribbon's first page in Initialize, and shown or hidden
    ''' together with this control.
    ''' </summary>
    Private mpFileTab As New DevExpress.XtraBars.Ribbon.RibbonPageGroup(Languages.My.Resources.Strings.GetStarted)

#Region " Form Code "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Drag and Drop"

    ''' <summary>
    ''' The first dropped file that passes IsProjectFilename is opened on its own, and the rest of
    ''' the drop is ignored. Otherwise a new project is created and all dropped files are imported
    ''' into it. If the import fails, the collected error texts are shown in a dialog.
    ''' </summary>
    Private Sub ucHome_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Utils.AddTrace(NameOf(ucHome), NameOf(ucHome_DragDrop))
        Dim asFiles() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
        For Each sfile As String In asFiles
            If Common.Project.IsProjectFilename(sfile) Then
                Utils.AddTrace(NameOf(ucHome), "OpenProject")
                moFileOpening.OpenProject(sfile, ParentForm)

                Common.Application.DialogPath = IO.Path.GetDirectoryName(sfile)

                Exit Sub
            End If
        Next

        ' If CreateProject returns False, nothing is imported and DialogPath is left unchanged.
        If Common.Application.CreateProject() Then
            Common.Application.NotifyLoad()
            If moFileOpening.AddFiles(asFiles, ParentForm) Then
                ' DialogPath becomes the parent of the first file's folder: for C:\Data\Run1\a.csv
                ' it becomes C:\Data.
                Common.Application.DialogPath = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(asFiles(0)))
            Else
                Using oFrm As New frmImportFiles(moFileOpening.GetErrorTexts)
                    oFrm.ShowDialogWithDimmer(ParentForm)
                End Using
            End If
        End If
    End Sub

    Private Sub ucHome_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        ' Only file lists get the copy cursor. Any other drag is refused, so DragDrop can cast the
        ' data to a string array.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region

#Region "ToolBar Handlers"

    ''' <summary>
    ''' Empties and saves the stored recent list and clears files through the application. It then
    ''' rebuilds the panel so that the links and the Clear button state match the new state.
    ''' </summary>
    Private Sub tbbClear_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbClear.ItemClick
        Utils.AddTrace(NameOf(ucHome), NameOf(tbbClear_ItemClick))

        Common.Application.Options.RecentProjects.Clear()
        Common.Application.Options.Save()
        Common.Application.ClearFiles(True)

        UpdateFileLists()
    End Sub

    Private Sub tbbNew_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbNew.ItemClick
        Utils.AddTrace(NameOf(ucHome), NameOf(tbbNew_ItemClick))
        If Common.Application.CreateProject() Then
            Common.Application.NotifyLoad()
        End If
    End Sub

    ''' <summary>
    ''' The filter puts both project extensions under a single entry. DoEvents handles pending paint
    ''' messages once the dialog closes, before the open call runs.
    ''' </summary>
    Private Sub tbbOpen_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbOpen.ItemClick
        Dim ofd As New OpenFileDialog

        ofd.InitialDirectory = Common.Application.DialogPath
        ofd.Filter = Languages.My.Resources.Strings.ZaldaTixProject + "|*.pvpx;*.xml"

        If ofd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            System.Windows.Forms.Application.DoEvents()
            Utils.AddTrace(NameOf(ucHome), "OpenFile", IO.Path.GetFileName(ofd.FileName))

            Common.Application.DialogPath = IO.Path.GetDirectoryName(ofd.FileName)
            moFileOpening.OpenProject(ofd.FileName, ParentForm)
        End If
        ' The dialog is disposed after it is used, whether or not the user picked a file.
        ofd.Dispose()
    End Sub

#End Region

#Region "Recent Handlers"

    ''' <summary>
    ''' Attached to each link in UpdateFileLists rather than by Handles. LinkData holds the full
    ''' project path, and its folder becomes the next dialog start folder.
    ''' </summary>
    Private Sub lnkRecentProject_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Utils.AddTrace(NameOf(ucHome), NameOf(lnkRecentProject_LinkClicked))
        System.Windows.Forms.Application.DoEvents()

        Common.Application.DialogPath = IO.Path.GetDirectoryName(CStr(e.Link.LinkData))
        moFileOpening.OpenProject(CStr(e.Link.LinkData), ParentForm)
    End Sub

    ''' <summary>
    ''' LinkData is the recovery file path set in UpdateFileLists. Unlike a recent link, this does
    ''' not change DialogPath.
    ''' </summary>
    Private Sub lnkRecover_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkRecover.LinkClicked
        Utils.AddTrace(NameOf(ucHome), NameOf(lnkRecover_LinkClicked))
        System.Windows.Forms.Application.DoEvents()
        moFileOpening.OpenProject(CStr(e.Link.LinkData), ParentForm)
    End Sub

#End Region

#Region "Online Handlers"

    ''' <summary>
    ''' Focusing the panel on hover sends keyboard and wheel input to the recent list.
    ''' </summary>
    Private Sub pnlRecentProjects_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlRecentProjects.MouseEnter
        pnlRecentProjects.Select()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so it only assigns the two strings and the flag and touches no
    ''' controls. Any exception keeps whatever was assigned before it, so news can still show if
    ''' only the workshop download fails.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
        Dim oWebClient As System.Net.WebClient = Nothing

        Try
            oWebClient = New System.Net.WebClient()
            msNewsString = oWebClient.DownloadString(New Uri(ProductConstants.RSSNewsPath))
            msWorkshopsString = oWebClient.DownloadString(New Uri(ProductConstants.RSSWorkshopsPath))
        Catch ex As Exception
            'Don't do anything, happens if RSS or internet not avalable
        Finally
            ' The flag is set whenever a client was created, even after a failed download, so
            ' later UpdateData calls do not start another download.
            If oWebClient IsNot Nothing Then
                mbDataLoaded = True
                oWebClient.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Raised after DoWork ends. Only the news panel is built here from the downloaded text.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
        LoadNews()
    End Sub
#End Region

#Region "IContent Overrides"

    Friend Overrides Sub Hide()
        ' The flag check makes repeated Hide calls do nothing.
        If mbVisible Then
            mpFileTab.Visible = False
            Me.Visible = False
            mbVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Wires the ribbon buttons and their Ctrl+N and Ctrl+O shortcuts, builds the file lists and
    ''' captions, and adds the fixed workshop link. It must be called once, before Show.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal e As DevExpress.XtraBars.Ribbon.RibbonControl)

        moFileOpening = New ThreadedFileOpening

        tbbNew.LargeGlyph = My.Resources.[New]
        tbbNew.ItemShortcut = New DevExpress.XtraBars.BarShortcut(Shortcut.CtrlN)
        tbbOpen.LargeGlyph = My.Resources.Open
        tbbOpen.ItemShortcut = New DevExpress.XtraBars.BarShortcut(Shortcut.CtrlO)
        tbbClear.LargeGlyph = My.Resources.House

        mpFileTab.AllowMinimize = False
        mpFileTab.Name = NameOf(mpFileTab)
        mpFileTab.ShowCaptionButton = False
        mpFileTab.Visible = False

        ' Index 0 places the group in front of the groups already on the first page.
        e.Pages(0).Groups.Insert(0, mpFileTab)

        mpFileTab.ItemLinks.Add(tbbNew)
        mpFileTab.ItemLinks.Add(tbbOpen)
        mpFileTab.ItemLinks.Add(tbbClear)

        ' At this point mbVisible is still False, so this call builds the recent and recovery
        ' lists as well.
        UpdateData()
        UpdateLanguage()

        '-- Add Workshop list from the actual UserControl.  Just create the list as static.
        Dim oWorkshopLabel As New System.Windows.Forms.LinkLabel
        With oWorkshopLabel
            .Dock = DockStyle.Top
            .Font = New Font(.Font.FontFamily, 12)
            .Text = "ZaldaTix and HAWKEYE User Workshops"
            ' The link area covers the whole text, so a click anywhere on the label follows the
            ' link.
            .LinkArea = New LinkArea(0, .Text.Length)
            .Links(0).LinkData = "http://www.ctre.iastate.edu/events/workshops/zaldatix/"
            AddHandler .LinkClicked, AddressOf WorkshopLink_LinkClicked
        End With

        Dim oWorkshopPanel As New DevExpress.XtraEditors.PanelControl()
        With oWorkshopPanel
            .Dock = DockStyle.Fill
            .Controls.Add(oWorkshopLabel)
        End With
        pnlWorkshops.Controls.Add(oWorkshopPanel)
        pnlWorkshops.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Opens the link target through the shell. Any failure is written to the event log instead of
    ''' reaching the user.
    ''' </summary>
    Private Sub WorkshopLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start(CStr(e.Link.LinkData))
        Catch ex As Exception
            Common.Application.EventLog.AddError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Unlike Hide, this sets the state without checking it first, and the ribbon argument is not
    ''' used.
    ''' </summary>
    Friend Overrides Sub Show(ByVal e As DevExpress.XtraBars.Ribbon.RibbonControl)
        mpFileTab.Visible = True
        Me.Visible = True
        mbVisible = True
    End Sub

    ''' <summary>
    ''' Clearing only rebuilds the view from current options, in the same way as UpdateData.
    ''' </summary>
    Friend Overrides Sub ClearData()
        UpdateData()
    End Sub

    ''' <summary>
    ''' The recent and recovery lists are rebuilt only while the page is hidden. The online part
    ''' follows the ShowOnlineOnStartPage option on every call.
    ''' </summary>
    Friend Overrides Sub UpdateData()

        If Not mbVisible Then
            UpdateFileLists()
        End If

        'Only update the News the first time.
        If Common.Application.Options.ShowOnlineOnStartPage Then
            ' Docking left leaves room for the online group. When online is off, the
            ' getting-started panel fills the page instead.
            pnlGettingStarted.Dock = DockStyle.Left
            grpOnline.Visible = True

            ' Together, the flag and the IsBusy check keep the download from starting while one is
            ' running or after one has finished.
            If Not mbDataLoaded AndAlso Not moBackgroundWorker.IsBusy Then
                Dim bLoadData As Boolean
                Try
                    ' If the network check throws, the online option is switched off and saved, so
                    ' later calls skip this branch. bLoadData stays False, so nothing starts this
                    ' time.
                    bLoadData = My.Computer.Network.IsAvailable
                Catch ex As Exception
                    Common.Application.Options.ShowOnlineOnStartPage = False
                    Common.Application.Options.Save()
                End Try

                If bLoadData AndAlso Not moBackgroundWorker.IsBusy Then
                    moBackgroundWorker.RunWorkerAsync()
                End If
            End If
        Else
            grpOnline.Visible = False
            pnlGettingStarted.Dock = DockStyle.Fill
        End If
    End Sub

    ''' <summary>
    ''' Clears the news panel and fills it with one item control per item node, or with a no-news
    ''' label when none could be added.
    ''' </summary>
    Private Sub LoadNews()
        '-- Sort Oldest to Newest
        Dim olControls As New List(Of ucNewsItem)
        pnlNews.SuspendLayout()
        LORDATIX.UI.Win.Utils.ClearControls(pnlNews.Controls)

        Dim oXML As New System.Xml.XmlDocument()
        ' With no resolver, the parser does not fetch external resources that the feed text refers
        ' to.
        oXML.XmlResolver = Nothing
        Try
            oXML.LoadXml(msNewsString)

            ' SelectNodes("item") only matches item elements that are direct children of the root
            ' element.
            For Each oNode As System.Xml.XmlNode In oXML.DocumentElement.SelectNodes("item")
                Dim oNewsItem As New ucNewsItem(oNode, Languages.My.Resources.Strings.RSSCampaign)
                oNewsItem.Dock = DockStyle.Top
                ' Each item is put at the front of the list, so the list holds the items in
                ' reverse feed order before AddRange.
                olControls.Insert(0, oNewsItem)
            Next

        Catch ex As Exception
        Finally
            ' Count is used as a Boolean here. Items parsed before an exception are still added.
            If olControls.Count Then
                pnlNews.Controls.AddRange(olControls.ToArray)
            End If
        End Try

        If pnlNews.Controls.Count = 0 Then
            Dim oPanel As New DevExpress.XtraEditors.PanelControl
            With oPanel
                .Dock = DockStyle.Fill
                .AutoSize = True
            End With
            pnlNews.Controls.Add(oPanel)

            Dim oLabel As New System.Windows.Forms.Label
            With oLabel
                .Dock = DockStyle.Top
                .Font = New Font(.Font.FontFamily, .Font.Size + 4)
                .Text = Languages.My.Resources.Strings.NoNews
            End With
            oPanel.Controls.Add(oLabel)
        End If
        pnlNews.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Same steps as LoadNews for the workshop feed, except that parse errors are logged and the
    ''' fallback label fills the panel.
    ''' </summary>
    Private Sub LoadWorkshops()
        '-- Sort Oldest to Newest
        Dim olControls As New List(Of ucWorkshopItem)
        pnlWorkshops.SuspendLayout()
        LORDATIX.UI.Win.Utils.ClearControls(pnlWorkshops.Controls)

        Dim oXML As New System.Xml.XmlDocument()
        oXML.XmlResolver = Nothing
        Try
            oXML.LoadXml(msWorkshopsString)

            For Each oNode As System.Xml.XmlNode In oXML.DocumentElement.SelectNodes("item")
                Dim oNewsItem As New ucWorkshopItem(oNode)
                oNewsItem.Dock = DockStyle.Top
                olControls.Insert(0, oNewsItem)
            Next

        Catch ex As Exception
            Common.Application.EventLog.AddError(ex)
        Finally
            If olControls.Count Then
                pnlWorkshops.Controls.AddRange(olControls.ToArray)
            End If
        End Try

        If pnlWorkshops.Controls.Count = 0 Then
            Dim oPanel As New DevExpress.XtraEditors.PanelControl
            With oPanel
                .Dock = DockStyle.Fill
            End With
            pnlWorkshops.Controls.Add(oPanel)

            Dim oLabel As New System.Windows.Forms.Label
            With oLabel
                .Dock = DockStyle.Fill
                .Font = New Font(.Font.FontFamily, .Font.Size + 4)
                .Text = Languages.My.Resources.Strings.NoWorkshops
            End With
            oPanel.Controls.Add(oLabel)
        End If
        pnlWorkshops.ResumeLayout()
    End Sub

    Private Sub UpdateFileLists()
        pnlRecentProjects.SuspendLayout()
        ' CleanRecentProjects runs before the loop, so the links are built from the cleaned list.
        LORDATIX.UI.Win.Utils.ClearControls(pnlRecentProjects.Controls)
        Common.Application.Options.CleanRecentProjects()

        For Each sPath As String In Common.Application.Options.RecentProjects
            Dim oLabel As New System.Windows.Forms.LinkLabel()
            oLabel.AutoSize = True
            oLabel.Margin = New Padding(2)
            oLabel.Font = New Font(oLabel.Font.FontFamily, 12)
            oLabel.LinkBehavior = LinkBehavior.HoverUnderline
            ' The link text is the bare file name. The full path goes into the tooltip and into
            ' LinkData for the click handler.
            oLabel.Text = IO.Path.GetFileNameWithoutExtension(sPath)
            ToolTip1.SetToolTip(oLabel, sPath)
            oLabel.Links(0).LinkData = sPath
            AddHandler oLabel.LinkClicked, AddressOf lnkRecentProject_LinkClicked
            pnlRecentProjects.Controls.Add(oLabel)
        Next

        'Recovery
        Dim asFiles() As String = IO.Directory.GetFiles(Common.Application.AutoRecoveryPath, "*.pvrx")

        If asFiles.Length = 0 Then
            pnlRecover.Visible = False
            ' With no recovery panel, the recent group stretches to the bottom of the
            ' getting-started panel.
            grpRecentProjects.Height = pnlGettingStarted.Height - grpRecentProjects.Top
        Else
            ' The search runs over the file name only, so the first underscore in the name counts.
            ' For C:\Recover\Auto_Road1.pvrx the link text is "Road1". With no underscore, IndexOf
            ' gives -1 and Substring(0) keeps the whole name.
            Dim sRecoverName As String = IO.Path.GetFileName(asFiles(0))
            Dim iIndex As Integer = sRecoverName.IndexOf("_", System.StringComparison.Ordinal)
            lnkRecover.Links(0).LinkData = asFiles(0)
            lnkRecover.Text = IO.Path.GetFileNameWithoutExtension(sRecoverName.Substring(iIndex + 1))

            ToolTip1.SetToolTip(lnkRecover, IO.File.GetLastWriteTime(asFiles(0)).ToString(System.Globalization.CultureInfo.CurrentCulture))
            pnlRecover.Visible = True
            ' The recent group ends 2 pixels above the recovery panel.
            grpRecentProjects.Height = pnlRecover.Top - 2
        End If
        pnlRecentProjects.ResumeLayout()
        ' Clear stays enabled while there is a recent link or a recovery file. The file count is
        ' read, since Visible reads False while the view itself is hidden, as it is here.
        tbbClear.Enabled = pnlRecentProjects.Controls.Count <> 0 OrElse asFiles.Length <> 0

    End Sub

    ''' <summary>
    ''' Rereads each caption from the string resources, so calling it again after a language change
    ''' relabels the page. The workshop link text is fixed and is not set here.
    ''' </summary>
    Friend Overrides Sub UpdateLanguage()
        tbbNew.Caption = Languages.My.Resources.Strings.NewProject
        tbbOpen.Caption = Languages.My.Resources.Strings.OpenProject

        grpRecentProjects.Text = Languages.My.Resources.Strings.RecentProjects
        grpOnline.Text = Languages.My.Resources.Strings.ZaldaTixOnline
        tbbClear.Caption = Languages.My.Resources.Strings.ClearHistory

        tbbClear.Hint = Languages.My.Resources.Strings.ClearHistoryHint

        lblWorkshops.Text = Languages.My.Resources.Strings.Workshops
        lblNews.Text = Languages.My.Resources.Strings.News

    End Sub

#End Region

End Class
End Namespace

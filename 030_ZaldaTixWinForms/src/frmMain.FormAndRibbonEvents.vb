' Handles the main window's form and ribbon events. Window size and maximized state are written to
' the workspace options, and view and analysis choices are passed to SetView. Selection buttons
' are forwarded to the content control for the current view, and dialogs and help documents are
' opened from here. Content controls in pnlContent are set up with the ribbon on load. Later
' option or project changes call UpdateData on each of them. The mbReady flag gates most handlers,
' so changes the form makes to its own controls, such as Down states in the units menu, are not
' taken as user choices.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors

Partial Public NotInheritable Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private WithEvents tbbResources As DevExpress.XtraBars.BarSubItem
    Private WithEvents mnuReportPDF As DevExpress.XtraBars.BarButtonItem
    Private WithEvents rpgMain As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Private WithEvents mnuSave As DevExpress.XtraBars.PopupMenu
    Private WithEvents tbbSaveAs As DevExpress.XtraBars.BarButtonItem
    Private WithEvents pnlContent As Panel
    ''' <summary>
    ''' Drop-down gallery of analysis types. Each item's Tag must hold a Common.eAnalysisType,
    ''' because the handlers below convert it implicitly. The SelectedAnalyses option shows or hides
    ''' items only in its first group.
    ''' </summary>
    Private WithEvents ddAnalysisList As DevExpress.XtraBars.Ribbon.GalleryDropDown
    Private WithEvents btnReleaseNotes As DevExpress.XtraBars.BarButtonItem
    Private WithEvents mnuSaveExportFiles As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' The hover handler below uses its DefaultController to show and hide hints for submenu
    ''' buttons by hand, and GetActiveObjectInfo suppresses empty hints.
    ''' </summary>
    Private WithEvents ttController As DevExpress.Utils.DefaultToolTipController
    Private WithEvents tbbTemplateFiles As DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbCloseProject2 As DevExpress.XtraBars.BarButtonItem

    Private ReadOnly Property CurrentWorkspace As Common.Workspace
        Get
            Return _CurrentWorkspace
        End Get
    End Property

    Private ReadOnly Property WPFApplication As System.Windows.Application
        Get
            Return _WPFApplication
        End Get
    End Property

    Public Property IsCloseReasonException As Boolean
        Get
            Return _IsCloseReasonException
        End Get
        Set(value As Boolean)
            _IsCloseReasonException = value
        End Set
    End Property

    ''' <summary>
    ''' Options are saved only when the maximized state differs from the stored value, so closing
    ''' without a change writes nothing. Window bounds are not written here; ResizeEnd records them.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If Common.Workspace.Options.MainWindowMaximized <> (Me.WindowState = FormWindowState.Maximized) Then
            Common.Workspace.Options.MainWindowMaximized = Me.WindowState = FormWindowState.Maximized
            Common.Workspace.Options.Save()
        End If
    End Sub

    ''' <summary>
    ''' Every child of pnlContent is cast to IContentControl, so any control placed in the panel
    ''' must implement it or the loop throws InvalidCastException. Each one receives the ribbon and
    ''' starts hidden.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For Each lo_content As IContentControl In Me.pnlContent.Controls
            lo_content.Initialize(Me.RibbonControl)
            lo_content.Visible = False
        Next

        ' Only the maximized flag is restored here. A False flag leaves the window state as it is.
        If Common.Workspace.Options.MainWindowMaximized Then Me.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Layout of the content panel stays suspended for the whole drag and is resumed in ResizeEnd,
    ''' so the two handlers must stay paired. mbResizing marks the drag until ResizeEnd clears it.
    ''' </summary>
    Private Sub frmMain_ResizeBegin(sender As Object, e As EventArgs)
        Me.mbResizing = True
        Me.pnlContent.SuspendLayout()
    End Sub

    Private Sub frmMain_ResizeEnd(sender As Object, e As EventArgs)
        Me.pnlContent.ResumeLayout()

        If Common.Workspace.Options.MainWindowMaximized <> (Me.WindowState = FormWindowState.Maximized) Then
            Common.Workspace.Options.MainWindowMaximized = Me.WindowState = FormWindowState.Maximized
        End If

        ' DesktopBounds is stored and the options are saved at the end of every resize, even when
        ' the maximized flag did not change. FormClosed, by contrast, saves only on a change.
        Common.Workspace.Options.WindowBounds = Me.DesktopBounds
        Common.Workspace.Options.Save()

        Me.mbResizing = False
    End Sub

    ''' <summary>
    ''' Clearing e.Info hides the tooltip for bar item links whose Hint is null or empty, so no
    ''' empty tooltip box appears. Other objects keep their tooltip info.
    ''' </summary>
    Private Sub ttController_GetActiveObjectInfo(ByVal sender As System.Object, ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs)
        If e.SelectedObject IsNot Nothing Then
            Dim link = TryCast(e.SelectedObject, BarItemLink)
            If link IsNot Nothing AndAlso String.IsNullOrEmpty(link.Item.Hint) Then e.Info = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The three view buttons act only while mbReady is True, so Down changes made by code during
    ''' setup or menu refreshes do not switch the view.
    ''' </summary>
    Private Sub btnAnalysis_DownChanged(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        If Me.mbReady Then Me.SetView(Common.eProjectView.Analysis)
    End Sub

    Private Sub btnEditor_DownChanged(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        If Me.mbReady Then Me.SetView(Common.eProjectView.Editor)
    End Sub

    Private Sub btnViewer_DownChanged(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        If Me.mbReady Then Me.SetView(Common.eProjectView.Viewer)
    End Sub

    ''' <summary>
    ''' The new value is stored in the project first, and then every content control refreshes, so
    ''' each one reads the updated ShowEvents setting.
    ''' </summary>
    Private Sub chkShowEvents_EditValueChanged(sender As Object, e As EventArgs)
        If Me.mbReady Then
            Dim lbValue = DirectCast(sender, CheckEdit).Checked
            Common.Workspace.Project.ShowEvents.SetValue(lbValue)
            For Each lo_content As IContentControl In Me.pnlContent.Controls
                lo_content.UpdateData()
            Next
        End If
    End Sub

    ''' <summary>
    ''' The view switches only when it is not already Analysis or a different analysis was checked.
    ''' For example, with the Editor view showing and analysis A selected, checking A stores A and
    ''' switches to Analysis. Checking A again while Analysis is showing does nothing.
    ''' </summary>
    Private Sub ddAnalysisList_GalleryItemCheckedChanged(sender As Object, e As GalleryItemEventArgs) Handles ddAnalysisList.GalleryItemCheckedChanged
        If Me.mbReady Then
            Dim lo_analysisType As Common.eAnalysisType = e.Item.Tag
            If Common.Workspace.Project.CurrentView.GetValue <> Common.eProjectView.Analysis OrElse lo_analysisType <> Common.Workspace.Project.SelectedAnalysis.GetValue Then
                Common.Workspace.Project.SelectedAnalysis.SetValue(lo_analysisType)
                Me.SetView(Common.eProjectView.Analysis, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the current view is not Analysis, so a click on an item while Analysis is
    ''' showing is left to the checked-changed handler.
    ''' </summary>
    Private Sub ddAnalysisList_GalleryItemClick(sender As Object, e As GalleryItemClickEventArgs) Handles ddAnalysisList.GalleryItemClick
        If Me.mbReady AndAlso Common.Workspace.Project.CurrentView.GetValue <> Common.eProjectView.Analysis Then
            Dim lo_analysisType As Common.eAnalysisType = e.Item.Tag
            If Common.Workspace.Project.CurrentView.GetValue <> Common.eProjectView.Analysis OrElse lo_analysisType <> Common.Workspace.Project.SelectedAnalysis.GetValue Then
                Common.Workspace.Project.SelectedAnalysis.SetValue(lo_analysisType)
                Me.SetView(Common.eProjectView.Analysis, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the project uses mileposts, the two items whose distance unit is meters or feet are
    ''' hidden. Only the kilometer or mile choices are left.
    ''' </summary>
    Private Sub mnuUnits_BeforePopup(ByVal sender As System.Object, ByVal e As CancelEventArgs)
        If Common.Workspace.Project.UsingMileposts.GetValue = True Then
            mnuUnitsShortLong.Visibility = BarItemVisibility.Never
            mnuUnitsShortShort.Visibility = BarItemVisibility.Never
        Else
            mnuUnitsShortLong.Visibility = BarItemVisibility.Always
            mnuUnitsShortShort.Visibility = BarItemVisibility.Always
        End If


        ' mbReady is False while Down states are set, so handlers gated on it ignore these
        ' changes. It is set back to True at the end of this method.
        Me.mbReady = False
        If Common.Workspace.Options.UseMetric Then
            Me.mnuUnitsLongLong.Caption = "KM / CM"
            Me.mnuUnitsLongShort.Caption = "KM / MM"
            Me.mnuUnitsShortLong.Caption = "M / CM"
            Me.mnuUnitsShortShort.Caption = "M / MM"
            ' An item is Down only when both project units match its pair. For example, Kilometers
            ' with Millimeters presses only the KM / MM item. A unit pair from the other system,
            ' such as Miles while UseMetric is on, leaves all four items up.
            Me.mnuUnitsLongLong.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Kilometers And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Centimeters
            Me.mnuUnitsLongShort.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Kilometers And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Millimeters
            Me.mnuUnitsShortLong.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Meters And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Centimeters
            Me.mnuUnitsShortShort.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Meters And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Millimeters
        Else
            Me.mnuUnitsLongLong.Caption = "Miles / feet"
            Me.mnuUnitsLongShort.Caption = "Miles / inches"
            Me.mnuUnitsShortLong.Caption = "feet / feet"
            Me.mnuUnitsShortShort.Caption = "feet / inches"
            ' In imperial mode Feet serves as both a distance and an elevation unit. So feet /
            ' feet is pressed when both project units are Feet, and Miles with Feet presses Miles
            ' / feet instead.
            Me.mnuUnitsLongLong.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Miles And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Feet
            Me.mnuUnitsLongShort.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Miles And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Inches
            Me.mnuUnitsShortLong.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Feet And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Feet
            Me.mnuUnitsShortShort.Down = Common.Workspace.Project.DistanceUnit = LORDATIX.Units.eUnit.Feet And Common.Workspace.Project.ElevationUnit = LORDATIX.Units.eUnit.Inches
        End If
        Me.mbReady = True
    End Sub

    Private Sub btnAbout_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        If Wpf.WpfHost.IsAvailable Then
            ShowAboutView()
        Else
            ' Where WPF cannot load (Mono), the Windows Forms About box shows the same.
            Using lo_form As New frmAbout
                lo_form.ShowDialog(Me)
                lo_form.HideDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Setting the interop Owner to this form's handle keeps the WPF window above the main window
    ''' and ties its modality to it. ShowDialog blocks until the window is closed.
    ''' </summary>
    Private Sub ShowAboutView()
        Dim aboutView As New Wpf.AboutView()
        aboutView.DataContext = New Wpf.AboutViewModel()
        Dim helper = New System.Windows.Interop.WindowInteropHelper(aboutView)
        helper.Owner = Me.Handle
        aboutView.ShowDialog()
    End Sub

    ''' <summary>
    ''' The PDF is looked for in the directory of the assembly that contains frmMain, and its path
    ''' is passed to Process.Start. Any exception, such as a missing file or no program to open it,
    ''' produces a warning box instead.
    ''' </summary>
    Private Sub btnReleaseNotes_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs) Handles btnReleaseNotes.ItemClick
        If Me.mbReady Then
            Try
                Dim lsReleaseNotes As String = Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "ZaldaTix-5-Release-Notes.pdf")
                Process.Start(lsReleaseNotes)
            Catch
                LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorReleaseNotes, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Sub btnRoadProfile_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        If Me.mbReady Then
            Try
                Dim lsUrl As String = "https://www.pavementdata.example/"
                Process.Start(lsUrl)
            Catch

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the same lookup as the release notes: a PDF beside the assembly, with a warning box if
    ''' Process.Start throws.
    ''' </summary>
    Private Sub btnUsersGuide_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        If Me.mbReady Then
            Try
                Dim lsUserGuide As String = Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "User's Guide.pdf")
                Process.Start(lsUserGuide)
            Catch
                LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorUsersGuide, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' DoEvents lets pending paints finish, for example the ribbon menu that was just clicked
    ''' closing, before the form is drawn. The bitmap covers the form's full outer size. When
    ''' ControlToBitmap returns False, nothing is copied.
    ''' </summary>
    Private Sub tbbReportScreenshot_ItemClick(sender As Object, e As ItemClickEventArgs)
        If Me.mbReady Then
            System.Windows.Forms.Application.DoEvents()
            Using lo_bitmap As New Bitmap(Me.Width, Me.Height)
                If LORDATIX.UI.Win.WindowsUtils.ControlToBitmap(Me, lo_bitmap) Then
                    Try
                        ' Clipboard.SetImage throws when another process holds the clipboard. The
                        ' copy is then dropped without a message. The clipboard gets a copy that is
                        ' not disposed, since Mono reads it only when it is asked for.
                        Clipboard.SetImage(lo_bitmap.Clone())
                    Catch
                    End Try
                End If
            End Using
        End If
    End Sub

    Private Sub mnuOptions_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Using lo_form As New frmOptions
            lo_form.ShowDialog(Me)
            lo_form.HideDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Me(view) uses the form's default indexed property with the current view value. Each
    ''' selection button sends one eAction to the object it returns.
    ''' </summary>
    Private Sub btnLeft_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Me(Common.Workspace.Project.CurrentView.GetValue()).PerformAction(eAction.SelectLeft)
    End Sub

    Private Sub btnRight_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Me(Common.Workspace.Project.CurrentView.GetValue()).PerformAction(eAction.SelectRight)
    End Sub

    Private Sub btnClear_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Me(Common.Workspace.Project.CurrentView.GetValue()).PerformAction(eAction.ClearSelection)
    End Sub

    Private Sub btnAll_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Me(Common.Workspace.Project.CurrentView.GetValue()).PerformAction(eAction.SelectAll)
    End Sub

    Private Sub btnCenter_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs)
        Me(Common.Workspace.Project.CurrentView.GetValue()).PerformAction(eAction.SelectCenter)
    End Sub

    ''' <summary>
    ''' Setting ShowCustomizationMenu to False stops the ribbon's right-click customization menu
    ''' from appearing.
    ''' </summary>
    Private Sub RibbonControl_ShowCustomizationMenu(sender As Object, e As RibbonCustomizationMenuEventArgs)
        e.ShowCustomizationMenu = False
    End Sub

    Private Sub tbbReport_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' The report view model starts in the workspace's dialog folder. The Using block disposes
        ' the dialog once the modal ShowDialog returns.
        Dim lo_reportVM As New ReportingVM(Common.Workspace.Project) With {.SelectedFolder = Common.Workspace.DialogPath}
        Using lo_report As New Reporting(lo_reportVM)
            lo_report.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuSaveExportFiles_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuSaveExportFiles.ItemClick
        ' _fileExportFactory builds the export view for the project's files. The Using block
        ' disposes that view after the modal dialog closes.
        Using lo_exportFiles = _fileExportFactory.CreateView(Common.Workspace.Project.Files)
            lo_exportFiles.ShowDialog(Me)
        End Using
    End Sub

    Private Sub tbbTemplateFiles_ItemClick(sender As Object, e As ItemClickEventArgs) Handles tbbTemplateFiles.ItemClick
        Dim lo_vm As New AnalysisTemplatesVM
        Using lo_templateFiles As New AnalysisTemplatesUI(lo_vm)
            lo_templateFiles.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Hints are shown by hand only for button links inside a submenu, placed at the link's screen
    ''' position. When no link is highlighted, any hint is hidden. A highlighted link that is not a
    ''' submenu button leaves the current hint as it is.
    ''' </summary>
    Private Sub BarManager_HighlightedLinkChanged(sender As Object, e As HighlightedLinkChangedEventArgs)
        If e.Link IsNot Nothing AndAlso TypeOf (e.Link.Item) Is BarButtonItem AndAlso e.Link.OwnerItem IsNot Nothing AndAlso TypeOf (e.Link.OwnerItem) Is BarSubItem Then
            ttController.DefaultController.ShowHint(CType(e.Link.Item, BarButtonItem).Hint, DevExpress.Utils.ToolTipLocation.RightBottom, e.Link.ScreenBounds.Location)
        End If

        If e.Link Is Nothing Then ttController.DefaultController.HideHint()
    End Sub

    ''' <summary>
    ''' Metric and CurrentChartTemplate refresh every content control under a wait cursor, while
    ''' DigitGrouping refreshes without one. All three do nothing when no project is loaded.
    ''' SelectedAnalyses only touches the gallery and needs no project.
    ''' </summary>
    Private Sub Workspace_OptionChanged(ByVal Value As Common.Options.eOption)
        Select Case Value
            Case Common.Options.eOption.Metric
                If Common.Workspace.Project IsNot Nothing Then
                    Me.Cursor = Cursors.WaitCursor

                    For Each lo_content As IContentControl In pnlContent.Controls
                        lo_content.UpdateData()
                    Next

                    Me.Cursor = Cursors.Default
                End If
            Case Common.Options.eOption.DigitGrouping
                If Common.Workspace.Project IsNot Nothing Then
                    For Each lo_content As IContentControl In pnlContent.Controls
                        lo_content.UpdateData()
                    Next

                End If
            Case Common.Options.eOption.CurrentChartTemplate
                If Common.Workspace.Project IsNot Nothing Then
                    Me.Cursor = Cursors.WaitCursor

                    For Each lo_content As IContentControl In pnlContent.Controls
                        lo_content.UpdateData()
                    Next

                    Me.Cursor = Cursors.Default
                End If
            Case Common.Options.eOption.SelectedAnalyses
                ' Only the first gallery group is scanned. Each item is visible exactly when its
                ' Tag appears in SelectedAnalyses. RowCount is set to the number of selected
                ' analyses, so with three selected the drop-down is three rows tall.
                For Each lo_tabItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
                    Dim lo_type As Common.eAnalysisType = lo_tabItem.Tag
                    lo_tabItem.Visible = Common.Workspace.Options.SelectedAnalyses.Contains(lo_type)
                Next
                ddAnalysisList.Gallery.RowCount = Common.Workspace.Options.SelectedAnalyses.Count
        End Select
    End Sub

    ''' <summary>
    ''' The event can arrive off the UI thread. Invoke runs ProjectLoadedEvent synchronously on the
    ''' UI thread and blocks the caller until it finishes; on the UI thread it runs directly.
    ''' </summary>
    Private Sub Workspace_ProjectLoaded()
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf ProjectLoadedEvent))
        Else
            ProjectLoadedEvent()
        End If
    End Sub

    ''' <summary>
    ''' A save can change the list of recent projects, so the list is rebuilt after each one.
    ''' </summary>
    Private Sub Workspace_ProjectSaved()
        UpdateRecentProjects()
    End Sub

End Class

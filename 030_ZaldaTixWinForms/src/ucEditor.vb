' The editor screen puts five views (events, sections, information, filtering, joints) in one
' panel, shows one at a time, and offers a dropdown that picks the project file they work on. Its
' shared state is moEditorData, the project's editor settings. UpdateData loads it and ClearData
' sets it to Nothing; it holds the selected file key, the selected view, and the map zoom and
' centre. Initialize adds the views and a ribbon group, and UpdateData fills the dropdown and
' redraws through ChangeFile. Show and Hide attach and detach the shared map. Workspace and
' project events keep the dropdown in step with files that are added, removed, renamed or changed,
' and the Ready flag silences the dropdown and menu handlers while code changes those controls.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO



Namespace Global.ZaldaTix.WinForms
Public NotInheritable Class ucEditor

    ''' <summary>
    ''' Unlike the other views, this one is built in the constructor because it needs the writer and
    ''' exporter services.
    ''' </summary>
    Private ReadOnly moSectionsForm As ucEditorSections
    Private ReadOnly moEventsForm As New ucEditorEvents
    Private ReadOnly moInformationForm As New ucEditorInformation
    Private ReadOnly moFilterForm As New ucEditorFilter
    Private ReadOnly moJointsForm As New ucEditorJoints
    ''' <summary>
    ''' Initialize adds this group to the ribbon. SetView hands the group itself to the events view
    ''' and only its Ribbon to the other views.
    ''' </summary>
    Private ReadOnly goEditorGroup As New Ribbon.RibbonPageGroup(Strings.Editor)
    Private ReadOnly moResults As New ucResultsSwitcher
    ''' <summary>
    ''' This is Nothing before UpdateData and after ClearData. Only the two map handlers check for
    ''' Nothing; CurrentFile, EnableControls, ChangeFile and SetView use it directly.
    ''' </summary>
    Private moEditorData As Common.Editor

    ''' <summary>
    ''' The services give the sections view the writer and exporter it copies sections with. The
    ''' sections and events views share one results switcher, which each adds to itself on Show.
    ''' </summary>
    Public Sub New(ByVal aPpfWriterHelper As WriterHelpers, ByVal aProjectExporter As ProjectExporter, ByVal aWorkspace As Workspace)
        InitializeComponent()
        ' The project-level handlers are not attached here; they are attached in
        ' Workspace_ProjectLoaded each time the workspace raises ProjectLoaded.
        AddHandler aWorkspace.ProjectLoaded, AddressOf Workspace_ProjectLoaded
        moSectionsForm = New ucEditorSections(aPpfWriterHelper, aProjectExporter)
        moSectionsForm.ResultsSwitcher = moResults
        moEventsForm.ResultsSwitcher = moResults
        moResults.Initialize(True, True, False)
        moResults.Chart.Chart.ChartArea.AxisY2.OnTop = False
    End Sub

    ''' <summary>
    ''' The key is empty when the "no selection" entry is chosen, and then this returns Nothing.
    ''' Otherwise it looks the key up in the project's files.
    ''' </summary>
    Private ReadOnly Property CurrentFile() As DataFile
        Get
            Dim oFile As DataFile = Nothing
            If moEditorData.FileKey.Length <> 0 Then
                oFile = Workspace.Project.Files(moEditorData.FileKey.GetValue)
            End If
            Return oFile
        End Get
    End Property

    ''' <summary>
    ''' Each handler is removed before it is added, so a second ProjectLoaded for the same project
    ''' object still leaves one subscription per handler.
    ''' </summary>
    Private Sub Workspace_ProjectLoaded()
        RemoveHandler Workspace.Project.FileAdded, AddressOf Project_FileAdded
        RemoveHandler Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        RemoveHandler Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        RemoveHandler Workspace.Project.Files.NameChanged, AddressOf Files_NameChanged
        AddHandler Workspace.Project.FileAdded, AddressOf Project_FileAdded
        AddHandler Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        AddHandler Workspace.Project.Files.NameChanged, AddressOf Files_NameChanged
    End Sub

    ''' <summary>
    ''' The file is appended to the end of the dropdown and the current selection does not change.
    ''' </summary>
    Private Sub AddFileFromEvent(ByVal File As DataFile)
        ddFile.AddItem(File.Name, File.Key.GetValue)
    End Sub

    ''' <summary>
    ''' Invoke runs the add on the control's thread and waits, so the item exists before the code
    ''' that raised the event continues.
    ''' </summary>
    Private Sub Project_FileAdded(ByVal file As DataFile)
        If InvokeRequired Then
            Invoke(New System.Action(Of DataFile)(AddressOf AddFileFromEvent), file)
            Return
        End If
        AddFileFromEvent(file)
    End Sub

    ''' <summary>
    ''' Off the UI thread, BeginInvoke queues the full dropdown rebuild and returns without waiting
    ''' for it.
    ''' </summary>
    Private Sub Project_DoneAddingFiles()
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf UpdateData))
        Else
            UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' A change is redrawn only when it belongs to the file being shown; with no file selected,
    ''' CurrentFile is Nothing and nothing happens.
    ''' </summary>
    Private Sub Files_FileDataChanged(ByVal key As String)
        If Not (Me.CurrentFile Is Nothing) Then
            If Me.CurrentFile.Key.GetValue = key Then
                UpdateDataHelper()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The entry is removed, and UpdateData then rebuilds the list and reselects the saved key.
    ''' Leaving straight after Remove stops the For Each from going on over a collection it has just
    ''' changed.
    ''' </summary>
    Private Sub Files_FileRemoved(ByVal key As String, ByVal name As String)
        For Each item As LORDATIX.UI.Win.ListItem(Of String) In ddFile.Properties.Items
            If item.Value = key Then
                'this is the one so remove it and quit
                ddFile.Properties.Items.Remove(item)
                Me.UpdateData()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The new name is read from the project by key, and the loop stops at the first entry with
    ''' that key.
    ''' </summary>
    Private Sub Files_NameChanged(ByVal key As String)
        For Each item1 As LORDATIX.UI.Win.ListItem(Of String) In ddFile.Properties.Items
            If item1.Value = key Then
                'this is the one we need to update
                item1.Text = Workspace.Project.Files(key).Name
                Exit For
            End If
        Next
    End Sub

#Region "Control Event Handlers"
    ''' <summary>
    ''' Ready is False while UpdateData refills the list, so selection changes made by code stop
    ''' here. Otherwise DoEvents first handles pending window messages, then the key is stored, the
    ''' data is redrawn and the controls are enabled to match.
    ''' </summary>
    Private Sub ddFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddFile.SelectedIndexChanged
        If Not Ready Then Exit Sub
        System.Windows.Forms.Application.DoEvents()
        moEditorData.FileKey.SetValue(ddFile.SelectedStringItem.Value)
        ChangeFile()
        EnableControls()
    End Sub

    Private Sub mnuNavEvents_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavEvents.ItemClick
        SelectView(EditorViewType.eEditorView.Events)
    End Sub

    Private Sub mnuNavFiltering_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavFiltering.ItemClick
        SelectView(EditorViewType.eEditorView.Filtering)
    End Sub

    Private Sub mnuNavInfo_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavInfo.ItemClick
        SelectView(EditorViewType.eEditorView.Information)
    End Sub

    Private Sub mnuNavSections_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavSections.ItemClick
        SelectView(EditorViewType.eEditorView.Sections)
    End Sub

    Private Sub mnuNavJoints_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNavJoints.ItemClick
        SelectView(EditorViewType.eEditorView.Joints)
    End Sub

    ''' <summary>
    ''' The view is stored in the editor data as well as shown, so a later Show or UpdateData
    ''' restores the same view.
    ''' </summary>
    Private Sub SelectView(ByVal aeView As EditorViewType.eEditorView)
        If Not Ready Then Exit Sub
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(aeView)
        SetView()
    End Sub
#End Region

    ''' <summary>
    ''' This is written only when the zoom differs, and it is ignored once ClearData has cleared the
    ''' editor data.
    ''' </summary>
    Private Sub Map_ZoomChanged(ByVal Zoom As Integer)
        If moEditorData Is Nothing Then
            Exit Sub
        End If
        If moEditorData.MapZoomLevel.GetValue <> Zoom Then
            moEditorData.MapZoomLevel.SetValue(Zoom)
        End If
    End Sub

    ''' <summary>
    ''' The map passes longitude first and latitude second; each is stored in its own setting.
    ''' </summary>
    Private Sub Map_MapCenterChanged(ByVal CenterLong As Double, ByVal CenterLat As Double)
        If moEditorData Is Nothing Then
            Exit Sub
        End If
        moEditorData.CenterLatitude.SetValue(CenterLat)
        moEditorData.CenterLongitude.SetValue(CenterLong)
    End Sub

    ''' <summary>
    ''' The "no selection" entry stores String.Empty, so choosing it disables the navigation button
    ''' and all five views.
    ''' </summary>
    Private Sub EnableControls()
        Dim hasFile As Boolean = moEditorData.FileKey.Length <> 0

        btnNavigation.Enabled = hasFile
        moEventsForm.Enabled = hasFile
        moSectionsForm.Enabled = hasFile
        moInformationForm.Enabled = hasFile
        moFilterForm.Enabled = hasFile
        moJointsForm.Enabled = hasFile
    End Sub

#Region "Show/Hide"

    ''' <summary>
    ''' The map handlers are removed before DetachMap, so the shared map stops writing zoom and
    ''' centre into this editor's data while other screens use it.
    ''' </summary>
    Public Overrides Sub Hide()
        goEditorGroup.Visible = False
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.Hide()
        Next
        If moResults.HasMap Then
            RemoveHandler moResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler moResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            moResults.DetachMap()
        End If
        MyBase.Visible = False
        MyBase.Enabled = False
    End Sub

    ''' <summary>
    ''' This reads moEditorData without a check, so UpdateData must have run first. The map is
    ''' returned to the stored zoom and centre before the view is set.
    ''' </summary>
    Public Overrides Sub Show(ByVal ribbon As RibbonControl)
        MyBase.Enabled = True

        ' The map is shared with the other screens, so it is taken again on each Show.
        moResults.Initialize(True, True, False)
        If moResults.HasMap Then
            AddHandler moResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            AddHandler moResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            moResults.Map.SetView(moEditorData.MapZoomLevel.GetValue, moEditorData.CenterLatitude.GetValue, moEditorData.CenterLongitude.GetValue)
            AddNavigationItem()
        End If
        SetView()

        MyBase.Visible = True
    End Sub

    ''' <summary>
    ''' This must run before UpdateData or SetView, because both go through pnlContent.Controls and
    ''' the editor group that are set up here.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal ribbon As RibbonControl)

        'Add the frames
        For Each lctl As IContentControl In New IContentControl() {moEventsForm, moSectionsForm, moInformationForm, moFilterForm, moJointsForm}
            lctl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlContent.Controls.Add(lctl)
            lctl.Visible = False
        Next

        ' The group is added to the first ribbon page hidden, and Hide keeps it hidden. The
        ' sections and events views find it by the name "editor".
        goEditorGroup.AllowMinimize = False
        goEditorGroup.Name = "editor"
        goEditorGroup.ShowCaptionButton = False
        goEditorGroup.Visible = False
        ribbon.Pages(0).Groups.Add(goEditorGroup)

        moEventsForm.Initialize(ribbon)
        moSectionsForm.Initialize(ribbon)
        moInformationForm.Initialize(ribbon)
        moFilterForm.Initialize(ribbon)
        moJointsForm.Initialize(ribbon)
    End Sub

    ''' <summary>
    ''' The other views are hidden before one is shown. Filtering and Joints draw charts of their
    ''' own, so only Events and Sections take the results switcher. A view this screen does not
    ''' hold, such as the Basic view of new editor data, shows the sections.
    ''' </summary>
    Private Sub SetView()
        ' For example, a stored Basic view falls to Case Else. leView becomes Sections, so the
        ' sections view is shown and the title names Sections.
        Dim leView As EditorViewType.eEditorView = moEditorData.SelectedView.GetValue
        Dim loView As IContentControl
        Select Case leView
            Case EditorViewType.eEditorView.Events
                loView = moEventsForm
            Case EditorViewType.eEditorView.Information
                loView = moInformationForm
            Case EditorViewType.eEditorView.Filtering
                loView = moFilterForm
            Case EditorViewType.eEditorView.Joints
                loView = moJointsForm
            Case Else
                leView = EditorViewType.eEditorView.Sections
                loView = moSectionsForm
        End Select

        ' show the selected view
        For Each lctl As IContentControl In pnlContent.Controls
            If lctl IsNot loView Then lctl.Hide()
        Next
        ' goEditorGroup.Ribbon is the ribbon that Initialize added the group to.
        If loView Is moEventsForm Then
            moEventsForm.Show(goEditorGroup)
        Else
            loView.Show(goEditorGroup.Ribbon)
        End If

        ' The menu check follows the view shown, with Ready False so the items do not switch again.
        Ready = False
        mnuNavEvents.Down = (loView Is moEventsForm)
        mnuNavSections.Down = (loView Is moSectionsForm)
        mnuNavInfo.Down = (loView Is moInformationForm)
        mnuNavFiltering.Down = (loView Is moFilterForm)
        mnuNavJoints.Down = (loView Is moJointsForm)
        Ready = True

        'set the title
        lblTitle.Text = Strings.Editor & " - " & EditorViewType.ToString(leView)
    End Sub
#End Region

    Public Overrides Sub ClearData()
        ' After this, moEditorData is Nothing, so UpdateData must run before Show or any file or
        ' view change.
        RemoveHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        moEditorData = Nothing
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.ClearData()
        Next
    End Sub

    Public Overrides Sub UpdateData()
        moEditorData = Workspace.Project.Editor
        ' ClearData removes this handler again; removing it first keeps one subscription when
        ' UpdateData runs twice without ClearData in between.
        RemoveHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        AddHandler Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles

        ' The list is cleared and refilled while Ready is False because the dropdown's selection
        ' changes while that happens.
        Ready = False

        'update the file dropdown
        ddFile.Properties.Items.Clear()
        ' The first entry has an empty key, which CurrentFile and EnableControls read as no file.
        ddFile.AddItem(Strings.NoSelection, String.Empty)
        For Each oFile As DataFile In Workspace.Project.Files
            ddFile.AddItem(oFile.Name, oFile.Key.GetValue)
        Next
        ' The dropdown is set to the key saved in the editor data, which may be the empty key of
        ' the first entry.
        ddFile.SetCurrentItem(moEditorData.FileKey.GetValue)

        'update all the other controls
        ChangeFile()

        Ready = True

        ' When hidden, the view is set up later by Show instead.
        If MyBase.Visible Then
            SetView()
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' An empty key redraws every view with no file and empties the map's navigation items and
    ''' overlays. Otherwise MapUtils.SetDefaultLocation gets the file and the two centre settings,
    ''' the map is then set from those settings, and then the views are redrawn.
    ''' </summary>
    Private Sub ChangeFile()
        ' In the empty-key case these navigation items are cleared again a few lines below.
        If moResults.HasMap Then AddNavigationItem()
        If moEditorData.FileKey.Length = 0 Then
            'there is no selected file so clear the form
            UpdateDataHelper()
            If moResults.HasMap Then
                'clear the map as well
                moResults.Map.NavigationItems.Clear()
                moResults.Map.ClearOverlays()
            End If
        Else
            MapUtils.SetDefaultLocation(CurrentFile, moEditorData.CenterLatitude, moEditorData.CenterLongitude)
            If moResults.HasMap Then
                moResults.Map.SetView(moEditorData.MapZoomLevel.GetValue, moEditorData.CenterLatitude.GetValue, moEditorData.CenterLongitude.GetValue)
            End If
            UpdateDataHelper()
        End If
    End Sub

    ''' <summary>
    ''' Clearing first leaves only one navigation item, for the current file.
    ''' </summary>
    Private Sub AddNavigationItem()
        moResults.Map.NavigationItems.Clear()
        ' There is one item, built from the file's TotalSection, and none when no file is
        ' selected.
        If CurrentFile IsNot Nothing Then MapUtils.AddNavigationItem(moResults.Map, CurrentFile, CurrentFile.Sections.TotalSection)
    End Sub

    Public Overrides Sub UpdateLanguage()
        btnNavigation.Text = Strings.Navigate
        ' The title shows only "Editor" here; the view name returns on the next SetView.
        lblTitle.Text = Strings.Editor
        lblFile.Text = Strings.File

        moResults.UpdateStrings()
        moEventsForm.UpdateLanguage()
        moSectionsForm.UpdateLanguage()
        moFilterForm.UpdateLanguage()
        moInformationForm.UpdateLanguage()
        moJointsForm.UpdateLanguage()

        mnuNavFiltering.Caption = Strings.EditorFiltering
        mnuNavInfo.Caption = Strings.EditorInfo
        mnuNavSections.Caption = Strings.EditorSections
        mnuNavEvents.Caption = Strings.Events
        mnuNavJoints.Caption = Strings.Joints

        ' The dropdown's accessible name follows the translated File label.
        ddFile.AccessibilityObject.Name = lblFile.Text
    End Sub

    ''' <summary>
    ''' A new EditorProfileChart draws the current file, or Nothing when none is chosen, onto the
    ''' results switcher's chart. The default axis ranges are recomputed for that drawing, and then
    ''' every view in the panel updates its own data.
    ''' </summary>
    Private Sub UpdateDataHelper()
        'draw the chart
        Dim loChart As New EditorProfileChart
        loChart.Draw(Me.CurrentFile, moResults.Chart.Chart, False)
        moResults.Chart.UpdateDefaultAxisRanges(True)

        'update each form
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.UpdateData()
        Next

    End Sub

End Class
End Namespace

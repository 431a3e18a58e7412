Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Profiles



Namespace Global.ZaldaTix.WinForms
''' <summary>
''' The editor screen keeps a file dropdown, five sub-views and a shared chart and map in step with
''' the project's editor data.
''' </summary>
Public NotInheritable Class ucEditor

    Private ReadOnly moSectionsForm As ucEditorSections
    Private moEventsForm As New ucEditorEvents
    Private moFilterForm As New ucEditorFilter
    Private goEditorGroup As New Ribbon.RibbonPageGroup(Strings.Editor)
    Private moResults As New ucResultsSwitcher
    Private moEditorData As Common.Editor

    Public Sub New(ByVal aPpfWriterHelper As LORDATIX.Profiles.IO.WriterHelpers, ByVal aProjectExporter As ProjectExporter, ByVal aWorkspace As Workspace)
        InitializeComponent()
        moSectionsForm = New ucEditorSections(aPpfWriterHelper, aProjectExporter)
        AddHandler aWorkspace.ProjectLoaded, AddressOf Application_ProjectLoaded
        moResults.Initialize(True, True, False)
        moResults.Chart.Chart.ChartArea.AxisY2.OnTop = False
    End Sub

    Private ReadOnly Property CurrentFile() As DataFile
        Get
            Dim oFile As DataFile = Nothing
            ' An empty FileKey means no file is chosen, as with the no-selection entry. In that
            ' case this returns Nothing and callers must handle it.
            If moEditorData.FileKey.Length <> 0 Then
                oFile = Workspace.Project.Files(moEditorData.FileKey.GetValue)
            End If
            Return oFile
        End Get
    End Property

    Private Sub Application_ProjectLoaded()
        ' Each handler is removed before it is added, so a repeated ProjectLoaded does not
        ' subscribe twice and run each handler twice. RemoveHandler does nothing if the handler
        ' was not attached.
        RemoveHandler _
            Workspace.Project.FileAdded, AddressOf Project_FileAdded
        RemoveHandler _
            Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        RemoveHandler _
            Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        RemoveHandler _
            Workspace.Project.Files.NameChanged, AddressOf Files_NameChanged
        AddHandler _
            Workspace.Project.FileAdded, AddressOf Project_FileAdded
        AddHandler _
            Workspace.Project.Files.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler _
            Workspace.Project.Files.FileRemoved, AddressOf Files_FileRemoved
        AddHandler _
            Workspace.Project.Files.NameChanged, AddressOf Files_NameChanged
    End Sub

    Private Sub AddFileFromEvent(ByVal File As DataFile)
        ' The dropdown is Sorted, so a new file lands in name order. The item value is the file
        ' key that the remove and rename handlers match on.
        ddFile.AddItem(File.Name, File.Key.GetValue)
    End Sub

    Private Sub Project_FileAdded(ByVal file As DataFile)
        ' FileAdded may be raised off the UI thread, and the dropdown may only be touched on it.
        ' Invoke waits for the add to finish, and the Return stops a second add on the calling
        ' thread.
        If InvokeRequired Then
            Invoke(New System.Action(Of DataFile) _
                                    (AddressOf AddFileFromEvent),
                   file)
            Return
        End If
        AddFileFromEvent(file)
    End Sub

    Private Sub Project_DoneAddingFiles()
        UpdateData()
    End Sub

    Private Sub Files_FileDataChanged(ByVal key As String)
        ' A file whose key does not match the current one causes no redraw.
        If Not (Me.CurrentFile Is Nothing) Then
            If Me.CurrentFile.Key.GetValue = key Then
                UpdateDataHelper()
            End If
        End If
    End Sub

    Private Sub Files_FileRemoved(ByVal key As String, ByVal name As String)
        Dim item As LORDATIX.UI.Win.ListItem(Of String)

        ' Exit Sub right after Remove is required, because changing the item collection while this
        ' For Each is still walking it would break the loop. UpdateData then rebuilds the whole
        ' list and reloads the selection from the project.
        For Each item In ddFile.Properties.Items
            If item.Value = key Then
                'this is the one so remove it and quit
                ddFile.Properties.Items.Remove(item)
                Me.UpdateData()
                Exit Sub
            End If
        Next
    End Sub

    Private Sub Files_NameChanged(ByVal key As String)
        Dim item1 As LORDATIX.UI.Win.ListItem(Of String)
        For Each item1 In ddFile.Properties.Items
            If item1.Value = key Then
                'this is the one we need to update
                item1.Text = Workspace.Project.Files(key).Name
                Exit For
            End If
        Next
    End Sub

#Region "Control Event Handlers"
    Private Sub ddFile_SelectedIndexChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles ddFile.SelectedIndexChanged
        If Ready = False Then
            Exit Sub
        End If
        ' Pending window messages are processed here, so other queued events can run before the
        ' new selection is applied.
        System.Windows.Forms.Application.DoEvents()
        ' FileKey must be set before ChangeFile, because CurrentFile and the map steps read it.
        moEditorData.FileKey.SetValue(ddFile.SelectedStringItem.Value)
        ChangeFile()
        EnableControls()
    End Sub

    Private Sub mnuNavBasic_ItemClick(ByVal sender As Object, _
                                      ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
                                      Handles mnuNavBasic.ItemClick
        If Ready = False Then
            Exit Sub
        End If
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(ZaldaTix.Common.EditorViewType.eEditorView.Basic)
        SetView()
    End Sub

    Private Sub mnuNavEvents_ItemClick(sender As Object,
                                      e As DevExpress.XtraBars.ItemClickEventArgs) _
                                      Handles mnuNavEvents.ItemClick
        If Not Ready() Then Exit Sub
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(ZaldaTix.Common.EditorViewType.eEditorView.Events)
        SetView()
    End Sub

    Private Sub mnuNavFiltering_ItemClick(ByVal sender As System.Object, _
                                          ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
                                          Handles mnuNavFiltering.ItemClick
        If Ready = False Then
            Exit Sub
        End If
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(ZaldaTix.Common.EditorViewType.eEditorView.Filtering)

        SetView()
    End Sub


    Private Sub mnuNavInfo_ItemClick(ByVal sender As Object, _
                                     ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
                                     Handles mnuNavInfo.ItemClick
        If Ready = False Then
            Exit Sub
        End If
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(ZaldaTix.Common.EditorViewType.eEditorView.Information)
        SetView()
    End Sub

    Private Sub mnuNavSections_ItemClick(ByVal sender As Object, _
                                         ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
                                         Handles mnuNavSections.ItemClick
        If Ready = False Then
            Exit Sub
        End If
        System.Windows.Forms.Application.DoEvents()
        moEditorData.SelectedView.SetValue(ZaldaTix.Common.EditorViewType.eEditorView.Sections)
        SetView()
    End Sub
#End Region

    Private Sub Map_ZoomChanged(ByVal Zoom As Integer)
        ' Map events can still arrive after ClearData has set moEditorData to Nothing.
        If moEditorData Is Nothing Then
            Exit Sub
        End If
        ' The zoom is only written when it differs, so repeated zoom events with the same level
        ' change nothing.
        If moEditorData.MapZoomLevel.GetValue <> Zoom Then
            moEditorData.MapZoomLevel.SetValue(Zoom)
        End If
    End Sub

    Private Sub Map_MapCenterChanged(ByVal CenterLong As Double, ByVal CenterLat As Double)
        If moEditorData Is Nothing Then
            Exit Sub
        End If
        moEditorData.CenterLatitude.SetValue(CenterLat)
        moEditorData.CenterLongitude.SetValue(CenterLong)
    End Sub

    Private Sub EnableControls()
        ' With no file chosen, the navigation button and every sub-form are disabled.
        Dim hasFile As Boolean = moEditorData.FileKey.Length <> 0

        btnNavigation.Enabled = hasFile
        moEventsForm.Enabled = hasFile
        moSectionsForm.Enabled = hasFile
        moFilterForm.Enabled = hasFile
    End Sub

#Region "Show/Hide"

    Public Overrides Sub Hide()
        goEditorGroup.Visible = False
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.Hide()
        Next
        ' Show adds these map handlers every time, so Hide must remove them. Without this pairing
        ' each Hide/Show cycle would add another copy.
        If moResults.HasMap Then
            RemoveHandler moResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
            RemoveHandler moResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
            moResults.DetachMap()
        End If
        MyBase.Visible = False
        MyBase.Enabled = False
    End Sub

    Public Overrides Sub Show(ByVal ribbon As RibbonControl)
        MyBase.Enabled = True

        'set the project enabled to false in case the user is viewing and then clicks on the editor ribbon and then back to the project
        ribbon.Items.Item("lblProject").Enabled = False
        ribbon.Items.Item("lblAspects").Enabled = False
        ribbon.Items.Item("lblComments").Enabled = False
        ribbon.Items.Item("lblResources").Enabled = False
        ribbon.Items.Item("lblSummary").Enabled = False
        ribbon.Items.Item("lblUpdateLogs").Enabled = False

        moResults.Initialize(True, True, False)
        AddHandler moResults.Map.ZoomChanged, AddressOf Map_ZoomChanged
        AddHandler moResults.Map.MapCenterChanged, AddressOf Map_MapCenterChanged
        ' This restores the zoom and center saved in the editor data from the last time the map
        ' moved.
        moResults.Map.SetView(moEditorData.MapZoomLevel.GetValue, moEditorData.CenterLatitude.GetValue, moEditorData.CenterLongitude.GetValue)
        ' Clearing first leaves only one navigation item for the current file.
        moResults.Map.NavigationItems.Clear()
        MapUtils.AddNavigationItem(moResults.Map, CurrentFile, CurrentFile?.DefaultSectionKey.GetValue)
        SetView()

        MyBase.Visible = True
    End Sub

    Public Overrides Sub Initialize(ByVal ribbon As RibbonControl)

        'Add the frames

        moEventsForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Controls.Add(moEventsForm)
        moEventsForm.Visible = False

        moSectionsForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Controls.Add(moSectionsForm)
        moSectionsForm.Visible = False


        moFilterForm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Controls.Add(moFilterForm)
        moFilterForm.Visible = False

        ' The group is added to the first ribbon page hidden, and Hide keeps it hidden.
        goEditorGroup.AllowMinimize = False
        goEditorGroup.Name = "editor"
        goEditorGroup.ShowCaptionButton = False
        goEditorGroup.Visible = False
        ribbon.Pages(0).Groups.Add(goEditorGroup)

        moEventsForm.Initialize(ribbon)
        moSectionsForm.Initialize(ribbon)
    End Sub

    ''' <summary>
    ''' The other four views are hidden before one is shown. Information and Filtering show no map,
    ''' so only Basic, Events and Sections attach moResults.
    ''' </summary>
    Private Sub SetView()
        ' show the selected view 
        Select Case moEditorData.SelectedView.GetValue
            Case EditorViewType.eEditorView.Basic
                moEventsForm.Hide()
                moSectionsForm.Hide()
                moFilterForm.Hide()
            Case EditorViewType.eEditorView.Events
                moSectionsForm.Hide()
                moFilterForm.Hide()
                moEventsForm.ResultsSwitcher = moResults
                moEventsForm.Show(goEditorGroup.Ribbon)
            Case EditorViewType.eEditorView.Sections
                moEventsForm.Hide()
                moFilterForm.Hide()
                moSectionsForm.ResultsSwitcher = moResults
                moSectionsForm.Show(goEditorGroup.Ribbon)
            Case EditorViewType.eEditorView.Information
                moEventsForm.Hide()
                moSectionsForm.Hide()
                moFilterForm.Hide()
            Case EditorViewType.eEditorView.Filtering
                moEventsForm.Hide()
                moSectionsForm.Hide()
                moFilterForm.Show(goEditorGroup.Ribbon)
        End Select

        'set the title
        lblTitle.Text = Strings.Editor & " - " & moEditorData.SelectedView.ToString
    End Sub
#End Region

    ''' <summary>
    ''' With moEditorData set to Nothing, the map handlers exit early until UpdateData assigns it
    ''' again.
    ''' </summary>
    Public Overrides Sub ClearData()
        RemoveHandler _
            Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles
        moEditorData = Nothing
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.ClearData()
        Next
    End Sub

    Public Overrides Sub UpdateData()
        ' The view, file, zoom and center state live in the project's editor data, so they survive
        ' switching screens.
        moEditorData = Workspace.Project.Editor
        ' ClearData removes this handler again. Calling UpdateData twice without ClearData in
        ' between attaches it twice.
        AddHandler _
            Workspace.Project.DoneAddingFiles, AddressOf Project_DoneAddingFiles

        ' The list is cleared and refilled inside this False/True bracket because the dropdown's
        ' selection changes while that happens.
        Ready = False

        'update the file dropdown
        ddFile.Properties.Items.Clear()
        ' This entry's empty value is what makes FileKey.Length zero when the user picks no
        ' selection.
        ddFile.AddItem(Strings.NoSelection, String.Empty)
        Dim oFile As DataFile
        For Each oFile In Workspace.Project.Files
            ddFile.AddItem(oFile.Name, oFile.Key.GetValue)
        Next
        ddFile.SetCurrentItem(moEditorData.FileKey.GetValue)


        'update all the other controls
        ChangeFile()

        Ready = True

        ' When hidden, the results and view are set up later by Show instead.
        If MyBase.Visible Then
            moResults.Initialize(True, True, False)
            SetView()
        End If
        EnableControls()
    End Sub

    Private Sub ChangeFile()
        ' Map can be Nothing here, so every map step in this method is checked first.
        If moResults.Map IsNot Nothing Then
            moResults.Map.NavigationItems.Clear()
            MapUtils.AddNavigationItem(moResults.Map, CurrentFile, CurrentFile?.DefaultSectionKey.GetValue)
        End If
        If moEditorData.FileKey.Length = 0 Then
            'there is no selected file so clear the form
            UpdateDataHelper()
            If moResults.Map IsNot Nothing Then
                'clear the map as well
                moResults.Map.NavigationItems.Clear()
                moResults.Map.ClearOverlays()
            End If
        Else
            ' This runs before SetView, which reads the center values passed in here.
            MapUtils.SetDefaultLocation(CurrentFile, moEditorData.CenterLatitude, moEditorData.CenterLongitude)
            If moResults.HasMap Then
                moResults.Map.SetView(moEditorData.MapZoomLevel.GetValue, moEditorData.CenterLatitude.GetValue, moEditorData.CenterLongitude.GetValue)
            End If
            UpdateDataHelper()
            Ready = False
            'data has already automatically been loaded
            Select Case moEditorData.SelectedView.GetValue
                Case EditorViewType.eEditorView.Basic
                    mnuNavBasic.PerformClick()
                Case EditorViewType.eEditorView.Sections
                    mnuNavSections.PerformClick()
                Case EditorViewType.eEditorView.Information
                    mnuNavInfo.PerformClick()
                Case EditorViewType.eEditorView.Filtering
                    mnuNavFiltering.PerformClick()
                Case EditorViewType.eEditorView.Events
                    mnuNavEvents.PerformClick()
            End Select
            Ready = True
        End If
    End Sub

    Public Overrides Sub UpdateLanguage()
        btnNavigation.Text = Strings.Navigate
        lblTitle.Text = Strings.Editor
        lblFile.Text = Strings.File

        moResults.UpdateStrings()
        moEventsForm.UpdateLanguage()
        moSectionsForm.UpdateLanguage()
        moFilterForm.UpdateLanguage()

        mnuNavBasic.Caption = Strings.EditorBasic
        mnuNavFiltering.Caption = Strings.EditorFiltering
        mnuNavInfo.Caption = Strings.EditorInfo
        mnuNavSections.Caption = Strings.EditorSections
        mnuNavEvents.Caption = Strings.Events

        ' This must come after lblFile.Text is set so the accessible name uses the new language.
        ddFile.AccessibilityObject.Name = lblFile.Text
    End Sub

    Private Sub UpdateDataHelper()
        'update each form
        For Each lctl As IContentControl In pnlContent.Controls
            lctl.UpdateData()
        Next

    End Sub

End Class
End Namespace

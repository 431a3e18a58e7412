' A user control that shows one project file as a thumbnail drop-down with one checkbox per
' profile, and reports the user's profile toggles and section choice to its host through two
' events. The constructor builds the checkboxes, builds the section menu through UpdateSections
' and subscribes to the project's section events, so the menu and thumbnail are rebuilt whenever
' sections change. The shared flag mSuspendEvents is set False while UpdateSections or
' UpdateSelections changes controls, so the handlers raise nothing for those changes. Clear
' detaches the project-wide handlers and should run before the control is discarded.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucViewerProfile

    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' When True, the checkbox and section-menu handlers act and raise events. It is False during
    ''' construction and during UpdateSections and UpdateSelections, so changes made in code are not
    ''' reported as user actions.
    ''' </summary>
    Private mSuspendEvents As Boolean
    ''' <summary>
    ''' Key of the file this control shows. Every lookup in the project's file collection uses it.
    ''' </summary>
    Private mFileKey As String = String.Empty
    ''' <summary>
    ''' Section currently chosen. It stays empty until UpdateSections resolves it, and it is emptied
    ''' when the "use default" item is clicked.
    ''' </summary>
    Private mSelectedSectionKey As String = String.Empty

    Friend Event ProfileCheckedChanged(ByVal fileKey As String, ByVal profileKey As String, ByVal profileChecked As Boolean)
    Friend Event FileSectionChanged(ByVal fileKey As String, ByVal sectionKey As String)

    Sub New(ByVal file As LORDATIX.Profiles.File, ByVal profiles As ZaldaTix.Common.SelectedProfileCollection)

        InitializeComponent()

        ' Turns off transparency for the drop-down button's image, so the file thumbnail is drawn
        ' with all of its pixels.
        TryCast(Me.ddFile.GetViewInfo, DevExpress.XtraEditors.ViewInfo.BaseButtonViewInfo).ButtonInfo.Button.EnableImageTransparency = False

        Me.BarManager1.ForceInitialize()

        Me.ddFile.Size = New System.Drawing.Size(58, 58)

        UpdateLanguage()

        Me.mFileKey = file.Key.GetValue
        Me.lblFile.Text = file.Name
        Me.ddFile.Image = file.Thumbnail

        ' Each checkbox holds the profile key in both Name and Tag. Name lets mnuProfileRename
        ' find the checkbox through Controls.Item(key), and Tag is what the events and the popup
        ' menu pass on.
        For Each profile As LORDATIX.Profiles.Profile In file.Profiles.Values
            Dim chk As New DevExpress.XtraEditors.CheckEdit
            chk.Name = profile.Key
            chk.Text = profile.Name.GetValue
            chk.Tag = profile.Key
            chk.Dock = DockStyle.Top
            Me.mnuProfile.Manager.SetPopupContextMenu(chk, Me.mnuProfile)
            ' Checked is set before the handler is attached, so the initial state raises no event.
            If profiles.Contains(file.Key.GetValue, profile.Key) Then chk.Checked = True
            AddHandler chk.CheckedChanged, AddressOf CheckEdit_CheckedChanged
            Me.pnlProfiles.Controls.Add(chk)
            ' With Dock Top, the control at index 0 is docked last. For profiles A, B and C the
            ' final indices are C=0, B=1 and A=2, so A sits at the top and the enumeration order
            ' is kept from top to bottom.
            Me.pnlProfiles.Controls.SetChildIndex(chk, 0)
        Next

        UpdateSections()

        ' Fits the control's height to the bottom of the profile table, plus the bottom padding
        ' and 2 pixels.
        Me.Height = Me.Padding.Bottom + Me.tblProfiles.Top + Me.tblProfiles.Height + 2

        AddHandler ZaldaTix.Common.Application.Project.Files.SectionAdded, AddressOf Files_SectionAdded
        AddHandler ZaldaTix.Common.Application.Project.Files.SectionRemoved, AddressOf Files_SectionRemoved
        AddHandler ZaldaTix.Common.Application.Project.Files.SectionNameChanged, AddressOf Files_SectionChanged
        AddHandler ZaldaTix.Common.Application.Project.Files.SectionDataChanged, AddressOf Files_SectionChanged

        ' From here on, user toggles and menu clicks are reported.
        Me.mSuspendEvents = True

    End Sub

    Private Sub Files_SectionAdded(ByVal fileKey As String, ByVal sectionKey As String)

        UpdateSections()

    End Sub

    ''' <summary>
    ''' The fileKey argument is not compared with mFileKey, so a section event from any file
    ''' rebuilds this menu. The thumbnail is reloaded only when the key matches this file's total
    ''' section.
    ''' </summary>
    Private Sub Files_SectionChanged(ByVal fileKey As String, ByVal sectionKey As String)

        If ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Sections.TotalSectionKey = sectionKey Then
            Me.ddFile.Image = ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Thumbnail
        End If

        UpdateSections()

    End Sub

    Private Sub Files_SectionRemoved(ByVal fileKey As String, ByVal sectionKey As String, ByVal sectionType As LORDATIX.Profiles.eSectionType)

        UpdateSections()

    End Sub

    ''' <summary>
    ''' One popup menu serves every checkbox, so the Tag of the control it opens on (a profile key)
    ''' is copied to mnuProfileRename.Tag for the rename handler to read.
    ''' </summary>
    Private Sub BarManager1_QueryShowPopupMenu(ByVal sender As Object, ByVal e As DevExpress.XtraBars.QueryShowPopupMenuEventArgs) Handles BarManager1.QueryShowPopupMenu

        Me.mnuProfileRename.Tag = e.Control.Tag

    End Sub

    Private Sub CheckEdit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.mSuspendEvents Then

            Dim chk As DevExpress.XtraEditors.CheckEdit = CType(sender, DevExpress.XtraEditors.CheckEdit)
            Utils.AddTrace("ucViewerProfile", "ViewerToggleProfile", Me.lblFile.Text & "," & chk.Text & "," & chk.Checked.ToString)

            RaiseEvent ProfileCheckedChanged(Me.mFileKey, CType(chk.Tag, String), chk.Checked)

        End If

    End Sub

    ''' <summary>
    ''' The "use default" item has an empty Tag, and every section item carries its section key.
    ''' Clicking a section item raises FileSectionChanged with that key. Turning "use default" on
    ''' stores the per-file flag, disables the section items, presses the default section, closes
    ''' the menu and raises the event with the default key. Turning it off only re-enables the
    ''' items: no event is raised, and SectionKey stays empty.
    ''' </summary>
    Private Sub FileSection_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)

        If Me.mSuspendEvents Then

            Me.SectionKey = CType(e.Item.Tag, String)

            If Me.SectionKey.Length = 0 Then

                Dim useDefaultSection = CType(e.Item, DevExpress.XtraBars.BarButtonItem).Down

                ZaldaTix.Common.Application.Project.Viewer.UseDefaultSection(Me.mFileKey) = useDefaultSection

                For Each item As DevExpress.XtraBars.BarButtonItemLink In Me.mnuFileSections.ItemLinks

                    If CType(item.Item.Tag, String).Length > 0 Then

                        item.Item.Enabled = Not useDefaultSection

                        If useDefaultSection Then
                            ' The section items share GroupIndex 1, so pressing the default
                            ' section's item releases the others.
                            CType(item.Item, DevExpress.XtraBars.BarButtonItem).Down = CType(item.Item.Tag, String) = ZaldaTix.Common.Application.Project.Files(Me.mFileKey).DefaultSectionKey.GetValue
                        End If

                    End If

                Next

                If useDefaultSection Then

                    ' The "use default" item has CloseSubMenuOnClick False, so without this call
                    ' the menu would stay open after a section is chosen automatically.
                    Me.BarManager1.CloseMenus()
                    Me.SectionKey = ZaldaTix.Common.Application.Project.Files(Me.mFileKey).DefaultSectionKey.GetValue

                    RaiseEvent FileSectionChanged(Me.mFileKey, Me.SectionKey)

                End If

            Else

                RaiseEvent FileSectionChanged(Me.mFileKey, Me.SectionKey)


            End If

        End If

    End Sub

    ''' <summary>
    ''' Clear detaches this control's project handlers before the file is removed, so this control
    ''' does not react to the removal's section events. The project is then saved.
    ''' </summary>
    Private Sub mnuFileRemove_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuFileRemove.ItemClick

        Application.DoEvents()

        Utils.AddTrace("ucViewerProfile", "ViewerRemoveFile", Me.lblFile.Text)

        Me.Clear()

        ZaldaTix.Common.Application.Project.Files.Remove(Me.mFileKey)

        ZaldaTix.Common.Application.SaveProject()

    End Sub

    ''' <summary>
    ''' The typed name is trimmed. An empty or unchanged name does nothing. A name containing
    ''' invalid file-name characters, or one that Files.Contains reports, shows a warning and leaves
    ''' the file unchanged.
    ''' </summary>
    Private Sub mnuFileRename_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuFileRename.ItemClick

        Application.DoEvents()

        Utils.AddTrace("ucViewerProfile", "ViewerRenameFile", Me.lblFile.Text)

        Dim newName As String = InputBox(My.Resources.Strings.NewName, My.Resources.Strings.RenameFile, Me.lblFile.Text).Trim

        Dim invalidChars() As Char = IO.Path.GetInvalidFileNameChars

        If newName.Length > 0 AndAlso newName <> Me.lblFile.Text Then

            If newName.IndexOfAny(invalidChars) = -1 Then

                If ZaldaTix.Common.Application.Project.Files.Contains(newName) Then

                    LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.ErrorFilenameAlreadyExists, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub

                Else

                    ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Name = newName

                    Me.lblFile.Text = newName

                End If

            Else

                LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.ErrorInvalidCharacters, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

        End If

    End Sub

    ''' <summary>
    ''' The checkbox is found by its Name, which equals the profile key stored by
    ''' BarManager1_QueryShowPopupMenu. Both the checkbox text and the profile's Name value get the
    ''' new name. Unlike the file rename, no character check is made.
    ''' </summary>
    Private Sub mnuProfileRename_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuProfileRename.ItemClick

        Application.DoEvents()

        Utils.AddTrace("ucViewerProfile", "ViewerRenameProfile")

        Dim chk As DevExpress.XtraEditors.CheckEdit = CType(Me.pnlProfiles.Controls.Item(CType(Me.mnuProfileRename.Tag, String)), DevExpress.XtraEditors.CheckEdit)

        Dim currentName As String = ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Profiles.Item(CStr(Me.mnuProfileRename.Tag)).Name.GetValue

        Dim newName As String = InputBox(My.Resources.Strings.NewName, My.Resources.Strings.RenameProfile, currentName).Trim

        If newName.Length > 0 AndAlso newName <> currentName Then

            chk.Text = newName

            ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Profiles.Item(CStr(Me.mnuProfileRename.Tag)).Name.SetValue(newName)

        End If

    End Sub

    Private Property SectionKey() As String
        Get
            Return Me.mSelectedSectionKey
        End Get
        Set(ByVal value As String)
            Me.mSelectedSectionKey = value
        End Set
    End Property

    ''' <summary>
    ''' The loop casts every control in pnlProfiles to CheckEdit.
    ''' </summary>
    Friend Sub Clear()

        RemoveHandler ZaldaTix.Common.Application.Project.Files.SectionAdded, AddressOf Files_SectionAdded
        RemoveHandler ZaldaTix.Common.Application.Project.Files.SectionRemoved, AddressOf Files_SectionRemoved
        RemoveHandler ZaldaTix.Common.Application.Project.Files.SectionNameChanged, AddressOf Files_SectionChanged
        RemoveHandler ZaldaTix.Common.Application.Project.Files.SectionDataChanged, AddressOf Files_SectionChanged

        For Each cb As DevExpress.XtraEditors.CheckEdit In Me.pnlProfiles.Controls
            RemoveHandler cb.CheckedChanged, AddressOf CheckEdit_CheckedChanged
        Next

    End Sub

    ''' <summary>
    ''' The section menu is rebuilt with the event gate closed. Old items are collected first
    ''' because ClearLinks drops the links. They are then removed from the manager and disposed, so
    ''' repeated rebuilds do not pile up items.
    ''' </summary>
    Private Sub UpdateSections()

        Me.mSuspendEvents = False

        Dim oldItems As New System.Collections.Generic.List(Of DevExpress.XtraBars.BarItem)

        For Each item As DevExpress.XtraBars.BarButtonItemLink In Me.mnuFileSections.ItemLinks
            RemoveHandler item.Item.ItemClick, AddressOf FileSection_ItemClick
            oldItems.Add(item.Item)
        Next

        Me.mnuFileSections.ClearLinks()

        For Each oldItem As DevExpress.XtraBars.BarItem In oldItems
            Me.mnuFileSections.Manager.Items.Remove(oldItem)
            oldItem.Dispose()
        Next

        ' The first selected profile for this file supplies the section. If none matches, the
        ' previous SectionKey is kept, and the file's default is used only when that value is
        ' empty.
        For Each p As ZaldaTix.Common.SelectedProfile In ZaldaTix.Common.Application.Project.Viewer.SelectedProfiles
            If p.FileKey.GetValue = Me.mFileKey Then
                Me.SectionKey = p.SectionKey.GetValue
                Exit For
            End If
        Next

        If Me.SectionKey.Length = 0 Then Me.SectionKey = ZaldaTix.Common.Application.Project.Files(Me.mFileKey).DefaultSectionKey.GetValue

        Dim useDefaultSection As Boolean = ZaldaTix.Common.Application.Project.Viewer.UseDefaultSection(Me.mFileKey)

        Dim barItem As New DevExpress.XtraBars.BarButtonItem(Me.mnuFileSections.Manager, My.Resources.Strings.UseDefault)
        barItem.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        barItem.CloseSubMenuOnClick = False
        barItem.Tag = String.Empty
        barItem.Down = useDefaultSection
        Me.mnuFileSections.AddItem(barItem)
        AddHandler barItem.ItemClick, AddressOf FileSection_ItemClick

        For Each sec As LORDATIX.Profiles.Section In ZaldaTix.Common.Application.Project.Files(Me.mFileKey).Sections

            barItem = New DevExpress.XtraBars.BarButtonItem(Me.mnuFileSections.Manager, sec.Name)
            barItem.Enabled = Not useDefaultSection
            barItem.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
            barItem.GroupIndex = 1
            barItem.Tag = sec.Key
            barItem.Down = sec.Key = Me.SectionKey
            Me.mnuFileSections.AddItem(barItem)

            ' With one section added, the count is 2 (the "use default" item plus that section),
            ' so a separator is drawn before the first section only.
            If Me.mnuFileSections.ItemLinks.Count = 2 Then
                barItem.Links.Item(0).BeginGroup = True
            End If

            AddHandler barItem.ItemClick, AddressOf FileSection_ItemClick
        Next

        Me.mSuspendEvents = True

    End Sub

    ''' <summary>
    ''' Sets each checkbox to match the given collection with the event gate closed. A checkbox
    ''' whose profile no longer exists in the file is unchecked, and Checked is written only when it
    ''' differs.
    ''' </summary>
    Friend Sub UpdateSelections(ByVal profiles As ZaldaTix.Common.SelectedProfileCollection)

        Dim file As LORDATIX.Profiles.File = ZaldaTix.Common.Application.Project.Files(Me.mFileKey)

        Me.mSuspendEvents = False

        For l As Integer = Me.pnlProfiles.Controls.Count - 1 To 0 Step -1

            Dim chk As DevExpress.XtraEditors.CheckEdit = CType(Me.pnlProfiles.Controls.Item(l), DevExpress.XtraEditors.CheckEdit)

            Dim key As String = CType(chk.Tag, String)

            If file.Profiles.Contains(key) Then

                If profiles.Contains(file.Key.GetValue, CStr(chk.Tag)) Then
                    If Not chk.Checked Then chk.Checked = True
                Else
                    If chk.Checked Then chk.Checked = False
                End If

            Else
                If chk.Checked Then chk.Checked = False
            End If

        Next

        Me.mSuspendEvents = True

    End Sub

    ''' <summary>
    ''' Captions come from the string resources, and the constructor calls this method before the
    ''' menus are shown.
    ''' </summary>
    Friend Sub UpdateLanguage()

        Me.mnuFileExport.Caption = My.Resources.Strings.ExportFile
        Me.mnuFileSections.Caption = My.Resources.Strings.Section
        Me.mnuFileRename.Caption = My.Resources.Strings.RenameFile
        Me.mnuFileRemove.Caption = My.Resources.Strings.RemoveFile
        Me.mnuProfileRename.Caption = My.Resources.Strings.RenameProfile

    End Sub

End Class
End Namespace

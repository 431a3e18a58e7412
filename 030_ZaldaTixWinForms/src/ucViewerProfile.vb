' Shows one data file as a card: a thumbnail drop-down with a file menu, the file name, one check
' box per profile, and a submenu for choosing which section is shown. Profile check box clicks are
' passed on through ProfileCheckedChanged, and the chosen section through PropertyChanged on
' SectionKey. The control listens to the file and its section collection, and rebuilds the section
' submenu whenever a relevant section or the default section key changes. The _isReady flag mutes
' the control's own click and check handlers while the constructor, UpdateSections or
' UpdateSelections change controls in code. Clear detaches every handler attached to the file
' model; the Remove menu item calls it before taking the file out of the collection.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Collections
Imports LORDATIX.Profiles
Imports LORDATIX.UI
Imports LORDATIX.UI.Win

Friend NotInheritable Class ucViewerProfile
    Inherits XtraUserControl
    Implements INotifyPropertyChanged

#Region "Public Events"
    ''' <summary>
    ''' Raised only for clicks made by the user; the arguments are this card's FileKey, the profile
    ''' key held in the check box Tag, and the new state.
    ''' </summary>
    Friend Event ProfileCheckedChanged(ByVal asFileKey As String, ByVal asProfileKey As String, ByVal abChecked As Boolean)
    ''' <summary>
    ''' Raised only by the SectionKey setter, and only when the key really changes.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Private Members"
    ''' <summary>
    ''' While False, CheckEdit_CheckedChanged and FileSection_ItemClick do nothing, so changes made
    ''' in code are not reported back as clicks.
    ''' </summary>
    Private _isReady As Boolean
    ''' <summary>
    ''' Copy of the viewer's per-file UseDefaultSection flag; it is read from the viewer in the
    ''' constructor and written back whenever it changes.
    ''' </summary>
    Private _useDefaultSection As Boolean = True
    Private ReadOnly _viewer As Viewer
    Private ReadOnly _files As DataFileCollection
    Private ReadOnly _file As DataFile
    ''' <summary>
    ''' Read once from the file in the constructor; it identifies this card in events and in the
    ''' viewer's per-file settings.
    ''' </summary>
    Public ReadOnly FileKey As String
    Private _sectionKey As String = ""
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Only the first new or removed item is examined, and sections of type Ignore never appear in
    ''' the menu, so adding or removing them skips the rebuild; other actions do nothing.
    ''' </summary>
    Private Sub Sections_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                If CType(e.NewItems(0), Section).Type.GetValue <> eSectionType.Ignore Then UpdateSections()
            Case Specialized.NotifyCollectionChangedAction.Remove
                If CType(e.OldItems(0), Section).Type.GetValue <> eSectionType.Ignore Then UpdateSections()
        End Select
    End Sub
    Private Sub Sections_PropertyChanged(sender As Section, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "StartIndex", "StopIndex", "Type"
                ' The thumbnail is refreshed only when the changed section is the file's total
                ' section.
                If _file.Sections.TotalSectionKey = sender.Key Then ddFile.Image = _file.Thumbnail
                UpdateSections()
        End Select
    End Sub
    Private Sub File_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "DefaultSectionKey" Then
            ' A new default key matters only while the card follows the default section.
            If _useDefaultSection Then UpdateSections()
        End If
    End Sub
    Private Sub BarManager1_QueryShowPopupMenu(sender As Object, e As QueryShowPopupMenuEventArgs) Handles BarManager1.QueryShowPopupMenu
        ' Copies the Tag of the control the popup opened on, which is a profile check box whose
        ' Tag is the profile key, so the rename handler knows which profile to change.
        mnuProfileRename.Tag = e.Control.Tag
    End Sub
    Private Sub CheckEdit_CheckedChanged(sender As Object, e As EventArgs)
        If _isReady Then
            Dim o As DevExpress.XtraEditors.CheckEdit = CType(sender, DevExpress.XtraEditors.CheckEdit)
            RaiseEvent ProfileCheckedChanged(FileKey, o.Tag, o.Checked)
        End If
    End Sub
    Private Sub FileSection_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        If _isReady Then
            Dim sKey As String = e.Item.Tag
            ' Only the "Use default" item has an empty Tag; every section item carries its section
            ' key.
            If sKey.Length = 0 Then
                ' File Section
                _useDefaultSection = CType(e.Item, BarButtonItem).Down
                _viewer.UseDefaultSection(FileKey) = _useDefaultSection
                Dim sDefaultSectionKey As String = _file.DefaultSectionKey.GetValue
                Dim o As DevExpress.XtraBars.BarButtonItemLink
                For Each o In mnuFileSections.ItemLinks
                    Dim sItemKey As String = o.Item.Tag
                    If sItemKey.Length <> 0 Then
                        ' Section items can be picked only when the default is not followed; when
                        ' it is, the default's item is shown pressed.
                        o.Item.Enabled = Not _useDefaultSection
                        If _useDefaultSection Then
                            o.Item.Down = (sItemKey = sDefaultSectionKey)
                        End If
                    End If
                Next
                ' Turning the default off leaves SectionKey unchanged until the user picks a
                ' section.
                If _useDefaultSection Then
                    BarManager1.CloseMenus()
                    SectionKey = sDefaultSectionKey
                End If
            Else
                ' Custom Section
                SectionKey = sKey
            End If
        End If
    End Sub
    Private Sub mnuFileRemove_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuFileRemove.ItemClick
        Clear()
        _files.Remove(FileKey)
    End Sub
    Private Sub mnuFileRename_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuFileRename.ItemClick
        Dim sNewName As String
        Using frm As New InputDialog
            ' Leading and trailing spaces are removed, so an answer that only differs from the
            ' current name by spaces counts as unchanged.
            sNewName = frm.InputBox(ParentForm, Strings.NewName, Strings.RenameFile, lblFile.Text).Trim()
        End Using
        If sNewName.Length > 0 AndAlso sNewName <> lblFile.Text Then
            Dim aInvalids As Char() = Path.GetInvalidFileNameChars()
            ' The name must be a valid file name and unique among the collection's names; either
            ' failure shows a warning and changes nothing.
            If sNewName.IndexOfAny(aInvalids) = -1 Then
                If _files.ContainsName(sNewName) Then
                    WindowsUtils.ShowMessageBox(Me, Strings.ErrorFilenameAlreadyExists, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    _file.Name = sNewName
                    lblFile.Text = sNewName
                End If
            Else
                WindowsUtils.ShowMessageBox(Me, Strings.ErrorInvalidCharacters, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub
    Private Sub mnuProfileRename_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles mnuProfileRename.ItemClick
        Dim sProfileName As String = _file.Profiles(CStr(mnuProfileRename.Tag)).Name.GetValue
        Dim sNewName As String
        Using frm As New InputDialog
            sNewName = frm.InputBox(ParentForm, Strings.NewName, Strings.RenameProfile, sProfileName).Trim()
        End Using
        If sNewName.Length > 0 AndAlso sNewName <> sProfileName Then
            ' The check box can be found by profile key because the constructor sets each box's
            ' Name to that key.
            CType(pnlProfiles.Controls(CStr(mnuProfileRename.Tag)), DevExpress.XtraEditors.CheckEdit).Text = sNewName
            _file.Profiles(CStr(mnuProfileRename.Tag)).Name.SetValue(sNewName)
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public Property SectionKey As String
        Get
            Return _sectionKey
        End Get
        Private Set(value As String)
            ' The comparison ignores case, so changing "Main" to "MAIN" neither stores the new
            ' text nor raises PropertyChanged.
            If Not String.Equals(_sectionKey, value, StringComparison.OrdinalIgnoreCase) Then
                _sectionKey = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(SectionKey)))
            End If
        End Set
    End Property
#End Region

#Region "Public Constructors"
    Public Sub New(aViewer As Viewer, aFiles As DataFileCollection, aFile As DataFile)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        _viewer = aViewer
        _files = aFiles
        _file = aFile
        FileKey = aFile.Key.GetValue

        ' The per-file mode is read before UpdateSections runs, because UpdateSections falls back
        ' to the default section when this flag is set.
        _useDefaultSection = _viewer.UseDefaultSection(FileKey)

        TryCast(ddFile.GetViewInfo, DevExpress.XtraEditors.ViewInfo.BaseButtonViewInfo).ButtonInfo.Button.EnableImageTransparency = False
        BarManager1.ForceInitialize()
        ddFile.Size = New Size(58, 58)
        UpdateLanguage()

        lblFile.Text = aFile.Name
        ddFile.Image = aFile.Thumbnail
        Dim oProfileCheckEdit As DevExpress.XtraEditors.CheckEdit
        For Each oProfile As Profile In aFile.Profiles
            oProfileCheckEdit = New DevExpress.XtraEditors.CheckEdit
            oProfileCheckEdit.Name = oProfile.Key
            oProfileCheckEdit.Text = oProfile.Name.GetValue
            oProfileCheckEdit.Tag = oProfile.Key
            ' Each box's Name and Tag both hold the profile key: Name is used to find it on
            ' rename, and Tag is read when it is clicked and in UpdateSelections.
            oProfileCheckEdit.Dock = DockStyle.Top

            mnuProfile.Manager.SetPopupContextMenu(oProfileCheckEdit, mnuProfile)

            ' The initial state is set before the handler is attached, so loading never raises
            ' ProfileCheckedChanged.
            If aViewer.SelectedProfiles.Contains(aFile.Key.GetValue, oProfile.Key) Then oProfileCheckEdit.Checked = True
            AddHandler oProfileCheckEdit.CheckedChanged, AddressOf CheckEdit_CheckedChanged
            pnlProfiles.Controls.Add(oProfileCheckEdit)
            ' With Dock Top, moving each new box to the front of the z-order makes it dock below
            ' the earlier ones, so the boxes are listed in profile order from the top.
            pnlProfiles.Controls.SetChildIndex(oProfileCheckEdit, 0)
        Next

        UpdateSections()

        ' Sizes the card to end just under the profile table once the boxes have been added.
        Height = Padding.Bottom + tblProfiles.Top + tblProfiles.Height + 2

        ' Handlers are attached only after the first build, and _isReady is set last, so nothing
        ' fires while the card is half built.
        AddHandler _file.Sections.CollectionChanged, AddressOf Sections_CollectionChanged
        AddHandler _file.Sections.PropertyChanged, AddressOf Sections_PropertyChanged
        AddHandler _file.PropertyChanged, AddressOf File_PropertyChanged

        _isReady = True
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Detaches only the handlers; it does not dispose the control or change its contents.
    ''' </summary>
    Friend Sub Clear()
        RemoveHandler _file.Sections.CollectionChanged, AddressOf Sections_CollectionChanged
        RemoveHandler _file.Sections.PropertyChanged, AddressOf Sections_PropertyChanged
        RemoveHandler _file.PropertyChanged, AddressOf File_PropertyChanged
        Dim o As DevExpress.XtraEditors.CheckEdit
        For Each o In pnlProfiles.Controls
            RemoveHandler o.CheckedChanged, AddressOf CheckEdit_CheckedChanged
        Next
    End Sub
#End Region

#Region "Private Methods"
    Private Sub UpdateSections()
        ' Removing and creating menu items must not reach FileSection_ItemClick as user clicks.
        _isReady = False
        Dim link As BarButtonItemLink
        Dim loOldItems As New List(Of BarItem)
        For Each link In mnuFileSections.ItemLinks
            RemoveHandler link.Item.ItemClick, AddressOf FileSection_ItemClick
            loOldItems.Add(link.Item)
        Next
        mnuFileSections.ClearLinks()
        ' The old items leave the bar manager too, or its item collection grows with every rebuild.
        For Each loOldItem As BarItem In loOldItems
            mnuFileSections.Manager.Items.Remove(loOldItem)
            loOldItem.Dispose()
        Next

        Dim sSectionKey As String = ""
        Dim oProfileSection As SelectedProfile
        ' The section key of the first selected profile that belongs to this file is used; later
        ' entries for the same file are ignored.
        For Each oProfileSection In _viewer.SelectedProfiles
            If oProfileSection.FileKey.GetValue = FileKey Then
                sSectionKey = oProfileSection.SectionKey.GetValue
                Exit For
            End If
        Next

        Dim oSection As Section = Nothing
        ' Falls back to the default section when the key is not in the file, when its section is
        ' of type Ignore, or when default mode is on and the key differs; the fallback also turns
        ' default mode on and saves that in the viewer.
        If Not _file.Sections.TryGetValue(sSectionKey, oSection) OrElse oSection.Type.GetValue = eSectionType.Ignore OrElse
           (_useDefaultSection AndAlso sSectionKey <> _file.DefaultSectionKey.GetValue) Then
            sSectionKey = _file.DefaultSectionKey.GetValue
            _useDefaultSection = True
            _viewer.UseDefaultSection(FileKey) = True
        End If
        SectionKey = sSectionKey

        ' File Section
        Dim mnuItem As New BarButtonItem(mnuFileSections.Manager, Strings.UseDefault)
        mnuItem.ButtonStyle = BarButtonStyle.Check
        mnuItem.CloseSubMenuOnClick = False
        ' The empty Tag marks this item as the "Use default" switch for FileSection_ItemClick.
        mnuItem.Tag = ""
        mnuItem.Down = _useDefaultSection
        mnuFileSections.AddItem(mnuItem)
        AddHandler mnuItem.ItemClick, AddressOf FileSection_ItemClick

        ' Others
        For Each oSectionCur As Section In _file.Sections
            If oSectionCur.Type.GetValue <> eSectionType.Ignore Then
                mnuItem = New BarButtonItem(mnuFileSections.Manager, oSectionCur.Name)
                mnuItem.Enabled = Not _useDefaultSection
                mnuItem.ButtonStyle = BarButtonStyle.Check
                mnuItem.GroupIndex = 1
                mnuItem.Tag = oSectionCur.Key
                mnuItem.Down = (oSectionCur.Key = SectionKey)
                mnuFileSections.AddItem(mnuItem)
                ' Once the list holds the "Use default" item and this first section item, a
                ' separator is drawn between them; later items do not match the count.
                If mnuFileSections.ItemLinks.Count = 2 Then mnuItem.Links(0).BeginGroup = True
                AddHandler mnuItem.ItemClick, AddressOf FileSection_ItemClick
            End If
        Next

        _isReady = True
    End Sub
    Friend Sub UpdateSelections(aoSelections As SelectedProfileCollection)
        _isReady = False
        Dim sKey As String
        Dim chkProfile As DevExpress.XtraEditors.CheckEdit
        ' Each box is set to match the selection set; a box whose profile no longer exists in the
        ' file is unchecked. Checked is written only when it differs, and _isReady is False, so
        ' nothing is raised.
        For i As Integer = pnlProfiles.Controls.Count - 1 To 0 Step -1
            chkProfile = CType(pnlProfiles.Controls(i), DevExpress.XtraEditors.CheckEdit)
            sKey = chkProfile.Tag
            If _file.Profiles.Contains(sKey) Then
                If aoSelections.Contains(_file.Key.GetValue, CStr(chkProfile.Tag)) Then
                    If Not chkProfile.Checked Then chkProfile.Checked = True
                ElseIf chkProfile.Checked Then
                    chkProfile.Checked = False
                End If
            ElseIf chkProfile.Checked Then
                chkProfile.Checked = False
            End If
        Next
        _isReady = True
    End Sub
    Friend Sub UpdateLanguage()
        ' Menu captions come from the current language strings; the constructor calls this before
        ' the menus are first shown.
        mnuFileExport.Caption = Strings.ExportFile
        mnuFileSections.Caption = Strings.Section
        mnuFileRename.Caption = Strings.RenameFile
        mnuFileRemove.Caption = Strings.RemoveFile
        mnuProfileRename.Caption = Strings.RenameProfile
    End Sub
#End Region
End Class

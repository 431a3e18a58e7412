' Main application window: a DevExpress ribbon form that hosts one content control per view (Home,
' Viewer, Editor and each analysis) inside pnlContent and switches between them by control name.
' Ribbon events flow into handlers that change the current project through Application.Project.
' They then either reload every content control directly or hand slower work (unit changes, Save
' As) to moBackgroundWorker, whose completion handler refreshes the UI and hides the status
' dialog. Many handlers share the mhLoadingView flag: code that changes ribbon state itself clears
' the flag first, so the matching change events are ignored. Window size, position and state are
' written to Application.Options as they change and restored at construction and Load.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common
Imports ZaldaTix.Common.AnalysisType
Imports ZaldaTix.Common.Options
Imports ZaldaTix.Common.WindowState
Imports ZaldaTix.WinCharts.MapUtils
Imports ZaldaTix.WinForms.Utils
Imports LORDATIX.UI.Win.Utils
Imports LORDATIX.Utility
Imports eUnit = LORDATIX.eUnit

Namespace ZaldaTix.WinForms

  Public NotInheritable Class frmMain

    ''' <summary>
    ''' Gate for ribbon handlers: while False, the DownChanged, EditValueChanged and gallery
    ''' handlers and several ItemClick handlers do nothing. It starts False and becomes True once a
    ''' startup view or a loaded project is shown. It is cleared around code that sets Down, Checked
    ''' or EditValue, so those changes are not treated as user clicks.
    ''' </summary>
    Private mhLoadingView As Boolean
    ''' <summary>
    ''' True between ResizeBegin and ResizeEnd, so SizeChanged does not save options for every
    ''' intermediate size during a drag; ResizeEnd saves once instead.
    ''' </summary>
    Private mhFormExpanding As Boolean
    ''' <summary>
    ''' Status dialog created in Load and shown while moBackgroundWorker runs; RunWorkerCompleted
    ''' hides it on the error, Save As and unit-change paths.
    ''' </summary>
    Private mhStatus As frmStatus
    ''' <summary>
    ''' Shared file loader created in Load; after AddFiles, a non-empty ImportFiles list is passed
    ''' on to frmImportFiles.
    ''' </summary>
    Private mnFileLoading As ThreadedFileOpening
    ''' <summary>
    ''' Application instance whose OptionChanged, ProjectLoaded and ProjectSaved events are handled
    ''' below; it is disposed in FormClosed.
    ''' </summary>
    Private WithEvents moApplication As ZaldaTix.Common.Application
    ''' <summary>
    ''' Set once a close was not started by the user, so later FormClosing calls return at once and
    ''' the save prompt leaves out Cancel.
    ''' </summary>
    Private mhFormClosingSkip As Boolean

    Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Setup the tooltip for the Online Resources popup control.
      AddHandler ttController.DefaultController.GetActiveObjectInfo, AddressOf ttController_GetActiveObjectInfo

      ' Connect the highlight even from the ribbon bar.
      AddHandler RibbonControl.Manager.HighlightedLinkChanged, AddressOf BarManager_HighlightedLinkChanged

      ' Kept in moApplication so its events reach this form; the instance is disposed in
      ' FormClosed.
      moApplication = New ZaldaTix.Common.Application()

      ' Application here binds to ZaldaTix.Common.Application, which is why the Windows Forms class
      ' is written out in full for DoEvents.
      Application.EventLog.AddTrace("frmMain", "Main", Screen.PrimaryScreen.Bounds.Size.ToString)

      ' A Graphics for this form is created only to read and log the screen DPI, and Using
      ' disposes it right after.
      Using g As Graphics = CreateGraphics()
        Application.EventLog.AddTrace("frmMain", "Main", "DPI: x=" & g.DpiX.ToString(CultureInfo.InvariantCulture))
        Application.EventLog.AddTrace("frmMain", "Main", "DPI: y=" & g.DpiY.ToString(CultureInfo.InvariantCulture))
      End Using

      BarAndDockingController1.AppearancesRibbon.FormCaption.Font = SystemFonts.CaptionFont

      ' Load the last saved location.
      If (Application.Options.WindowBounds.Width = 0) OrElse (Application.Options.WindowBounds.Height = 0) OrElse
         (Application.Options.WindowBounds.Left < 0) OrElse (Application.Options.WindowBounds.Top < 0) Then
        ' Saved bounds are rejected when the width or height is 0 or the left or top edge is
        ' negative. With no saved size (0 x 0) the form opens centered, and a window saved at Left
        ' = -1200 on a monitor left of the primary one also opens centered.
        StartPosition = FormStartPosition.CenterScreen
      Else
        ' StartPosition must be Manual for DesktopBounds to be used when the form is first shown.
        StartPosition = FormStartPosition.Manual
        DesktopBounds = Application.Options.WindowBounds
      End If

      ' Lets pending window messages run before CreateMap and the string and glyph setup that
      ' follows.
      System.Windows.Forms.Application.DoEvents()

      ' Force WinCharts to create the WPF Application and its resources.
      CreateMap()

      ' Set the strings.
      LoadStrings()
      ' With no project open, SetTitle leaves the caption as the version string alone.
      SetTitle()

      ' Set the HiColor icons in the ribbon.
      btnMinimize.Glyph = My.Resources.Resources.Image_trans_null

      btnViewer.LargeGlyph = My.Resources.Resources.btnViewer_32x32i
      btnEditor.LargeGlyph = My.Resources.Resources.btnEditor_32x32i
      btnAddFile.LargeGlyph = My.Resources.Resources.btnAddFile_32x32i

      btnAll.Glyph = My.Resources.Resources.btnAll_16x16i
      btnCenter.Glyph = My.Resources.Resources.btnCenter_16x16i
      btnLeft.Glyph = My.Resources.Resources.btnLeft_16x16i
      btnRight.Glyph = My.Resources.Resources.btnRight_16x16i
      btnClear.Glyph = My.Resources.Resources.btnClear_16x16i

      tbbReport.LargeGlyph = My.Resources.Resources.tbbReport_32x32i
      tbbCloseProject.LargeGlyph = My.Resources.Resources.tbbCloseProject_32x32i
      mnuOpen.LargeGlyph = My.Resources.Resources.mnuOpen_32x32i
      tbbSave.LargeGlyph = My.Resources.Resources.btnsave_32x32i
      mnuRecentProjects.LargeGlyph = My.Resources.Resources.mnuRecentProjects_32x32i
      btnAnalysisList.LargeGlyph = My.Resources.Resources.btnAnalysisList_32x32i

      tbbUnits.Glyph = My.Resources.Resources.tbbUnits_16x16i
      btnAbout.Glyph = My.Resources.Resources.btnAbout_16x16i
      btnReleaseNotes.Glyph = My.Resources.Resources.btnReleaseNotes_16x16i
      btnRoadProfile.Glyph = My.Resources.Resources.btnRoadProfile_16x16i
      btnUsersGuide.Glyph = My.Resources.Resources.btnUsersGuide_16x16i
      btnSaveLogs.Glyph = My.Resources.Resources.btnSaveLogs_16x16i

    End Sub

#Region "Form"

    ''' <summary>
    ''' Raised by the project's file list when a file is renamed; every content control reloads its
    ''' data, not only the visible one.
    ''' </summary>
    Private Sub Files_NameChanged(ByVal e As String)

      For Each oControl As IContentControl In pnlContent.Controls
        oControl.UpdateData()
      Next

    End Sub

    ''' <summary>
    ''' Does the same full reload as Files_NameChanged when a file's event marker changes; both
    ''' handlers are attached in ProjectLoadedEvent and detached in CloseProject.
    ''' </summary>
    Private Sub Files_EventMarkerChanged(ByVal e As String, a As String)

      For Each oControl As IContentControl In pnlContent.Controls
        oControl.UpdateData()
      Next

    End Sub

    ''' <summary>
    ''' Dirty can be raised off the UI thread. BeginInvoke queues SetTitle without making the
    ''' raising thread wait, so the caption gains or loses the modified marker shortly afterwards.
    ''' </summary>
    Private Sub Project_Dirty()

      If InvokeRequired Then
        BeginInvoke(New Action(AddressOf SetTitle))
      Else
        SetTitle()
      End If

    End Sub

    ''' <summary>
    ''' Runs each time the form becomes visible. It shows the welcome dialog on first start, then
    ''' opens a project or files named on the command line, or shows the Home view.
    ''' </summary>
    Private Sub frmMain_VisibleChanged(ByVal e As Object, ByVal a As EventArgs) Handles Me.VisibleChanged

      If Me.Visible Then

        ' Check for first start up and show welcome screen.
        If Application.Options.FirstStart Then
          Dim oWelcome As New frmWelcome
          oWelcome.ShowDialog()
          oWelcome.Dispose()
        End If

        ' Check for command line arguments
        If System.Environment.GetCommandLineArgs.Length > 1 Then

          ' GetCommandLineArgs includes the executable path as element 0, so Length > 1 means at
          ' least one argument. The loop still visits element 0, but only a name that
          ' IsProjectFilename accepts is opened.
          For Each filename As String In System.Environment.GetCommandLineArgs

            ' Check for the program name, which is the first item.
            If Project.IsProjectFilename(filename) Then

              ' Open the project.
              AddTrace(Name, "Starting with argument")

              ' Open the project.
              Dim oLoadProject As New ThreadedFileOpening
              ' Only the first project filename is opened; Exit Sub skips every later argument,
              ' and mhLoadingView is set just before leaving.
              oLoadProject.OpenProject(filename, Me)

              ' Allow the form to process clicks on the ribbon.
              mhLoadingView = True

              Exit Sub

            End If

          Next

          ' No project, create a new one and add the files.
          If Application.CreateProject Then

            ' With no project file among the arguments, a new project is created and the whole
            ' argument array is handed to the shared loader. mhLoadingView is not set on this
            ' path; ProjectLoadedEvent is where it becomes True after a load.
            Application.NotifyLoad()

            mnFileLoading.AddFiles(System.Environment.GetCommandLineArgs, Me)

          End If

        Else
          ' With no arguments, Home is shown with ShouldFinish False, since no view button has to
          ' be pressed for Home.
          SetView(eProjectView.Home, False)

          ' Allow the form to process clicks on the ribbon.
          mhLoadingView = True
        End If

      End If

    End Sub

    ''' <summary>
    ''' Window state is saved only when the form is not minimized, and Load never restores
    ''' Minimized, so the application does not reopen minimized.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

      If WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
        Application.Options.WindowState = CType(WindowState, eWindowState)
        Application.Options.Save()
      End If

      ' Free the controls on the form.
      pnlContent.Controls.Clear()

      ' Content controls are removed before the Application instance is disposed and the map
      ' resources are destroyed; the handlers added in the constructor are removed last.
      moApplication.Dispose()

      ' Free up WinCharts.
      DestroyMap()

      ' Disconnect the highlight even from the ribbon bar.
      RemoveHandler RibbonControl.Manager.HighlightedLinkChanged, AddressOf BarManager_HighlightedLinkChanged

      ' Disconnect events
      RemoveHandler ttController.DefaultController.GetActiveObjectInfo, AddressOf ttController_GetActiveObjectInfo

    End Sub

    ''' <summary>
    ''' Prompts to save a modified project and cancels the close if the user cancels or the save
    ''' leaves the project dirty. Otherwise it closes the project before the form goes away.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

      ' If another instance was started and closed, don't prompt again.
      If mhFormClosingSkip Then
        Exit Sub
      End If

      ' Don't prompt if closed by the operating system.
      If e.CloseReason <> CloseReason.UserClosing Then
        ' A close from shutdown or another non-user reason still gets a Save/Discard prompt but no
        ' Cancel, and any later FormClosing returns at once.
        mhFormClosingSkip = True
      End If

      ' Check for modified project.
      Dim oAnswer As DialogResult = System.Windows.Forms.DialogResult.None
      ' oAnswer stays None when there is no project or it is unmodified, so the Select below does
      ' nothing and the close goes ahead.
      If Not Application.Project Is Nothing Then
        If Application.Project.IsDirty Then
          Dim oMsg As New LORDATIX.UI.Win.MessageBoxEx
          oMsg.Text = My.Resources.Strings.CloseProject
          oMsg.IconType = System.Windows.Forms.MessageBoxIcon.Exclamation
          oMsg.Message = My.Resources.Strings.CloseProjectMessage
          oMsg.AddButton(My.Resources.Strings.Save, System.Windows.Forms.DialogResult.Yes)
          oMsg.AddButton(My.Resources.Strings.Discard, System.Windows.Forms.DialogResult.No)
          If mhFormClosingSkip = False Then
            oMsg.AddButton(My.Resources.Strings.Cancel, System.Windows.Forms.DialogResult.Cancel)
          End If

          ' Bring window to front.
          If WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            WindowState = System.Windows.Forms.FormWindowState.Normal
          Else
            ' A window that is not minimized is brought forward by activating this process and
            ' then the form. Messages are pumped between the steps so activation takes effect
            ' before the modal prompt opens.
            AppActivate(System.Diagnostics.Process.GetCurrentProcess.Id)
            System.Windows.Forms.Application.DoEvents()
            Activate()
            System.Windows.Forms.Application.DoEvents()
          End If
          System.Windows.Forms.Application.DoEvents()
          oAnswer = oMsg.ShowDialog(Me)
          oMsg.Dispose()
        End If
      End If

      Select Case oAnswer
        Case System.Windows.Forms.DialogResult.Yes
          ' The close is cancelled whenever IsDirty is still true after SaveProject returns. For
          ' example, a project with no filename goes through Save As, and an empty file name
          ' leaves it dirty.
          SaveProject()
          If Application.Project.IsDirty Then
            e.Cancel = True
          End If
        Case System.Windows.Forms.DialogResult.Cancel
          e.Cancel = True
        ' Discard: the close goes ahead without saving.
        Case System.Windows.Forms.DialogResult.No

      End Select

      ' Safely close the project.
      If e.Cancel = False AndAlso Not Application.Project Is Nothing Then

        ' Turn off the autorecovery timer.
        tmrAutoRecovery.Stop()

        ' Disconnect the events.
        RemoveHandler Application.Project.Dirty, AddressOf Project_Dirty

        ' Free the controls on the form.
        For Each oControl As IContentControl In pnlContent.Controls
          oControl.ClearData()
        Next

        ' The timer is stopped and the Dirty handler removed before content data is cleared and
        ' the project closed, so no recovery save or title update runs against a closing project.
        Application.CloseProject()

      End If

    End Sub

    ''' <summary>
    ''' Builds all views once. Home, Viewer and Editor are named by their eProjectView value, and
    ''' each analysis by AnalysisOffset plus its eAnalysisType value; GetContent and SetView look
    ''' controls up by these names.
    ''' </summary>
    Private Sub frmMain_Load(ByVal e As Object, ByVal a As EventArgs) Handles Me.Load

      ' Load the multi-threaded file opening object.
      mnFileLoading = New ThreadedFileOpening

      ' Load the status dialog.
      mhStatus = New frmStatus
      ' Stays hidden until ChangeUnits or SaveProjectAs shows it with a message.
      mhStatus.Hide()

      ' Hide the minimize button.
      btnMinimize.Visibility = BarItemVisibility.Never

      ' Add the initial views.
      Dim oControl1 As New ucHome
      AddContent(oControl1, CInt(eProjectView.Home).ToString(CultureInfo.InvariantCulture))
      Dim oControl3 As New ucViewer
      AddContent(oControl3, CInt(eProjectView.Viewer).ToString(CultureInfo.InvariantCulture))
      Dim oControl2 As New ucEditor
      AddContent(oControl2, CInt(eProjectView.Editor).ToString(CultureInfo.InvariantCulture))

      ' Add all of the analyses.
      AddAnalysis(eAnalysisType.AutomatedFaulting)
      ' The order of these calls sets the order of the items in the analysis gallery.
      AddAnalysis(eAnalysisType.OWL)
      AddAnalysis(eAnalysisType.PowerSpectralDensity)
      AddAnalysis(eAnalysisType.PrecisionBias)
      AddAnalysis(eAnalysisType.APS)

      AddAnalysis(eAnalysisType.ProfilerCertification)
      AddAnalysis(eAnalysisType.Profilograph)
      AddAnalysis(eAnalysisType.RideQuality)
      AddAnalysis(eAnalysisType.RollingStraightedge)
      AddAnalysis(eAnalysisType.SmoothnessAssurance)

      ' The gallery gets one row per selected analysis; OptionChanged resets this when the
      ' selection changes.
      ddAnalysisList.Gallery.RowCount = Application.Options.SelectedAnalyses.Count

      ' Initialize the views.
      For Each oControl As IContentControl In pnlContent.Controls
        ' Each view is initialized with the ribbon and then hidden, since AddContent left it
        ' visible; SetView later shows only the chosen one.
        oControl.Initialize(RibbonControl)
        CType(oControl, Control).Visible = False
      Next

      ' Set the form state.
      If Application.Options.WindowState <> eWindowState.Minimized Then
        ' Minimized is never restored. The value is cast between the two enums, so eWindowState
        ' has to keep the same values as FormWindowState.
        WindowState = CType(Application.Options.WindowState, FormWindowState)
      End If

    End Sub

    Private Sub frmMain_ResizeBegin(ByVal e As Object, ByVal a As EventArgs) Handles Me.ResizeBegin

      ' Don't update size info when expanding.
      mhFormExpanding = True

      ' Stop screen flicker.
      pnlContent.SuspendLayout()

    End Sub

    Private Sub frmMain_ResizeEnd(ByVal e As Object, ByVal a As EventArgs) Handles Me.ResizeEnd

      ' Save the form position in options.
      pnlContent.ResumeLayout()
      Application.Options.WindowState = CType(WindowState, eWindowState)
      Application.Options.WindowBounds = DesktopBounds
      Application.Options.Save()
      ' Cleared last so SizeChanged saves again; maximize and restore raise SizeChanged without
      ' ResizeBegin.
      mhFormExpanding = False

    End Sub

    ''' <summary>
    ''' Covers size changes outside a drag, such as maximize or restore. The Options check guards
    ''' calls that arrive before Options is available.
    ''' </summary>
    Private Sub frmMain_SizeChanged(ByVal e As Object, ByVal a As EventArgs) Handles Me.SizeChanged

      ' Do not update the preferences if initializing.
      If mhFormExpanding OrElse (Application.Options Is Nothing) Then
        Exit Sub
      End If

      ' Minimized or hidden states are not saved, so a minimize does not overwrite the last usable
      ' bounds.
      If WindowState <> System.Windows.Forms.FormWindowState.Minimized AndAlso
         Visible Then
        ' Save the form position in options.
        Application.Options.WindowState = CType(WindowState, eWindowState)
        Application.Options.WindowBounds = DesktopBounds
        Application.Options.Save()
      End If

    End Sub

    ''' <summary>
    ''' Tooltip hook for the DevExpress tooltip controller. A ribbon link whose item has an empty
    ''' Hint gets no tooltip, because clearing e.Info cancels it; LoadStrings sets the hints that
    ''' make tooltips appear.
    ''' </summary>
    Public Sub ttController_GetActiveObjectInfo(ByVal sender As Object, e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs)

      If Not e.SelectedObject Is Nothing Then

        Dim rbLink As BarItemLink = TryCast(e.SelectedObject, BarItemLink)
        If Not rbLink Is Nothing AndAlso
           String.IsNullOrEmpty(rbLink.Item.Hint) Then
          e.Info = Nothing
          rbLink = Nothing
        End If
      End If
    End Sub

#End Region

#Region "Files"

    ''' <summary>
    ''' Lets the user pick one or more profile files, with the filter for the default file type
    ''' preselected. It then loads them through mnFileLoading and remembers the folder of the first
    ''' file for the next dialog.
    ''' </summary>
    Private Sub btnAddFile_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddFile.ItemClick
      System.Windows.Forms.Application.DoEvents()

      AddTrace(Name, "Add file")

      ' Get the file name(s).
      Dim ofd As New OpenFileDialog
      ofd.InitialDirectory = Application.DialogPath
      ofd.Multiselect = True

      ' Create the file filters.
      ofd.Filter = "Multiple Files (*.*)|*.*" &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.Ames) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.Dipstick) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.Dynatest) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.ERD) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.KJLaw) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.PavementProfile) &
                   "|" & LORDATIX.Profiles.FileType.Filter(LORDATIX.Profiles.FileType.eFileType.Texas)

      ' Select the file type.
      Select Case Application.Options.DefaultFileType
        ' FilterIndex is 1-based over the description|pattern pairs built above. Index 1 is the
        ' all-files entry, so Ames is 2, Dipstick 3, and so on in build order; a Dynatest default
        ' gives 4. The mapping holds only while each Filter call adds exactly one pair, and a type
        ' without a Case keeps the dialog's default index.
        Case LORDATIX.Profiles.FileType.eFileType.Ames
          ofd.FilterIndex = 2

        Case LORDATIX.Profiles.FileType.eFileType.Dipstick
          ofd.FilterIndex = 3

        Case LORDATIX.Profiles.FileType.eFileType.Dynatest
          ofd.FilterIndex = 4

        Case LORDATIX.Profiles.FileType.eFileType.ERD
          ofd.FilterIndex = 5

        Case LORDATIX.Profiles.FileType.eFileType.KJLaw
          ofd.FilterIndex = 6

        ' No default type selects the all-files entry.
        Case LORDATIX.Profiles.FileType.eFileType.None
          ofd.FilterIndex = 1

        Case LORDATIX.Profiles.FileType.eFileType.PavementProfile
          ofd.FilterIndex = 7

        Case LORDATIX.Profiles.FileType.eFileType.Texas
          ofd.FilterIndex = 8
      End Select

      If ofd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        ' Add the file.
        System.Windows.Forms.Application.DoEvents()

        ' Open file.
        mnFileLoading.AddFiles(ofd.FileNames, Me)

        ' Open import file dialog.
        If mnFileLoading.ImportFiles.Count <> 0 Then
          ' Files left in ImportFiles after AddFiles are passed to frmImportFiles, shown modally
          ' over this form.
          Using oFile As New frmImportFiles(mnFileLoading.ImportFiles)
            oFile.ShowDialogWithDimmer(Me)
          End Using
        End If

        ' Set the dialog path.
        Application.DialogPath = System.IO.Path.GetDirectoryName(ofd.FileNames(0))
      End If
      System.Windows.Forms.Application.DoEvents()
      ofd.Dispose()
    End Sub

#End Region

#Region "Analysis"

    ''' <summary>
    ''' DownChanged also fires when SetView presses a view button itself, but that call clears
    ''' mhLoadingView first. Only user clicks reach SetView here, with ShouldFinish False because
    ''' the button is already down.
    ''' </summary>
    Private Sub btnAnalysis_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAnalysis.DownChanged
      If mhLoadingView Then
        AddTrace(Name, "Clicked Analysis")
        SetView(eProjectView.Analysis, False)
      End If
    End Sub

#End Region

#Region "Editor"

    ''' <summary>
    ''' Uses the same gate and flow as btnAnalysis_DownChanged, for the Editor view.
    ''' </summary>
    Private Sub btnEditor_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnEditor.DownChanged

      If mhLoadingView Then
        AddTrace(Name, "Clicked Editor")
        SetView(eProjectView.Editor, False)
      End If

    End Sub

#End Region

#Region "Viewer"

    ''' <summary>
    ''' Uses the same gate and flow as btnAnalysis_DownChanged, for the Viewer view.
    ''' </summary>
    Private Sub btnViewer_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnViewer.DownChanged

      If mhLoadingView Then
        AddTrace(Name, "Clicked Viewer")
        SetView(eProjectView.Viewer, False)
      End If

    End Sub

#End Region

#Region "Ribbon"

    ''' <summary>
    ''' Stores the milepost choice in the project and runs ChangeUnits. That refreshes units on the
    ''' background worker and then reloads every view and the unit menu.
    ''' </summary>
    Private Sub chkMileposts_EditValueChanged(ByVal Sender As Object, ByVal a As EventArgs) Handles chkMileposts.EditValueChanged

      If mhLoadingView Then

        ' Get the checked state.
        Dim oValue As Boolean = CType(Sender, CheckEdit).Checked
        AddTrace(Name, "Clicked mileposts", oValue.ToString)

        ' Change the unit.
        Application.Project.UsingMileposts.SetValue(oValue)

        ' Update the main screens.
        ChangeUnits()

      End If

    End Sub

    ''' <summary>
    ''' Unlike mileposts, the show-events setting reloads every content control at once on the UI
    ''' thread, without the status dialog.
    ''' </summary>
    Private Sub chkShowEvents_EditValueChanged(ByVal Sender As Object, ByVal a As EventArgs) Handles chkShowEvents.EditValueChanged

      Dim oValue As Boolean

      If mhLoadingView Then

        oValue = CType(Sender, CheckEdit).Checked
        AddTrace(Name, "Clicked show events", oValue.ToString)

        Application.Project.ShowEvents.SetValue(oValue)
        For Each oControl As IContentControl In pnlContent.Controls
          oControl.UpdateData()
        Next

      End If
    End Sub

    ''' <summary>
    ''' Switches to an analysis when the checked item differs from the current one or the Analysis
    ''' view is not showing; checking the analysis already shown does nothing. The Tag holds the
    ''' eAnalysisType that AddAnalysis set.
    ''' </summary>
    Private Sub ddAnalysisList_GalleryItemCheckedChanged(ByVal Sender As Object, ByVal a As GalleryItemEventArgs) Handles ddAnalysisList.GalleryItemCheckedChanged
      Dim oAnalysis As eAnalysisType

      If mhLoadingView Then

        AddTrace(Name, "Analysis List Clicked", a.Item.Tag.ToString)
        oAnalysis = CType(a.Item.Tag, eAnalysisType)

        AddTrace(Name, oAnalysis.ToString)

        If (Application.Project.CurrentView.GetValue <> eProjectView.Analysis) OrElse
           (oAnalysis <> Application.Project.SelectedAnalysis.GetValue) Then

          Application.Project.SelectedAnalysis.SetValue(oAnalysis)
          SetView(eProjectView.Analysis, True)

        End If

      End If
    End Sub

    ''' <summary>
    ''' Handles a click on an item while another view is showing, so choosing an analysis from the
    ''' Editor or Viewer opens it even when its checked state does not change.
    ''' </summary>
    Private Sub ddAnalysisList_GalleryItemClick(ByVal Sender As Object, ByVal a As GalleryItemClickEventArgs) Handles ddAnalysisList.GalleryItemClick
      Dim oAnalysis As eAnalysisType

      If mhLoadingView AndAlso Application.Project.CurrentView.GetValue <> eProjectView.Analysis Then

        AddTrace(Name, "Analysis List Clicked", a.Item.Tag.ToString)
        oAnalysis = CType(a.Item.Tag, eAnalysisType)

        AddTrace(Name, oAnalysis.ToString)

        If (Application.Project.CurrentView.GetValue <> eProjectView.Analysis) OrElse
           (oAnalysis <> Application.Project.SelectedAnalysis.GetValue) Then

          Application.Project.SelectedAnalysis.SetValue(oAnalysis)
          SetView(eProjectView.Analysis, True)

        End If

      End If
    End Sub

#End Region

    ''' <summary>
    ''' Prepares the unit menu each time it opens: captions follow the metric option, and each
    ''' item's Down reflects the project's distance and elevation units. mhLoadingView is cleared so
    ''' these Down changes do not run the unit handlers.
    ''' </summary>
    Private Sub mnuUnits_BeforePopup(sender As Object, e As CancelEventArgs) Handles mnuUnits.BeforePopup
      ' Check for mileposts.
      If Application.Project.UsingMileposts.GetValue Then
        ' With mileposts on, only the kilometer or mile distance options are offered, so the two
        ' short-distance items are hidden.
        mnuUnitsShortLong.Visibility = BarItemVisibility.Never
        mnuUnitsShortShort.Visibility = BarItemVisibility.Never
      Else
        mnuUnitsShortLong.Visibility = BarItemVisibility.Always
        mnuUnitsShortShort.Visibility = BarItemVisibility.Always
      End If

      ' Disable the events.
      mhLoadingView = False

      ' Update caption.
      If Application.Options.UseMetric Then

        mnuUnitsLongLong.Caption = "Kilo&meters/centimeters"
        mnuUnitsLongShort.Caption = "Kilo&meters/millimeters"
        mnuUnitsShortLong.Caption = "Meter&s/centimeters"
        mnuUnitsShortShort.Caption = "Meters/mi&llimeters"

        ' At most one item is down. For example, Kilometers with Millimeters presses only
        ' LongShort, and any pair not listed leaves all four up.
        mnuUnitsLongLong.Down = (Application.Project.DistanceUnit = eUnit.Kilometers) And
                ((Application.Project.ElevationUnit = eUnit.Centimeters))

        mnuUnitsLongShort.Down = (Application.Project.DistanceUnit = eUnit.Kilometers) And
                ((Application.Project.ElevationUnit = eUnit.Millimeters))

        mnuUnitsShortLong.Down = (Application.Project.DistanceUnit = eUnit.Meters) And
                ((Application.Project.ElevationUnit = eUnit.Centimeters))

        mnuUnitsShortShort.Down = (Application.Project.DistanceUnit = eUnit.Meters) And
                ((Application.Project.ElevationUnit = eUnit.Millimeters))

      Else

        ' Imperial mapping: LongLong is miles/feet, LongShort miles/inches, ShortLong feet/feet
        ' and ShortShort feet/inches, the same pairs the DownChanged handlers assign.
        mnuUnitsLongLong.Caption = "Miles/f&eet"
        mnuUnitsLongShort.Caption = "Mil&es/inches"
        mnuUnitsShortLong.Caption = "Fee&t/feet"
        mnuUnitsShortShort.Caption = "Feet/i&nches"

        mnuUnitsLongLong.Down = (Application.Project.DistanceUnit = eUnit.Miles) And
                ((Application.Project.ElevationUnit = eUnit.Feet))

        mnuUnitsLongShort.Down = (Application.Project.DistanceUnit = eUnit.Miles) And
                ((Application.Project.ElevationUnit = eUnit.Inches))

        mnuUnitsShortLong.Down = (Application.Project.DistanceUnit = eUnit.Feet) And
                ((Application.Project.ElevationUnit = eUnit.Feet))

        mnuUnitsShortShort.Down = (Application.Project.DistanceUnit = eUnit.Feet) And
               ((Application.Project.ElevationUnit = eUnit.Inches))

      End If

      ' Re-enable the events.
      mhLoadingView = True

    End Sub

    ''' <summary>
    ''' Applies the long-distance, long-elevation pair (kilometers/centimeters or miles/feet) and
    ''' refreshes through ChangeUnits. The project's UsingMetric decides the system here, while the
    ''' menu captions follow Options.UseMetric.
    ''' </summary>
    Private Sub mnuUnitsLongLong_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUnitsLongLong.DownChanged

      If mhLoadingView Then

        AddTrace(Name, "Units long/long clicked", mnuUnitsLongLong.Down.ToString)

        ' Change the unit.
        If Application.Project.UsingMetric.GetValue Then
          Application.Project.DistanceUnit = eUnit.Kilometers
          Application.Project.ElevationUnit = eUnit.Centimeters
        Else
          Application.Project.DistanceUnit = eUnit.Miles
          Application.Project.ElevationUnit = eUnit.Feet
        End If

        ' Update the main screens.
        ChangeUnits()

      End If

    End Sub

    ''' <summary>
    ''' Long distance with short elevation: a metric project gets kilometers/millimeters, otherwise
    ''' miles/inches.
    ''' </summary>
    Private Sub mnuUnitsLongShort_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUnitsLongShort.DownChanged

      If mhLoadingView Then

        AddTrace(Name, "Units long/short clicked", mnuUnitsLongShort.Down.ToString)

        ' Change the unit.
        If Application.Project.UsingMetric.GetValue Then
          Application.Project.DistanceUnit = eUnit.Kilometers
          Application.Project.ElevationUnit = eUnit.Millimeters
        Else
          Application.Project.DistanceUnit = eUnit.Miles
          Application.Project.ElevationUnit = eUnit.Inches
        End If

        ' Update the main screens.
        ChangeUnits()

      End If

    End Sub

    ''' <summary>
    ''' Short distance with long elevation: meters/centimeters, or feet for both in an imperial
    ''' project.
    ''' </summary>
    Private Sub mnuUnitsShortLong_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUnitsShortLong.DownChanged

      If mhLoadingView Then

        AddTrace(Name, "Units short/long clicked", mnuUnitsShortLong.Down.ToString)

        ' Change the unit.
        If Application.Project.UsingMetric.GetValue Then
          Application.Project.DistanceUnit = eUnit.Meters
          Application.Project.ElevationUnit = eUnit.Centimeters
        Else
          Application.Project.DistanceUnit = eUnit.Feet
          Application.Project.ElevationUnit = eUnit.Feet
        End If

        ' Update the main screens.
        ChangeUnits()

      End If

    End Sub

    ''' <summary>
    ''' Short distance with short elevation: meters/millimeters, or feet/inches.
    ''' </summary>
    Private Sub mnuUnitsShortShort_DownChanged(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuUnitsShortShort.DownChanged

      If mhLoadingView Then

        AddTrace(Name, "Units short/short clicked", mnuUnitsShortShort.Down.ToString)

        ' Change the unit.
        If Application.Project.UsingMetric.GetValue Then
          Application.Project.DistanceUnit = eUnit.Meters
          Application.Project.ElevationUnit = eUnit.Millimeters
        Else
          Application.Project.DistanceUnit = eUnit.Feet
          Application.Project.ElevationUnit = eUnit.Inches
        End If

        ' Update the main screens.
        ChangeUnits()

      End If

    End Sub

    ''' <summary>
    ''' Modal About box; HideDialog and Dispose run after it closes.
    ''' </summary>
    Private Sub btnAbout_ItemClick(Sender As Object, e As ItemClickEventArgs) Handles btnAbout.ItemClick
      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()
        AddTrace(Name, "About")
        Dim oAbout As New frmAbout
        oAbout.ShowDialog(Me)
        oAbout.HideDialog()
        oAbout.Dispose()

      End If

    End Sub

    ''' <summary>
    ''' Opens the release notes PDF from the application folder with the shell's default handler. A
    ''' missing file or handler is logged and reported in a message box, not thrown.
    ''' </summary>
    Private Sub btnReleaseNotes_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnReleaseNotes.ItemClick

      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        AddTrace(Name, "Release Notes Guide")
        Try
          Process.Start(System.IO.Path.Combine(Application.ApplicationPath, "Release Notes.pdf"))
        Catch ex As Exception
          Application.EventLog.AddError(ex)
          ShowMessageBox(Me, My.Resources.Strings.ErrorReleaseNotes, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      End If
    End Sub

    ''' <summary>
    ''' Opens the support web page in the default browser through the shell.
    ''' </summary>
    Private Sub btnRoadProfile_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnRoadProfile.ItemClick

      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        AddTrace(Name, "RoadProfile")
        Process.Start("http://www.vendor.example/products/roadprofile/")

      End If
    End Sub

    Private Sub btnSaveLogs_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveLogs.ItemClick
      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        AddTrace(Name, "Save Logs")
        SaveLogs(Me)

      End If
    End Sub

    ''' <summary>
    ''' Same pattern as the release notes button, for the user's guide PDF.
    ''' </summary>
    Private Sub btnUsersGuide_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnUsersGuide.ItemClick
      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        AddTrace(Name, "Users Guide")
        Try
          Process.Start(System.IO.Path.Combine(Application.ApplicationPath, "ZaldaTix Users Guide.pdf"))
        Catch ex As Exception
          Application.EventLog.AddError(ex)
          ShowMessageBox(Me, My.Resources.Strings.ErrorUsersGuide, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

      End If
    End Sub

#Region "Report"

    ''' <summary>
    ''' Copies an image of the whole form, sized Width by Height including its border, to the
    ''' clipboard. Nothing is copied when ControlToBitmap reports failure, and the bitmap is
    ''' disposed in both cases.
    ''' </summary>
    Private Sub tbbReportScreenshot_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbReportScreenshot.ItemClick
      Dim oBitmap As Bitmap

      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        ' Create the bitmap 
        AddTrace(Name, "Screenshot")
        oBitmap = New Bitmap(Width, Height)
        If ControlToBitmap(Me, oBitmap) Then
          Clipboard.SetImage(oBitmap)
        End If
        oBitmap.Dispose()

      End If

    End Sub

#End Region

    ''' <summary>
    ''' Modal options dialog; changes made there that raise OptionChanged are handled in
    ''' moApplication_OptionChanged.
    ''' </summary>
    Private Sub mnuOptions_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbOptions.ItemClick
      If mhLoadingView Then

        System.Windows.Forms.Application.DoEvents()

        AddTrace(Name, "Options")
        Dim oOptions As New frmOptions
        oOptions.ShowDialog(Me)
        oOptions.HideDialog()
        oOptions.Dispose()

      End If
    End Sub

    ''' <summary>
    ''' The selection buttons forward an action to the current view's control through GetContent.
    ''' They are not gated by mhLoadingView, and they read CurrentView from the project, so they
    ''' need an open project.
    ''' </summary>
    Private Sub btnLeft_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLeft.ItemClick
      AddTrace(Name, "Left")
      GetContent(CInt(Application.Project.CurrentView.GetValue)).PerformAction(eAction.SelectLeft)
    End Sub

    Private Sub btnRight_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnRight.ItemClick
      AddTrace(Name, "Right")
      GetContent(CInt(Application.Project.CurrentView.GetValue)).PerformAction(eAction.SelectRight)
    End Sub

    Private Sub btnClear_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnClear.ItemClick
      AddTrace(Name, "Clear")
      GetContent(CInt(Application.Project.CurrentView.GetValue)).PerformAction(eAction.ClearSelection)
    End Sub

    Private Sub btnAll_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAll.ItemClick
      AddTrace(Name, "All")
      GetContent(CInt(Application.Project.CurrentView.GetValue)).PerformAction(eAction.SelectAll)
    End Sub

    Private Sub btnCenter_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnCenter.ItemClick
      AddTrace(Name, "Center")
      GetContent(CInt(Application.Project.CurrentView.GetValue)).PerformAction(eAction.SelectCenter)
    End Sub

    ''' <summary>
    ''' Display options reload every content control, but only when a project is open. A change to
    ''' the analysis selection updates gallery visibility and row count, the online option refreshes
    ''' only Home, and the map key option refreshes the map providers.
    ''' </summary>
    Private Sub moApplication_OptionChanged(ByVal e As eOption) Handles moApplication.OptionChanged

      Select Case e
        Case eOption.CurrentChartTemplate

          ' Check for new project.
          If Application.Project Is Nothing Then
            Exit Sub
          End If

          ' A wait cursor covers the reload for template changes, as for the metric option; digit
          ' grouping reloads without it.
          Cursor = Cursors.WaitCursor
          For Each oControl As IContentControl In pnlContent.Controls
            oControl.UpdateData()
          Next
          Cursor = Cursors.Default

        Case eOption.DigitGrouping

          ' Check for new project.
          If Application.Project Is Nothing Then
            Exit Sub
          End If

          For Each oControl As IContentControl In pnlContent.Controls
            oControl.UpdateData()
          Next

        Case eOption.Metric

          ' Check for new project.
          If Application.Project Is Nothing Then
            Exit Sub
          End If

          Cursor = Cursors.WaitCursor
          For Each oControl As IContentControl In pnlContent.Controls
            oControl.UpdateData()
          Next
          Cursor = Cursors.Default

        Case eOption.SelectedAnalyses

          ' Items are matched by their eAnalysisType Tag. For example, removing an analysis from
          ' SelectedAnalyses hides its item and lowers RowCount by one.
          For Each oItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
            Dim oAnalysis As eAnalysisType = CType(oItem.Tag, eAnalysisType)
            oItem.Visible = Application.Options.SelectedAnalyses.Contains(oAnalysis)
          Next

          ddAnalysisList.Gallery.RowCount = Application.Options.SelectedAnalyses.Count

        Case eOption.ShowOnline

          GetContent(eProjectView.Home).UpdateData()

        Case eOption.BingMapsKey

          ' Set the map key for WinCharts.
          RefreshProviders()

      End Select

    End Sub

#Region "Project"

    ''' <summary>
    ''' ProjectLoaded may be raised off the UI thread. Invoke runs ProjectLoadedEvent there and
    ''' makes the raising thread wait until it finishes, unlike the BeginInvoke used for title
    ''' updates.
    ''' </summary>
    Private Sub moApplication_ProjectLoaded() Handles moApplication.ProjectLoaded

      If InvokeRequired Then
        Invoke(New Action(AddressOf ProjectLoadedEvent))
      Else
        ProjectLoadedEvent()
      End If

    End Sub

    ''' <summary>
    ''' After a save, the filename moves to the top of the recent list and the title is refreshed.
    ''' </summary>
    Private Sub moApplication_ProjectSaved() Handles moApplication.ProjectSaved
      UpdateRecentProjects()
    End Sub

    ''' <summary>
    ''' Brings the UI in line with a newly loaded project: ribbon toggles, unit menu, gallery check,
    ''' each content control's data and language, the stored view, the load error notice, event
    ''' handlers and the recovery timer. mhLoadingView stays False until the end, so none of these
    ''' settings re-enter the ribbon handlers.
    ''' </summary>
    Private Sub ProjectLoadedEvent()

      Dim oView As eProjectView

      ' The calling procedure already setup the UI thread.

      ' Disable the events.
      mhLoadingView = False

      ' Set the title
      UpdateRecentProjects()

      ' Set mileposts.
      tbbMileposts.EditValue = Application.Project.UsingMileposts.GetValue
      tbbShowEvents.EditValue = Application.Project.ShowEvents.GetValue

      ' Update unit menu.
      UpdateUnitMenu()

      ' Select the selected analysis.
      For Each oGalleryItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
        ' Only the first item whose Tag matches the stored analysis is checked; any change event
        ' this raises is ignored while mhLoadingView is False.
        If CInt(oGalleryItem.Tag) = CInt(Application.Project.SelectedAnalysis.GetValue) Then
          oGalleryItem.Checked = True
          Exit For
        End If
      Next

      ' Update the screens.
      For Each oControl As IContentControl In pnlContent.Controls
        oControl.UpdateData()
        oControl.UpdateLanguage()
      Next

      ' Load the archpanel.
      oView = Application.Project.CurrentView.GetValue
      ' SetView calls SetAnalysisButton only for the Analysis view, so for Editor and Viewer it is
      ' called here to make the analysis button show the stored analysis.
      If (oView = eProjectView.Editor) OrElse
         (oView = eProjectView.Viewer) Then
        SetAnalysisButton()
      End If
      ' ShouldFinish True presses the matching view button, since this change does not come from a
      ' click; SetView also sets mhLoadingView True along the way.
      SetView(oView, True)

      ' Select the project view.
      RibbonControl.SelectedPage = RibbonControl.Pages(0)

      ' Show the load files.
      If Application.Project.ErrorLoadingFiles Then
        ' ErrorLoadingFiles only triggers a warning; the rest of the setup continues and the
        ' project stays open.
        ShowMessageBox(Me, My.Resources.Strings.ErrorLoadingFiles, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If

      ' Track renamed files.
      AddHandler Application.Project.Files.NameChanged, AddressOf Files_NameChanged
      ' These handlers are added on every load. CloseProject removes Dirty, NameChanged and
      ' EventMarkerChanged.
      AddHandler Application.Project.Files.EventMarkerChanged, AddressOf Files_EventMarkerChanged
      ' Connect handler for dirty.
      AddHandler Application.Project.Dirty, AddressOf Project_Dirty

      ' Turn on the autorecovery timer.
      tmrAutoRecovery.Start()

      ' Reenable the events.
      mhLoadingView = True

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Arguments are {action} or {action, filename}, and results are
    ''' {action, argument or Nothing, outcome}. For example, {SaveAs, path} gives {SaveAs, path,
    ''' True} on success, and {ChangeUnits} gives {ChangeUnits, Nothing, Nothing}.
    ''' </summary>
    Private Sub moBackgroundWorker_DoWork(ByVal Sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles moBackgroundWorker.DoWork
      Dim oArgs() As Object = CType(e.Argument, Object())
      Dim oResults(2) As Object

      System.Windows.Forms.Application.DoEvents()
      oResults(0) = oArgs(0)
      If oArgs.Length = 2 Then
        oResults(1) = oArgs(1)
      End If

      Select Case CType(oArgs(0), eAction)

        Case eAction.SaveAs
          ' The save result goes in slot 2, where RunWorkerCompleted uses it to choose between
          ' updating the title and showing an error.
          oResults(2) = Application.SaveProject(CStr(oArgs(1)))

        Case eAction.ChangeUnits
          ' Only the project's unit refresh runs here; the views are reloaded later on the UI
          ' thread in RunWorkerCompleted.
          Application.Project.RefreshUnits()

      End Select

      e.Result = oResults
    End Sub

    ''' <summary>
    ''' Raised on the UI thread. An exception from DoWork is logged, the status dialog hidden and
    ''' the message shown, and e.Result is not read, since reading it after an error throws.
    ''' </summary>
    Private Sub moBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles moBackgroundWorker.RunWorkerCompleted
      Dim oResults() As Object

      If Not e.Error Is Nothing Then
        Application.EventLog.AddError(e.Error)
        mhStatus.HideDialog()
        ShowMessageBox(Me, e.Error.Message, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Exit Sub
      End If

      oResults = CType(e.Result, Object())

      Select Case CType(oResults(0), eAction)

        Case eAction.SaveAs

          ' Hide the dialog.
          mhStatus.HideDialog()

          ' Set the title.
          If CBool(oResults(2)) Then
            SetTitle()
          Else
            ShowMessageBox(Me, My.Resources.Strings.ErrorSavingProject, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          End If

        Case eAction.ChangeUnits
          ' Update views
          For Each oControl As IContentControl In pnlContent.Controls
            oControl.UpdateData()
          Next

          ' Update the menu.
          mhLoadingView = False
          ' The unit menu is updated with mhLoadingView cleared, so setting Down does not start
          ' another unit change.
          UpdateUnitMenu()
          mhLoadingView = True

          ' Hide the dialog.
          mhStatus.HideDialog()

      End Select

    End Sub

    ''' <summary>
    ''' Suppresses the ribbon's customization menu.
    ''' </summary>
    Private Sub RibbonControl_ShowCustomizationMenu(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.Ribbon.RibbonCustomizationMenuEventArgs) Handles RibbonControl.ShowCustomizationMenu
      e.ShowCustomizationMenu = False
    End Sub

    ''' <summary>
    ''' Returns to Home only when the project was actually closed; a cancel or a save that leaves
    ''' the project dirty keeps the current view.
    ''' </summary>
    Private Sub tbbCloseProject_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbCloseProject.ItemClick
      AddTrace(Name, "Close Project")
      If CloseProject() Then
        SetView(eProjectView.Home, False)
      End If
    End Sub

    ''' <summary>
    ''' The report dialog is built on a view model of the current project and starts in the last
    ''' dialog folder.
    ''' </summary>
    Private Sub tbbReport_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbReport.ItemClick
      Dim oVM As New ReportingVM(Application.Project)

      ' Set the initial dialog path.
      oVM.SelectedFolder = (Application.DialogPath)

      ' Show the report dialog.
      Using oDialog As New Reporting(oVM)
        oDialog.ShowDialog(CType(Me, System.Windows.Forms.Form))
      End Using
    End Sub

    Private Sub tbbSave_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbSave.ItemClick

      System.Windows.Forms.Application.DoEvents()

      AddTrace(Name, "Save")
      SaveProject()
    End Sub

    Private Sub tbbSaveAs_ItemClick(ByVal Sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbSaveAs.ItemClick

      System.Windows.Forms.Application.DoEvents()

      AddTrace(Name, "Save As")
      SaveProjectAs()
    End Sub

    Private Sub mnuSaveExportFiles_ItemClick(sender As Object, e As ItemClickEventArgs) Handles mnuSaveExportFiles.ItemClick

      AddTrace(Name, "Export Files")

      ' Create a new ViewModel that includes any subprofiles which are selected
      Dim oFileExportVM As New FileExportVM(Application.Project.Files)

      ' Show the report dialog.
      Using oFileExportUI As New FileExport(oFileExportVM)
        oFileExportUI.ShowDialog(CType(Me, System.Windows.Forms.Form))
      End Using

    End Sub

    Private Sub tbbTemplateFiles_ItemClick(sender As Object, e As ItemClickEventArgs) Handles tbbTemplateFiles.ItemClick

      AddTrace("frmMain", "Manage Analysis Templates")

      Dim oAnalysisTemplatesVM As New AnalysisTemplatesVM()

      ' Show the toolset dialog.
      Using oToolsetDialog As New AnalysisTemplatesUI(oAnalysisTemplatesVM)
        oToolsetDialog.ShowDialog(CType(Me, System.Windows.Forms.Form))
      End Using

    End Sub

#End Region

#Region "Timers"

    ''' <summary>
    ''' Periodic recovery save, skipped while the project is busy or unmodified. The timer is
    ''' started in ProjectLoadedEvent and stopped when the project closes.
    ''' </summary>
    Private Sub tmrAutoRecovery_Tick(ByVal Sender As Object, ByVal a As EventArgs) Handles tmrAutoRecovery.Tick
      If (Not Application.Project.Busy) AndAlso Application.Project.IsDirty Then
        Cursor = Cursors.WaitCursor
        Application.Project.SaveRecovery(False)
        Cursor = Cursors.Default
      End If
    End Sub

#End Region

#Region "HighlightedLinkChanged"
    ''' <summary>
    ''' Shows tooltips for buttons inside submenus. When a BarButtonItem link owned by a BarSubItem
    ''' is highlighted, its Hint appears at the link's screen position, and the hint is hidden when
    ''' nothing is highlighted; other highlights leave the current hint as is.
    ''' </summary>
    Private Sub BarManager_HighlightedLinkChanged(ByVal sender As Object, e As HighlightedLinkChangedEventArgs)
      If ((Not e.Link Is Nothing) AndAlso TypeOf e.Link.Item Is BarButtonItem AndAlso
   (Not e.Link.OwnerItem Is Nothing) AndAlso TypeOf e.Link.OwnerItem Is BarSubItem) Then
        ttController.DefaultController.ShowHint(TryCast(e.Link.Item, BarButtonItem).Hint, ToolTipLocation.RightBottom, e.Link.ScreenBounds.Location)
      End If
      If e.Link Is Nothing Then
        ttController.DefaultController.HideHint()
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Finds a view's content control by name. The analysis offset is expanded with the selected
    ''' analysis: if AnalysisOffset were 100 and the analysis 3, the control named "103" is
    ''' returned. Any other index is used as is, and an unknown name yields Nothing.
    ''' </summary>
    Private Function GetContent(ByVal ViewIndex As Integer) As IContentControl

      If ViewIndex = eProjectView.AnalysisOffset Then
        ViewIndex += CInt(Application.Project.SelectedAnalysis.GetValue)
      End If

      Return CType(pnlContent.Controls.Item(ViewIndex.ToString(CultureInfo.InvariantCulture)), IContentControl)
    End Function

    ''' <summary>
    ''' Adds one analysis: a gallery item tagged with its type, plus a content control named
    ''' AnalysisOffset plus the type value. Each type passed in needs a Case below; otherwise
    ''' oControl stays Nothing and AddContent fails.
    ''' </summary>
    Private Sub AddAnalysis(ByVal Analysis As eAnalysisType)

      Dim oGalleryItem As New GalleryItem()
      Dim oControl As IContentControl = Nothing

      ' Add the item to the button.
      oGalleryItem.Caption = AnalysisType.ToString(Analysis)
      oGalleryItem.Tag = Analysis
      Select Case Analysis
        Case eAnalysisType.AutomatedFaulting
          oGalleryItem.Image = My.Resources.Resources.btnAFM_16x16i
          oControl = New ucAFMMain

        Case eAnalysisType.APS
          oGalleryItem.Image = My.Resources.Resources.btnAPS_16x16i
          oControl = New ucAPSMain

        Case eAnalysisType.PowerSpectralDensity
          oGalleryItem.Image = My.Resources.Resources.btnPSD_16x16i
          oControl = New ucAnalysisPSDMain

        Case eAnalysisType.RollingStraightedge
          oGalleryItem.Image = My.Resources.Resources.btnRSE_16x16i
          oControl = New ucAnalysisRSEMain

        Case eAnalysisType.Profilograph
          oGalleryItem.Image = My.Resources.Resources.btnPG_16x16i
          oControl = New ucAnalysisPGMain

        Case eAnalysisType.ProfilerCertification
          oGalleryItem.Image = My.Resources.Resources.btnPC_16x16i
          oControl = New ucPCMain

        Case eAnalysisType.RideQuality
          oGalleryItem.Image = My.Resources.Resources.btnRQ_16x16i
          oControl = New ucAnalysisRQMain

        Case eAnalysisType.SmoothnessAssurance
          oGalleryItem.Image = My.Resources.Resources.btnSAM_16x16i
          oControl = New ucSAMMain

        Case eAnalysisType.PrecisionBias
          oGalleryItem.Image = My.Resources.Resources.btnPB_16x16i
          oControl = New ucAnalysisPB

        Case eAnalysisType.OWL
          oGalleryItem.Image = My.Resources.Resources.btnOWL_16x16i
          oControl = New ucOWLMain

      End Select

      ddAnalysisList.Gallery.Groups.Item(0).Items.Add(oGalleryItem)
      ' Item visibility follows Options.SelectedAnalyses, but hidden analyses still get their
      ' content control.
      oGalleryItem.Visible = (Application.Options.SelectedAnalyses.Contains(Analysis))
      AddContent(oControl, (CInt(eProjectView.AnalysisOffset) + CInt(Analysis)).ToString(CultureInfo.InvariantCulture))

    End Sub

    ''' <summary>
    ''' Name is the key that GetContent and SetView look up, so names must be unique across views
    ''' and analyses. Each control fills the panel and they are stacked, so only visibility decides
    ''' which one is seen.
    ''' </summary>
    Private Sub AddContent(ByVal Content As IContentControl, ByVal Name As String)

      ' Add the control to the content panel.
      CType(Content, Control).Dock = DockStyle.Fill

      CType(Content, Control).Name = Name
      pnlContent.Controls.Add(CType(Content, Control))
      CType(Content, Control).Visible = True
    End Sub

#Region "Units"

    ''' <summary>
    ''' Starts the unit refresh on the background worker, then shows the status dialog until
    ''' RunWorkerCompleted hides it. RunWorkerAsync throws if the worker is still busy with a save
    ''' or another unit change; with no project, nothing happens.
    ''' </summary>
    Private Sub ChangeUnits()

      ' See if a project is open.
      If Not Application.Project Is Nothing Then

        ' Update the units.
        System.Windows.Forms.Application.DoEvents()

        moBackgroundWorker.RunWorkerAsync(New Object() {eAction.ChangeUnits})
        mhStatus.ShowDialog(Me, My.Resources.Strings.ChangingUnits, My.Resources.Strings.ChangingUnits & "...")

      End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when a project was open and is now closed. Cancel, or a save that leaves
    ''' the project dirty, gives False; Discard, or a clean project that needs no prompt, closes it;
    ''' no project gives False. For example, a clean project closes without any prompt.
    ''' </summary>
    Private Function CloseProject() As Boolean

      Dim oResults As DialogResult = DialogResult.No
      Dim oMsg As New LORDATIX.UI.Win.MessageBoxEx

      ' See if there is a project loaded.
      If (Not Application.Project Is Nothing) AndAlso Application.Project.IsDirty Then

        ' Prompt to save.
        oMsg.Text = My.Resources.Strings.CloseProject
        oMsg.IconType = System.Windows.Forms.MessageBoxIcon.Exclamation
        oMsg.Message = My.Resources.Strings.CloseProjectMessage
        oMsg.AddButton(My.Resources.Strings.Save, System.Windows.Forms.DialogResult.Yes)
        oMsg.AddButton(My.Resources.Strings.Discard, System.Windows.Forms.DialogResult.No)
        oMsg.AddButton(My.Resources.Strings.Cancel, System.Windows.Forms.DialogResult.Cancel)
        oResults = oMsg.ShowDialog()
        oMsg.Dispose()

      End If

      Select Case oResults
        Case System.Windows.Forms.DialogResult.Yes
          SaveProject()
          If Application.Project.IsDirty Then
            oResults = System.Windows.Forms.DialogResult.No
          End If
        Case System.Windows.Forms.DialogResult.No
          If Not Application.Project Is Nothing Then
            oResults = System.Windows.Forms.DialogResult.Yes
          End If
        Case System.Windows.Forms.DialogResult.Cancel
          oResults = System.Windows.Forms.DialogResult.No
      End Select

      If oResults = System.Windows.Forms.DialogResult.Yes Then

        ' Disconnect the events.
        RemoveHandler Application.Project.Dirty, AddressOf Project_Dirty
        ' The handlers attached in ProjectLoadedEvent are removed before the project is released,
        ' so no file or dirty event reaches this form afterwards.
        RemoveHandler Application.Project.Files.NameChanged, AddressOf Files_NameChanged
        RemoveHandler Application.Project.Files.EventMarkerChanged, AddressOf Files_EventMarkerChanged

        For Each oContent As IContentControl In pnlContent.Controls
          oContent.ClearData()
        Next

        ' Close the project.
        Application.CloseProject()

        ' Try to clear the unit tab.
        CType(pnlContent.Controls(CInt(eProjectView.Home).ToString(CultureInfo.InvariantCulture)), IContentControl).ClearData()

        ' Recovery saving stops and SetTitle refreshes the caption for the closed project.
        tmrAutoRecovery.Stop()
        SetTitle()
        Return True

      ElseIf oResults = System.Windows.Forms.DialogResult.No Then
        Return False
      End If

    End Function

    ''' <summary>
    ''' A project without a filename goes to SaveProjectAs, which returns before its background save
    ''' ends. Otherwise the save runs here, then updates the title or reports the failure.
    ''' </summary>
    Private Sub SaveProject()

      ' Attempt to save the project.
      If Application.Project.Filename.Length = 0 Then
        SaveProjectAs()
      Else
        If Application.SaveProject Then
          SetTitle()
        Else
          ShowMessageBox(Me, My.Resources.Strings.ErrorSavingProject, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
      End If

    End Sub

    ''' <summary>
    ''' Asks for a .prof filename, using the project title as the default name; an empty name saves
    ''' nothing and leaves the project dirty.
    ''' </summary>
    Private Sub SaveProjectAs()

      Dim oFilename As String

      ' Get the new filename.
      oFilename = AskFileSaveName(Me, "ZaldaTix Project Files (*.prof)|*.prof", "prof", Application.Project.Title)

      ' Attempt to save the project.
      If oFilename.Length <> 0 Then
        ' The filename travels in slot 1 of the worker arguments; RunWorkerCompleted hides the
        ' status dialog, then sets the title or reports the failure.
        moBackgroundWorker.RunWorkerAsync(New Object() {eAction.SaveAs, oFilename})
        mhStatus.ShowDialog(Me, My.Resources.Strings.ZaldaTix, "Saving project...")
      End If

    End Sub

    ''' <summary>
    ''' Save, Save As and Close are enabled, and the minimize button is shown, only while a project
    ''' is open; SetView calls this after each view change.
    ''' </summary>
    Private Sub EnableControls()

      If Application.Project Is Nothing Then

        ' Save file stuff.
        tbbSave.Enabled = False
        tbbSaveAs.Enabled = False
        tbbCloseProject.Enabled = False
        btnMinimize.Visibility = BarItemVisibility.Never

      Else
        ' Save file stuff.
        tbbSave.Enabled = True
        tbbSaveAs.Enabled = True
        tbbCloseProject.Enabled = True
        btnMinimize.Visibility = BarItemVisibility.Always

      End If

    End Sub

    ''' <summary>
    ''' Fills ribbon text from the string resources. Items that only get a Hint here depend on it
    ''' for their tooltip, because ttController_GetActiveObjectInfo suppresses tooltips with an
    ''' empty hint.
    ''' </summary>
    Private Sub LoadStrings()

      ' Set the strings.
      rpgMain.Text = My.Resources.Strings.Project
      rpgView.Text = My.Resources.Strings.View
      rpgDisplay.Text = My.Resources.Strings.Display

      btnViewer.Caption = My.Resources.Strings.Viewer
      btnEditor.Caption = My.Resources.Strings.Editor
      btnAnalysisList.Caption = My.Resources.Strings.Analysis
      btnSaveLogs.Caption = My.Resources.Strings.SaveLogs
      btnUsersGuide.Caption = My.Resources.Strings.UsersGuide
      btnAbout.Caption = My.Resources.Strings.About
      btnRoadProfile.Caption = My.Resources.Strings.Support
      btnReleaseNotes.Caption = My.Resources.Strings.ReleaseNotes

      mnuOpen.Caption = My.Resources.Strings.OpenProject
      tbbSave.Caption = My.Resources.Strings.Save
      tbbSaveAs.Caption = My.Resources.Strings.SaveAsProject
      mnuSaveExportFiles.Caption = My.Resources.Strings.ExportFiles
      tbbCloseProject.Caption = My.Resources.Strings.CloseProject
      mnuRecentProjects.Caption = My.Resources.Strings.RecentProjects

      tbbOptions.Hint = My.Resources.Strings.Options
      tbbTemplateFiles.Hint = My.Resources.Strings.ManageAnalysisTemplates

      tbbReportScreenshot.Hint = My.Resources.Strings.Screenshot
      tbbResources.Hint = My.Resources.Strings.Resources
      rpgSelection.Text = My.Resources.Strings.Selection
      btnAddFile.Caption = My.Resources.Strings.AddFile
      btnLeft.Hint = My.Resources.Strings.Left
      btnCenter.Hint = My.Resources.Strings.Center
      btnRight.Hint = My.Resources.Strings.Right
      btnAll.Hint = My.Resources.Strings.AllProfiles
      btnClear.Hint = My.Resources.Strings.ClearSelections

      chkMileposts.Caption = My.Resources.Strings.UseMileposts
      chkShowEvents.Caption = My.Resources.Strings.ShowEvents

      tbbUnits.Caption = My.Resources.Strings.Units
      tbbReport.Caption = My.Resources.Strings.Report

    End Sub

    ''' <summary>
    ''' The caption has two lines: the word Analysis and the selected analysis's short name. The
    ''' large glyph reuses the image of the matching gallery item from AddAnalysis and stays
    ''' unchanged when no item matches.
    ''' </summary>
    Private Sub SetAnalysisButton()

      ' Change the button text and image.
      btnAnalysis.Caption = My.Resources.Strings.Analysis & System.Environment.NewLine &
              Application.Project.SelectedAnalysis.ToShortString

      ' Find the image for the new analysis.
      For Each oItem As GalleryItem In ddAnalysisList.Gallery.Groups.Item(0).Items
        If CInt(oItem.Tag) = CInt(Application.Project.SelectedAnalysis.GetValue) Then
          btnAnalysis.LargeGlyph = oItem.Image
          Exit For
        End If
      Next

    End Sub

    ''' <summary>
    ''' With a project, the caption is its title or "New Project", plus " (Modified)" when dirty,
    ''' then a fixed suffix; the version string is appended in every case. For example, an untitled,
    ''' modified project shows "New Project (Modified)" followed by the suffix and version.
    ''' </summary>
    Private Sub SetTitle()

      Dim oTitle As String = String.Empty

      If Not Application.Project Is Nothing Then
        oTitle = Application.Project.Title
        If oTitle.Length = 0 Then
          oTitle = "New Project"
        End If
        If Application.Project.IsDirty Then
          oTitle &= " (Modified)"
        End If
        oTitle &= " - Example Co"
      End If

      Me.Text = oTitle & My.Resources.Strings.ZaldaTixPlusVersion
    End Sub

    ''' <summary>
    ''' Shows one view and hides the rest; ShouldFinish presses the matching ribbon button when the
    ''' change comes from code. mhLoadingView is True on return, whatever it was before. Exceptions
    ''' are logged and swallowed, so a failure can leave the view partly switched.
    ''' </summary>
    Private Sub SetView(ByVal View As eProjectView, Optional ByVal ShouldFinish As Boolean = False)

      Dim oShortView As String
      Dim oControl As IContentControl

      AddTrace("frmMain", "Set View", View.ToString)
      Try

        ' Disable clicks.
        mhLoadingView = False

        ' View link.
        If ShouldFinish Then
          ' Down is set while mhLoadingView is False, so the DownChanged handlers ignore it and do
          ' not call SetView again.
          Select Case View
            Case eProjectView.Editor
              btnEditor.Down = True
            Case eProjectView.Viewer
              btnViewer.Down = True
            Case eProjectView.Analysis
              btnAnalysis.Down = True
          End Select
        End If

        ' Enable clicks.
        mhLoadingView = True

        ' Analysis view.
        If View = eProjectView.Analysis Then
          ' For Analysis, the control name is AnalysisOffset plus the selected analysis, the same
          ' key AddAnalysis assigned.
          oShortView = (CInt(eProjectView.AnalysisOffset) + CInt(Application.Project.SelectedAnalysis.GetValue)).ToString(CultureInfo.CurrentCulture)

          ' Set the button icon, text and tooltip.
          SetAnalysisButton()
        Else
          oShortView = CInt(View).ToString(CultureInfo.InvariantCulture)
        End If

        ' Make all other views invisible.
        For Each oControl In pnlContent.Controls
          ' Every control except the target is hidden; the target is left as it is until it is
          ' shown below.
          If CType(oControl, Control).Name <> oShortView Then
            oControl.Hide()
          End If
        Next

        ' Stop busy.
        System.Windows.Forms.Application.DoEvents()

        ' Check for home screen
        If View = eProjectView.Home Then
          ' Home hides the project ribbon groups and does not write CurrentView, so it works with
          ' no project open, as after CloseProject. Other views store themselves in the project,
          ' so a reload returns to them.
          rpgMain.Visible = False
          rpgView.Visible = False
          rpgSelection.Visible = False
          rpgDisplay.Visible = False
        Else
          rpgMain.Visible = True
          rpgView.Visible = True
          rpgSelection.Visible = True
          rpgDisplay.Visible = True
          Application.Project.CurrentView.SetValue(View)
        End If

        ' Stop busy.
        System.Windows.Forms.Application.DoEvents()

        ' Make the current view visible.
        oControl = CType(pnlContent.Controls(oShortView), IContentControl)
        ' Show is called only when the target is not already visible, so picking the current view
        ' again does not call Show a second time.
        If Not CType(oControl, Control).Visible Then
          oControl.Show(RibbonControl)
        End If

        ' Stop busy.
        System.Windows.Forms.Application.DoEvents()
        EnableControls()

      Catch ex As Exception
        Application.EventLog.AddError(ex)
      End Try

    End Sub

    ''' <summary>
    ''' Presses the menu item that matches the project's unit system and unit pair; a pair outside
    ''' the four combinations presses nothing. Setting Down raises DownChanged, so both callers
    ''' clear mhLoadingView first.
    ''' </summary>
    Private Sub UpdateUnitMenu()

      With Application.Project

        ' Select the unit menu.
        If .UsingMetric.GetValue Then

          ' Check the metric menus.
          If .DistanceUnit = eUnit.Kilometers Then
            If .ElevationUnit = eUnit.Centimeters Then
              mnuUnitsLongLong.Down = True
            ElseIf .ElevationUnit = eUnit.Millimeters Then
              mnuUnitsLongShort.Down = True
            End If

          ElseIf .DistanceUnit = eUnit.Meters Then
            If .ElevationUnit = eUnit.Centimeters Then
              mnuUnitsShortLong.Down = True
            ElseIf .ElevationUnit = eUnit.Millimeters Then
              mnuUnitsShortShort.Down = True
            End If
          End If
        Else
          ' Check the imperial menus.
          If .DistanceUnit = eUnit.Miles Then
            If .ElevationUnit = eUnit.Feet Then
              mnuUnitsLongLong.Down = True
            ElseIf .ElevationUnit = eUnit.Inches Then
              mnuUnitsLongShort.Down = True
            End If

          ElseIf .DistanceUnit = eUnit.Feet Then
            If .ElevationUnit = eUnit.Feet Then
              mnuUnitsShortLong.Down = True
            ElseIf .ElevationUnit = eUnit.Inches Then
              mnuUnitsShortShort.Down = True
            End If
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Moves the project file to the front of the recent list without duplicates, then saves
    ''' options: [A, B, C] with B saved becomes [B, A, C]. An unsaved project with an empty filename
    ''' skips the list but still updates the title, which is queued to the UI thread when this runs
    ''' on another thread.
    ''' </summary>
    Private Sub UpdateRecentProjects()

      Dim oFilename As String

      ' Add the filename to the recent project list.
      oFilename = Application.Project.Filename
      If oFilename.Length > 0 Then

        ' Add to the recent docs list.
        AddToRecentDocs(oFilename)

        ' Update the main form list.
        Dim oIndex As Integer = Application.Options.RecentProjects.IndexOf(oFilename)
        If oIndex <> -1 Then
          Application.Options.RecentProjects.RemoveAt(oIndex)
        End If
        Application.Options.RecentProjects.Insert(0, oFilename)

        ' Save the options.
        Application.Options.Save()

      End If

      ' Change the form title.
      If InvokeRequired Then
        BeginInvoke(New Action(AddressOf SetTitle))
      Else
        SetTitle()
      End If

    End Sub

  End Class
End Namespace

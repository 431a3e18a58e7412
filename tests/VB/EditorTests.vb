Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Units
Imports Microsoft.Extensions.Logging.Abstractions
Imports Xunit
Imports ZaldaTix.Common
Imports ZaldaTix.WinForms

''' <summary>
''' The editor's views, the screener and the export and report dialogs on the main form, built with
''' the services the program gives it and driven through their controls (under Xvfb), on profile
''' files the tests write.
''' </summary>
<Collection("Workspace")>
Public Class EditorTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "EditorTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _workspace As Workspace
    Private ReadOnly _form As frmMain

    Public Sub New()
        Directory.CreateDirectory(_folder)
        Wpf.TelemetryUtils.Instrumentation = New Instrumentation(NullLoggerFactory.Instance, New ActivitySource("EditorTests"))
        Dim loProcessor As New DataFileProcessor()
        Dim loFileFactory As New DataFileFactory(loProcessor)
        Dim loProjectFactory As New ProjectFactory(loFileFactory, New EditorFactory(loFileFactory, New Maps.Route.IdentityRouteBuilder(), New JointDetection()))
        Dim loExporter As New ProjectExporter(loProjectFactory)
        _workspace = New Workspace(loProjectFactory)
        _form = New frmMain(loProcessor, New ViewFactory(New ucViewer(loProcessor), New ucEditor(New WriterHelpers(loProcessor), loExporter, _workspace)), New FileExportFactory(loExporter), _workspace)
        ' The welcome dialog and the command-line import of Shown belong to the program's start,
        ' and the test runner's own arguments are no profile files.
        RemoveHandler _form.Shown, CType([Delegate].CreateDelegate(GetType(EventHandler), _form, GetType(frmMain).GetMethod("frmMain_Shown", BindingFlags.NonPublic Or BindingFlags.Instance)), EventHandler)
        _form.Show()
        Pump()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        _workspace.CloseProject()
        _workspace.Dispose()
        Directory.Delete(_folder, True)
    End Sub

#Region "Helpers"

    Private Shared Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
    End Sub

    Private Shared Sub WaitFor(ByVal aCondition As Func(Of Boolean))
        Dim loWatch As Stopwatch = Stopwatch.StartNew()
        While Not aCondition() AndAlso loWatch.Elapsed.TotalSeconds < 60
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(aCondition())
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal aRoot As Control, Optional ByVal asName As String = Nothing) As T
        For Each loChild As Control In aRoot.Controls
            If TypeOf loChild Is T AndAlso (asName Is Nothing OrElse loChild.Name = asName) Then Return DirectCast(loChild, T)
            Dim loFound As T = Find(Of T)(loChild, asName)
            If loFound IsNot Nothing Then Return loFound
        Next
        Return Nothing
    End Function

    Private ReadOnly Property Ribbon As RibbonControl
        Get
            Return Find(Of RibbonControl)(_form)
        End Get
    End Property

    Private ReadOnly Property Editor As ucEditor
        Get
            Return Find(Of ucEditor)(_form)
        End Get
    End Property

    ''' <summary>The item of the editor's ribbon group that shows with this caption.</summary>
    Private Function EditorItem(ByVal asCaption As String) As BarItem
        Return Ribbon.Pages(0).Groups("editor").ItemLinks.Cast(Of BarItemLink)().Select(Function(l) l.Item).First(Function(i) i.Caption = asCaption AndAlso i.Visibility = BarItemVisibility.Always)
    End Function

    ''' <summary>Answers the next input dialog with asText, as a user typing it and pressing OK.</summary>
    Private Shared Sub AnswerInput(ByVal asText As String)
        Dim loTimer As New Timer() With {.Interval = 50}
        AddHandler loTimer.Tick, Sub()
                                     Dim loDialog As InputDialog = Application.OpenForms.OfType(Of InputDialog)().FirstOrDefault()
                                     If loDialog IsNot Nothing Then
                                         loTimer.Stop()
                                         Find(Of TextBox)(loDialog, "txtValue").Text = asText
                                         loDialog.DialogResult = DialogResult.OK
                                     End If
                                 End Sub
        loTimer.Start()
    End Sub

    ''' <summary>Does aAct on the next dialog of the named type that opens, then closes it.</summary>
    Private Shared Sub OnDialog(ByVal asType As String, ByVal aAct As Action(Of Form))
        Dim loTimer As New Timer() With {.Interval = 50}
        AddHandler loTimer.Tick, Sub()
                                     Dim loDialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = asType)
                                     If loDialog IsNot Nothing Then
                                         loTimer.Stop()
                                         aAct(loDialog)
                                         loDialog.Close()
                                     End If
                                 End Sub
        loTimer.Start()
    End Sub

    Private Function Grid(ByVal asName As String) As DevExpress.XtraGrid.Views.Grid.GridView
        Return DirectCast(Find(Of DevExpress.XtraGrid.GridControl)(Editor, asName).MainView, DevExpress.XtraGrid.Views.Grid.GridView)
    End Function

    ''' <summary>
    ''' Opens the cell's editor, types the value and presses Enter, as a user does; says whether
    ''' the grid took the value (a refused value leaves the editor open, and Escape closes it).
    ''' </summary>
    Private Shared Function EditCell(ByVal aView As DevExpress.XtraGrid.Views.Grid.GridView, ByVal aiRow As Integer, ByVal aiColumn As Integer, ByVal aoValue As Object) As Boolean
        aView.FocusedRowHandle = aiRow
        aView.FocusedColumn = aView.Columns(aiColumn)
        Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        aView.GetType().GetMethod("ShowEditor", Hidden).Invoke(aView, Nothing)
        DirectCast(aView.GetType().GetProperty("ActiveEditor", Hidden).GetValue(aView), DevExpress.XtraEditors.BaseEdit).EditValue = aoValue
        Dim lbTaken As Boolean = aView.PostEditor()
        If lbTaken Then aView.CloseEditor() Else aView.GetType().GetMethod("HideEditor", Hidden).Invoke(aView, Nothing)
        Pump()
        Return lbTaken
    End Function

    ''' <summary>
    ''' Writes a two-channel .ppf run of 800 samples, 0.25 ft apart: a gentle wave with some
    ''' roughness, with abJoints a narrow dip every 15 ft, and with abGps a route heading north-east.
    ''' </summary>
    Private Function WritePpf(ByVal asName As String, ByVal abJoints As Boolean, Optional ByVal abGps As Boolean = False) As String
        Dim lsText As String = Path.Combine(_folder, asName & ".txt")
        Dim laLines As New List(Of String) From {"Left,Right"}
        For i As Integer = 0 To 799
            Dim ldDip As Double = If(abJoints AndAlso i Mod 60 = 30, -0.3, 0.0)
            laLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1}",
                                      0.2 * Math.Sin(i / 40.0) + 0.01 * Math.Sin(i * 2.3) + ldDip,
                                      0.2 * Math.Cos(i / 50.0) + 0.01 * Math.Cos(i * 1.7) + ldDip) &
                      If(abGps, String.Format(Globalization.CultureInfo.InvariantCulture, ",{0},{1}", 40.0 + i * 0.000001, -75.0 + i * 0.000001), ""))
        Next
        File.WriteAllLines(lsText, laLines)
        Dim loParams As New GenericTextReaderParams() With {.SampleInterval = 0.25F, .SampleIntervalUnit = eUnit.Feet, .ElevationUnit = eUnit.Inches, .DataStartLine = 1}
        loParams.ColumnLocations.Add(eImportColumnType.Left)
        loParams.ColumnLocations.Add(eImportColumnType.Right)
        If abGps Then
            loParams.ColumnLocations.Add(eImportColumnType.Latitude)
            loParams.ColumnLocations.Add(eImportColumnType.Longitude)
        End If
        Dim loFile As New DataFile()
        Assert.Equal(1, GenericTextReader.Read(loFile, lsText, loParams, New DataFileProcessor()))
        Dim lsPath As String = Path.Combine(_folder, asName & ".ppf")
        Assert.Equal(1, New PPFWriter().Write(loFile, lsPath))
        Return lsPath
    End Function

    ''' <summary>
    ''' Makes a project of one file, as a user does from the home screen, and returns that file.
    ''' </summary>
    Private Function OpenProject(ByVal asFile As String) As DataFile
        Assert.True(_workspace.CreateProject())
        Assert.True(_workspace.AddFiles({asFile}).Result.All(Function(r) r.Success))
        _workspace.NotifyLoad()
        Pump()
        Return Workspace.Project.Files.First()
    End Function

    ''' <summary>
    ''' Opens the editor on the ribbon, picks the file in its file list and the view in its
    ''' navigation menu.
    ''' </summary>
    Private Sub ShowEditor(ByVal aFile As DataFile, ByVal asNavItem As String)
        DirectCast(Ribbon.Items("btnEditor"), BarButtonItem).Down = True
        Pump()
        Find(Of DXComboBox3)(Editor, "ddFile").SetCurrentItem(aFile.Key.GetValue())
        Pump()
        Dim loMenu = DirectCast(Find(Of DevExpress.XtraEditors.DropDownButton)(Editor, "btnNavigation").DropDownControl, PopupMenu)
        loMenu.ItemLinks.Cast(Of BarItemLink)().First(Function(l) l.Item.Name = asNavItem).Item.PerformClick()
        Pump()
    End Sub

    ''' <summary>The first control of the named type, for the views that are Friend.</summary>
    Private Shared Function FindByType(ByVal aRoot As Control, ByVal asType As String) As Control
        For Each loChild As Control In aRoot.Controls
            If loChild.GetType().Name = asType Then Return loChild
            Dim loFound As Control = FindByType(loChild, asType)
            If loFound IsNot Nothing Then Return loFound
        Next
        Return Nothing
    End Function

    ''' <summary>The rows of an analysis view's profile grid.</summary>
    Private Function ProfileRows(ByVal aeAnalysis As eAnalysisType) As Integer
        Dim loView As Control = _form.Controls.Find((CInt(eProjectView.Analysis) + CInt(aeAnalysis)).ToString(Globalization.CultureInfo.InvariantCulture), True).Single()
        Return DirectCast(Find(Of DevExpress.XtraGrid.GridControl)(loView, "grdProfiles").MainView, DevExpress.XtraGrid.Views.Grid.GridView).RowCount
    End Function

#End Region

    <Fact>
    Public Sub EditorSectionEditsAreCheckedAndStayOnTheirSection()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        ShowEditor(loFile, "mnuNavSections")
        For Each lsName As String In {"Bridge deck", "Ramp"}
            AnswerInput(lsName)
            EditorItem(Languages.Strings.SectionsAdd).PerformClick()
            Pump()
        Next
        Dim loView = Grid("grdSections")
        Dim loFirst As Section = loFile.Sections(CStr(loView.GetRowCellValue(0, "Key")))
        Dim lfStop As Double = CDbl(loView.GetRowCellValue(0, "Stop"))

        ' A start after the stop and a latitude of 123 are refused.
        Assert.False(EditCell(loView, 0, TableColumns.eSectionsColumn.StartLocation, lfStop + 10))
        Assert.False(EditCell(loView, 0, TableColumns.eSectionsColumn.StartLatitude, 123.0))
        Assert.Equal(0, loFirst.StartIndex)
        Assert.Equal(0.0, loFirst.StartLatitude)

        ' A start that moves the row below the other section's lands on its own section.
        Assert.True(EditCell(loView, 0, TableColumns.eSectionsColumn.StartLocation, lfStop / 2))
        Assert.InRange(loFirst.StartIndex, 1, loFirst.StopIndex - 1)
        Assert.Equal(0, loFile.Sections.Cast(Of Section)().Single(Function(s) s.Name <> loFirst.Name AndAlso s.Type.GetValue() <> eSectionType.Full).StartIndex)
    End Sub

    <Fact>
    Public Sub EditorSectionStartSetOnTheMapLandsOnItsOwnRow()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False, True))
        ShowEditor(loFile, "mnuNavSections")
        For Each lsName As String In {"Bridge deck", "Ramp"}
            AnswerInput(lsName)
            EditorItem(Languages.Strings.SectionsAdd).PerformClick()
            Pump()
        Next
        Dim loView = Grid("grdSections")
        loView.FocusedRowHandle = 0
        Dim lsOther As String = CStr(loView.GetRowCellValue(0, "Key"))
        Dim lsClicked As String = CStr(loView.GetRowCellValue(1, "Key"))

        ' A right-click on the other section's line on the map, at sample 300 of the route, then Set start.
        Dim loSections As Control = FindByType(Editor, "ucEditorSections")
        Dim loPoint = loFile.CoordinateOnRoute(300)
        loSections.GetType().GetMethod("Map_ContextMenuRequest", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loSections, {loPoint.X, loPoint.Y, lsClicked})
        DirectCast(loSections.GetType().GetProperty("mnuMapSetStart", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loSections), BarItem).PerformClick()
        Pump()

        Dim loStart = Function(asKey As String) CDbl(loView.GetRowCellValue(loView.LocateByValue("Key", asKey), "Start"))
        Assert.Equal(loFile.Distance.GetValue(loFile.Sections(lsClicked).StartIndex), loStart(lsClicked), 2)
        Assert.Equal(loFile.Distance.GetValue(loFile.Sections(lsOther).StartIndex), loStart(lsOther), 2)
    End Sub

    <Fact>
    Public Sub EditorEventsOfTheFileAreEditedAndExported()
        ' Two events as a profiler's reader gives them, of type None, written by the project's writer.
        Dim lsPath As String = WritePpf("run", False, True)
        Dim loRun As DataFile = New DataFileFactory(New DataFileProcessor()).Create(lsPath)
        loRun.EventMarkers.Add(100, "Culvert", eEventType.None)
        loRun.EventMarkers.Add(500, "Bridge", eEventType.None)
        Assert.Equal(1, New PPFWriter().Write(loRun, lsPath))
        Dim loFile As DataFile = OpenProject(lsPath)
        ShowEditor(loFile, "mnuNavEvents")
        Dim loView = Grid("grdEvents")
        Assert.Equal(2, loView.RowCount)

        ' Rename the first event in the grid and move it past the second: it takes its coordinates
        ' on the route to its own row. Then add one and remove the second of the file.
        Assert.True(EditCell(loView, 0, 4, "Culvert 2"))
        Assert.True(EditCell(loView, 0, 1, CDbl(loView.GetRowCellValue(1, "Location")) + 1))
        Dim loMoved As EventMarker = loFile.EventMarkers.Cast(Of EventMarker)().Single(Function(m) m.Text.GetValue() = "Culvert 2")
        Assert.True(loMoved.HasCoordinates)
        Assert.Equal({0.0, loMoved.Latitude.GetValue()}, {CDbl(loView.GetRowCellValue(0, "Latitude")), CDbl(loView.GetRowCellValue(1, "Latitude"))})
        AnswerInput("Sign")
        EditorItem(Languages.Strings.Add).PerformClick()
        Pump()
        loView.FocusedRowHandle = loView.LocateByValue("EventName", "Bridge")
        Dim loEvents As Control = Find(Of DevExpress.XtraGrid.GridControl)(Editor, "grdEvents").Parent
        Dim loMenu = DirectCast(loEvents.GetType().GetField("mnuGrid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loEvents), ContextMenuStrip)
        loMenu.Items.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text = "Remove").PerformClick()
        Pump()

        ' The exported file, read back as the program opens it, holds the changes.
        Dim lsOut As String = Directory.CreateDirectory(Path.Combine(_folder, "out")).FullName
        Assert.True(Workspace.Project.ExportToFiles(lsOut, {loFile.Key.GetValue()}))
        Dim loRead As DataFile = New DataFileFactory(New DataFileProcessor()).Create(Path.Combine(lsOut, loFile.Name & ".ppf"))
        Assert.Equal({"Culvert 2", "Sign"}, loRead.EventMarkers.Cast(Of EventMarker)().Select(Function(m) m.Text.GetValue()).OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub EditorEventTypedAtAPointOfTheRouteLandsThere()
        ' A run with a route whose total section starts 100 samples in, as a cropped run does.
        Dim lsPath As String = WritePpf("run", False, True)
        Dim loRun As DataFile = New DataFileFactory(New DataFileProcessor()).Create(lsPath)
        loRun.Sections.TotalSection.StartIndex = 100
        loRun.CreateDistanceArray()
        loRun.EventMarkers.Add(200, "Culvert", eEventType.None)
        Assert.Equal(1, New PPFWriter().Write(loRun, lsPath))
        Dim loFile As DataFile = OpenProject(lsPath)
        ShowEditor(loFile, "mnuNavEvents")

        ' The longitude and latitude of the route at sample 300 typed into the event's row.
        Dim loPoint = loFile.CoordinateOnRoute(300)
        Assert.True(EditCell(Grid("grdEvents"), 0, 3, Math.Round(loPoint.X, 6)))
        Assert.True(EditCell(Grid("grdEvents"), 0, 2, Math.Round(loPoint.Y, 6)))
        Assert.InRange(loFile.EventMarkers.Cast(Of EventMarker)().Single().PointIndex.GetValue(), 290, 310)
    End Sub

    <Fact>
    Public Sub EditorEventAddedOnTheMapOverAnotherLandsWhereClicked()
        Dim lsPath As String = WritePpf("run", False, True)
        Dim loRun As DataFile = New DataFileFactory(New DataFileProcessor()).Create(lsPath)
        loRun.EventMarkers.Add(100, "Culvert", eEventType.None)
        Assert.Equal(1, New PPFWriter().Write(loRun, lsPath))
        Dim loFile As DataFile = OpenProject(lsPath)
        ShowEditor(loFile, "mnuNavEvents")

        ' A right-click on the map at sample 600 of the route, over the culvert's marker, then Add event.
        Dim loEvents As Control = Find(Of DevExpress.XtraGrid.GridControl)(Editor, "grdEvents").Parent
        Dim loPoint = loFile.CoordinateOnRoute(600)
        Dim lsCulvert As String = loFile.EventMarkers.Cast(Of EventMarker)().Single().Key.GetValue()
        loEvents.GetType().GetMethod("Map_ContextMenuRequest", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loEvents, {loPoint.X, loPoint.Y, lsCulvert})
        AnswerInput("Sign")
        DirectCast(loEvents.GetType().GetField("mnuMapAddEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loEvents), ToolStripMenuItem).PerformClick()
        Pump()
        Assert.InRange(loFile.EventMarkers.Cast(Of EventMarker)().Single(Function(m) m.Text.GetValue() = "Sign").PointIndex.GetValue(), 590, 610)
    End Sub

    <Fact>
    Public Sub ExportAndReportButtonsFollowTheirViewModels()
        OpenProject(WritePpf("run", False))
        Dim laEnabled As New List(Of Boolean)
        OnDialog("FileExport", Sub(aDialog)
                                   laEnabled.Add(Find(Of Button)(aDialog, "btnExportToFiles").Enabled)
                                   Find(Of CheckedListBox)(aDialog, "lboxFiles").SetItemChecked(0, True)
                                   laEnabled.Add(Find(Of Button)(aDialog, "btnExportToFiles").Enabled)
                                   laEnabled.Add(Find(Of Button)(aDialog, "btnExportToProject").Enabled)
                               End Sub)
        Ribbon.Items("mnuSaveExportFiles").PerformClick()

        ' The viewer offers reports of the selected profiles; a report type chosen in a folder that
        ' exists enables Create.
        Workspace.DialogPath = _folder
        DirectCast(Ribbon.Items("btnViewer"), BarButtonItem).Down = True
        Pump()
        Ribbon.Items("btnAll").PerformClick()
        Pump()
        OnDialog("Reporting", Sub(aDialog)
                                  laEnabled.Add(Find(Of Button)(aDialog, "btnCreate").Enabled)
                                  Find(Of ListView)(aDialog, "lvReports").Items(0).Selected = True
                                  laEnabled.Add(Find(Of Button)(aDialog, "btnCreate").Enabled)
                              End Sub)
        Ribbon.Items("tbbReport").PerformClick()
        Assert.Equal({False, True, True, False, True}, laEnabled)
    End Sub

    <Fact>
    Public Sub ClosingANewProjectStaysOpenWhenItsSaveDialogIsCancelled()
        OpenProject(WritePpf("run", False))
        OnDialog("MessageBoxEx", Sub(aDialog) Find(Of Button)(aDialog, Nothing).Parent.Controls.OfType(Of Button)().First(Function(b) b.DialogResult = DialogResult.Yes).PerformClick())
        OnDialog("DialogForm", Sub(aDialog) aDialog.DialogResult = DialogResult.Cancel)
        _form.Close()
        Pump()
        Assert.False(_form.IsDisposed)
        Assert.NotNull(Workspace.Project)
    End Sub

    <Fact>
    Public Sub EditorSectionIsSavedWithTheProjectAndReadBack()
        ShowEditor(OpenProject(WritePpf("run", False)), "mnuNavSections")

        AnswerInput("Bridge deck")
        EditorItem(Languages.Strings.SectionsAdd).PerformClick()
        Pump()

        Dim lsProject As String = Path.Combine(_folder, "sections.pvp")
        Assert.True(_workspace.SaveProject(lsProject))
        _workspace.CloseProject()
        Assert.True(_workspace.CreateProject(lsProject))
        Dim loSection As Section = Workspace.Project.Files.First().Sections.Cast(Of Section)().Single(Function(s) s.Name = "Bridge deck")
        Assert.Equal(Workspace.Project.Files.First().Sections.TotalSection.StopIndex, loSection.StopIndex)
    End Sub

    <Fact>
    Public Sub EditorInformationCentreProfileReachesTheViewerAndIsSaved()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        ShowEditor(loFile, "mnuNavInfo")

        ' The list holds No selection and the file's two profiles; the user picks the second.
        Dim loCenter As DXComboBox3 = Find(Of DXComboBox3)(Editor, "ddCenterProfile")
        Assert.Equal(3, loCenter.Properties.Items.Count)
        Dim loProfile As Profile = loFile.Profiles.Cast(Of Profile)().Last()
        loCenter.SetCurrentItem(loProfile.Key)
        Pump()
        Assert.Equal(CInt(eChannelType.Center), loProfile.Type.GetValue())
        Assert.Contains(Languages.Strings.CenterProfile, loFile.DataHistory.GetValue())

        ' The viewer's Center button selects the profile.
        DirectCast(Ribbon.Items("btnViewer"), BarButtonItem).Down = True
        Pump()
        Ribbon.Items("btnCenter").PerformClick()
        Pump()
        Assert.True(Workspace.Project.Viewer.SelectedProfiles.Contains(loFile.Key.GetValue(), loProfile.Key))

        Dim lsProject As String = Path.Combine(_folder, "information.pvp")
        Assert.True(_workspace.SaveProject(lsProject))
        _workspace.CloseProject()
        Assert.True(_workspace.CreateProject(lsProject))
        Assert.Equal(CInt(eChannelType.Center), Workspace.Project.Files.First().Profiles(loProfile.Key).Type.GetValue())
    End Sub

    <Fact>
    Public Sub EditorInformationPropertyButtonsDoNothingWithNoFile()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        ShowEditor(loFile, "mnuNavInfo")
        Find(Of DXComboBox3)(Editor, "ddFile").SetCurrentItem(String.Empty)
        Pump()

        EditorItem(Languages.Strings.AddProperty).PerformClick()
        EditorItem(Languages.Strings.RemoveProperty).PerformClick()
        Pump()
        Assert.False(loFile.Metadata.Contains(1024))
    End Sub

    <Fact>
    Public Sub EditorEventIsAddedAndRemoved()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        ShowEditor(loFile, "mnuNavEvents")

        AnswerInput("Culvert")
        EditorItem(Languages.Strings.Add).PerformClick()
        Pump()
        Assert.Equal("Culvert", loFile.EventMarkers.Cast(Of EventMarker)().Single().Text.GetValue())

        ' The grid's menu removes the selected event.
        Dim loView = DirectCast(Find(Of DevExpress.XtraGrid.GridControl)(Editor, "grdEvents").MainView, DevExpress.XtraGrid.Views.Grid.GridView)
        loView.SelectRow(0)
        Dim loEvents As Control = Find(Of DevExpress.XtraGrid.GridControl)(Editor, "grdEvents").Parent
        Dim loMenu = DirectCast(loEvents.GetType().GetField("mnuGrid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loEvents), ContextMenuStrip)
        loMenu.Items.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text = "Remove").PerformClick()
        Pump()
        Assert.Empty(loFile.EventMarkers)
    End Sub

    <Fact>
    Public Sub EditorFilterRunsOnTheFileProfiles()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        loFile.EventMarkers.Add(100, "Culvert", eEventType.None)
        ShowEditor(loFile, "mnuNavFiltering")

        Find(Of DevExpress.XtraEditors.SimpleButton)(Editor, "btnFilter").PerformClick()
        Pump()

        Assert.True(Workspace.Project.Editor.Filtered)
        Assert.Equal(loFile.Profiles.Count, Workspace.Project.Editor.FilteredProfiles.Count)
        Assert.True(Find(Of DevExpress.XtraEditors.SimpleButton)(Editor, "btnSave").Enabled)
        ' The chart marks the file's one event once, and not at all once events are hidden
        Dim loView As Control = FindByType(Editor, "ucEditorFilter")
        Dim loLabels = Find(Of LORDATIX.UI.Win.ChartEx)(loView).ChartLabels.LabelsCollection
        Assert.Equal(1, loLabels.Count)
        Workspace.Project.ShowEvents.SetValue(False)
        loView.GetType().GetMethod("UpdateData").Invoke(loView, Nothing)
        Assert.Equal(0, loLabels.Count)
    End Sub

    <Fact>
    Public Sub EditorJointsAreFoundAndShown()
        Dim loFile As DataFile = OpenProject(WritePpf("slabs", True))
        ShowEditor(loFile, "mnuNavJoints")

        Find(Of Button)(Editor, "btnFindJoints").PerformClick()
        Pump()

        Dim liJoints As Integer = loFile.Profiles.Cast(Of Profile)().First().Joints.Count
        Assert.InRange(liJoints, 10, 15)
        Assert.Equal(liJoints, Find(Of DataGridView)(Editor, "grdJoints").Rows.Count)
    End Sub

    <Fact>
    Public Sub ScreenerRunsOnAProfileAndShowsItsResults()
        OpenProject(WritePpf("run", False))
        Workspace.Project.SelectedAnalysis.SetValue(eAnalysisType.Screener)
        DirectCast(Ribbon.Items("btnAnalysis"), BarButtonItem).Down = True
        Pump()
        Dim loScreener As Control = _form.Controls.Find((CInt(eProjectView.Analysis) + CInt(eAnalysisType.Screener)).ToString(Globalization.CultureInfo.InvariantCulture), True).Single()
        Assert.True(loScreener.Visible)

        Ribbon.Items("btnAll").PerformClick()
        Pump()
        Find(Of DevExpress.XtraEditors.SimpleButton)(loScreener, "btnAnalyze").PerformClick()

        ' The results view lists the file with its summary.
        Dim loResults As TreeView = Find(Of TreeView)(loScreener, "tvResults")
        WaitFor(Function() loResults.Visible AndAlso loResults.Nodes.Count = 1)
        Assert.Equal("Summary", loResults.Nodes(0).Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub HomeListsTheClosedProjectAndItsLinkReopensIt()
        OpenProject(WritePpf("run", False))
        Dim lsProject As String = Path.Combine(_folder, "home.pvp")
        Assert.True(_workspace.SaveProject(lsProject))

        Ribbon.Items("tbbCloseProject").PerformClick()
        WaitFor(Function() Workspace.Project Is Nothing)
        Pump()

        Dim loHome As Control = FindByType(_form, "ucHome")
        Assert.True(loHome.Visible)
        Dim loLink As LinkLabel = Find(Of FlowLayoutPanel)(loHome, "pnlRecentProjects").Controls.OfType(Of LinkLabel)().First()
        Assert.Equal("home", loLink.Text)
        ' A left click on the link, as the user gives it.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loLink, {New LinkLabelLinkClickedEventArgs(loLink.Links(0), MouseButtons.Left)})
        WaitFor(Function() Workspace.Project IsNot Nothing AndAlso Not loHome.Visible)
        Assert.Equal(lsProject, Workspace.Project.Filename)
        Assert.Single(Workspace.Project.Files)
    End Sub

    <Fact>
    Public Sub FileRemovedInTheViewerLeavesTheProjectAndTheViewer()
        Assert.True(_workspace.CreateProject())
        Assert.True(_workspace.AddFiles({WritePpf("first", False), WritePpf("second", True)}).Result.All(Function(r) r.Success))
        _workspace.NotifyLoad()
        Pump()
        Assert.Equal(4, ProfileRows(eAnalysisType.OWL))

        Dim loProfile As Control = FindByType(_form, "ucViewerProfile")
        Dim loList As Control = loProfile.Parent
        DirectCast(loProfile.GetType().GetProperty("mnuFileRemove", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loProfile), BarItem).PerformClick()
        Pump()

        Assert.Single(Workspace.Project.Files)
        Assert.DoesNotContain(loProfile, loList.Controls.Cast(Of Control)())
        Assert.Equal(2, ProfileRows(eAnalysisType.OWL))
    End Sub

    <Fact>
    Public Sub OwlListsTheProfilesOfFilesAddedToAnOpenProject()
        Assert.True(_workspace.CreateProject())
        _workspace.NotifyLoad()
        Pump()

        Assert.True(_workspace.AddFiles({WritePpf("first", False), WritePpf("second", True)}).Result.All(Function(r) r.Success))
        Pump()

        Assert.Equal(4, ProfileRows(eAnalysisType.OWL))
    End Sub

    <Fact>
    Public Sub ViewerAndContinuousRideQualityShowAFileWithGps()
        OpenProject(WritePpf("gps", False, True))
        Assert.True(Workspace.Project.Files.First().HasRoute)

        ' The viewer draws the ticked profile.
        DirectCast(Ribbon.Items("btnViewer"), BarButtonItem).Down = True
        Pump()
        Dim loViewer As ucViewer = Find(Of ucViewer)(_form)
        Find(Of DevExpress.XtraEditors.CheckEdit)(loViewer).Checked = True
        Pump()
        Assert.NotEmpty(Find(Of LORDATIX.UI.Win.ChartEx)(loViewer).ChartGroups.Group0.ChartData.SeriesList)

        ' Ride quality, switched to Continuous and run on every profile, draws its chart and table.
        Workspace.Project.SelectedAnalysis.SetValue(eAnalysisType.RideQuality)
        DirectCast(Ribbon.Items("btnAnalysis"), BarButtonItem).Down = True
        Pump()
        Dim loRQ As Control = _form.Controls.Find((CInt(eProjectView.Analysis) + CInt(eAnalysisType.RideQuality)).ToString(Globalization.CultureInfo.InvariantCulture), True).Single()
        Find(Of DXComboBox3)(loRQ, "ddAnalysisType").SetCurrentItem(CInt(Analyses.RQ.RQIntervalType.eRQIntervalType.Continuous))
        Pump()
        Ribbon.Items("btnAll").PerformClick()
        Pump()
        Find(Of DevExpress.XtraEditors.SimpleButton)(loRQ, "btnAnalyze").PerformClick()
        WaitFor(Function() Find(Of LORDATIX.UI.Win.ChartEx)(loRQ).ChartGroups.Group0.ChartData.SeriesList.Count > 0)
        Assert.IsType(Of DataTable)(Find(Of DXGridEx)(loRQ).DataSource)
    End Sub

    <Fact>
    Public Sub SmoothnessFileIsTickedInTheProfileSelector()
        Dim loFile As DataFile = OpenProject(WritePpf("run", False))
        Workspace.Project.SelectedAnalysis.SetValue(eAnalysisType.SmoothnessAssurance)
        DirectCast(Ribbon.Items("btnAnalysis"), BarButtonItem).Down = True
        Pump()
        Dim loSelector As Control = Find(Of Control)(_form.Controls.Find((CInt(eProjectView.Analysis) + CInt(eAnalysisType.SmoothnessAssurance)).ToString(Globalization.CultureInfo.InvariantCulture), True).Single(), "ucProfiles")

        ' A click on the file's tick: the grid posts it while the selector's handler refreshes the grid.
        Dim loTable As DataGridView = Find(Of DataGridView)(loSelector)
        Dim liColumn As Integer = loTable.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.DataPropertyName = "ProfileSelected").Index
        loTable.CurrentCell = loTable(liColumn, 0)
        GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loTable, {New DataGridViewCellMouseEventArgs(liColumn, 0, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))})
        Pump()

        Assert.Equal(loFile.Key.GetValue(), Workspace.Project.Analyses(eAnalysisType.SmoothnessAssurance).SelectedProfiles.Single().FileKey.GetValue())
    End Sub

End Class

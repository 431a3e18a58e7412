Imports System.Net.Http
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraBars.Ribbon
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports RalteDex.Maps.Azure.Route
Imports Xunit
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Maps.Route
Imports ZaldaTix.WinForms
Imports ZaldaTix.Wpf

''' <summary>
''' The Windows Forms screens (030 on 013), each made with the services the program registers
''' for it and shown on a form: as a content view on the ribbon with an open project, or as a
''' dialog. Most screens are Friend, so they are made by name.
''' </summary>
<Collection("Workspace")>
Public Class FrontEndTests

    Private Shared ReadOnly Processor As New DataFileProcessor()
    Private Shared ReadOnly FileFactory As New DataFileFactory(Processor)
    Private Shared ReadOnly Projects As New ProjectFactory(FileFactory, New EditorFactory(FileFactory,
        New AzureRouteBuilder(New AzureRouteService(New HttpClient()), New SnapToRoadsService(New HttpClient()), New RouteExtender()),
        New JointDetection()))
    Private Shared ReadOnly Space As New Workspace(Projects)
    Private Shared ReadOnly Writer As New WriterHelpers(Processor)
    Private Shared ReadOnly Exporter As New ProjectExporter(Projects)
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Shared Sub New()
        ' As Program sets it; with no listener the activities are Nothing.
        TelemetryUtils.Instrumentation = New Instrumentation(Microsoft.Extensions.Logging.Abstractions.NullLoggerFactory.Instance, New Diagnostics.ActivitySource("FrontEndTests"))
    End Sub

    Private Shared Function Create(asType As String, ParamArray aoArgs() As Object) As Object
        Dim loType = GetType(ViewFactory).Assembly.GetType("ZaldaTix.WinForms." & asType, True)
        Return Activator.CreateInstance(loType, Flags, Nothing, aoArgs, Nothing)
    End Function

    ''' <summary>As the main form shows a view: added, initialized on its ribbon, filled, shown; then aoUse, if given, works on it.</summary>
    Private Shared Sub ShowView(aoView As IContentControl, Optional aoUse As Action = Nothing)
        Space.CreateProject()
        Using loForm As New frmMain(Processor, New ViewFactory(New ucViewer(Processor), New ucEditor(Writer, Exporter, Space)), New FileExportFactory(Exporter), Space)
            Dim loRibbon = CType(GetType(frmMain).GetProperty("RibbonControl", Flags).GetValue(loForm), RibbonControl)
            loForm.ShowInTaskbar = False
            ' The welcome dialog and the command-line import of Shown belong to the program's start.
            RemoveHandler loForm.Shown, CType([Delegate].CreateDelegate(GetType(EventHandler), loForm, GetType(frmMain).GetMethod("frmMain_Shown", Flags)), EventHandler)
            aoView.Dock = DockStyle.Fill
            loForm.Controls.Add(aoView)
            loForm.Show()
            aoView.Initialize(loRibbon)
            aoView.UpdateData()
            aoView.Show(loRibbon)
            Application.DoEvents()
            aoUse?.Invoke()
        End Using
    End Sub

    Private Shared Sub ShowDialog(aoForm As Form)
        Using aoForm
            aoForm.ShowInTaskbar = False
            aoForm.Show()
            Application.DoEvents()
            aoForm.Close()
        End Using
    End Sub

    <Theory>
    <InlineData("ucAFMMain")>
    <InlineData("ucAPSMain")>
    <InlineData("ucAnalysisPB")>
    <InlineData("ucAnalysisPGMain")>
    <InlineData("ucAnalysisPSDMain")>
    <InlineData("ucAnalysisRQMain")>
    <InlineData("ucAnalysisRSEMain")>
    <InlineData("ucPCMain")>
    <InlineData("ucSAMMain")>
    <InlineData("ucOWLMain")>
    Public Sub AnalysisScreenShows(asType As String)
        ShowView(CType(Create(asType), IContentControl))
    End Sub

    <Fact>
    Public Sub TypedAnalysisFieldKeepsTheFocus()
        ' Each edit refreshes the screen, and with it the ribbon; the next key goes to the same field.
        Dim loView = CType(Create("ucAPSMain"), Control)
        ShowView(CType(loView, IContentControl),
                 Sub()
                     Dim loBox As Control = loView.Controls.Find("txtMaxOffset", True).Single()
                     Assert.True(loBox.Focus())
                     loBox.Text = "3"
                     Application.DoEvents()
                     Assert.True(loBox.Focused)
                 End Sub)
    End Sub

    <Fact>
    Public Sub EmptiedStraightedgeBoxKeepsTheStoredLength()
        ' The user deletes the length before typing a new one; the empty box is no number.
        Dim loView = CType(Create("ucAnalysisRSEMain"), Control)
        ShowView(CType(loView, IContentControl),
                 Sub()
                     Dim loAnalysis = CType(Workspace.Project.Analyses(eAnalysisType.RollingStraightedge), Common.Analyses.RSE.Analysis)
                     Dim lfLength As Single = loAnalysis.StraightedgeLength.GetValue()
                     loView.Controls.Find("txtStraightedgeLength", True).Single().Text = ""
                     Assert.Equal(lfLength, loAnalysis.StraightedgeLength.GetValue())
                 End Sub)
    End Sub

    <Fact>
    Public Sub AlignmentAnalyzeIsOffUntilTheRunningAnalysisEnds()
        ' A basis and a later run; a second click while the first analysis runs would start another on the same analysis.
        Dim loView = CType(Create("ucAPSMain"), Control)
        ShowView(CType(loView, IContentControl),
                 Sub()
                     For liShift As Integer = 0 To 1
                         Dim lsPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Alignment" & Guid.NewGuid().ToString("N") & ".erd")
                         System.IO.File.WriteAllLines(lsPath, {"ERDFILEV2.00", "2,1000,1,1,5,0.25", "UNITSNAM IN", "XUNITS   FT", "SHORTNAMLElev   RElev   ", "TITLE    Run", "END"}.Concat(
                             Enumerable.Range(liShift * 8, 1000).Select(Function(i) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.0000} {1:0.0000}", Math.Sin(i / 40.0) * 0.3 + (i Mod 7) * 0.01, Math.Sin(i / 55.0) * 0.25))))
                         Workspace.Project.AddFiles({lsPath})
                         System.IO.File.Delete(lsPath)
                     Next
                     Dim loAnalysis = CType(Workspace.Project.Analyses(eAnalysisType.APS), Common.Analyses.APS.Analysis)
                     loAnalysis.AddSelectionAll(Workspace.Project.Files)
                     loAnalysis.SelectedProfiles.First().IsReference.SetValue(True)
                     CType(loView, IContentControl).UpdateData()
                     Dim loAnalyze As Control = loView.Controls.Find("btnAnalyze", True).Single()
                     Assert.True(loAnalyze.Enabled)
                     loView.GetType().GetMethod("btnAnalyze_Click", Flags).Invoke(loView, {loAnalyze, EventArgs.Empty})
                     Assert.False(loAnalyze.Enabled AndAlso loView.FindForm().Enabled)
                     Dim ldUntil As Date = Date.Now.AddSeconds(20)
                     Do While Not (loAnalysis.Analyzed AndAlso loView.FindForm().Enabled) AndAlso Date.Now < ldUntil
                         Application.DoEvents()
                     Loop
                     Assert.True(loAnalysis.Analyzed)
                 End Sub)
    End Sub

    <Fact>
    Public Sub WheelOffsetsOkStoresTwoWheelsAnOffset()
        Space.CreateProject()
        Dim loAnalysis = CType(Workspace.Project.Analyses(eAnalysisType.Profilograph), Common.Analyses.PG.Analysis)
        Using loForm = CType(Create("frmWheelOffsets", loAnalysis), Form)
            loForm.ShowInTaskbar = False
            loForm.Show()
            Application.DoEvents()
            loForm.GetType().GetMethod("btnOK_Click", Flags).Invoke(loForm, {loForm, EventArgs.Empty})
        End Using
        Assert.Equal(loAnalysis.WheelOffsets.Length * 2, loAnalysis.WheelCount.GetValue())
    End Sub

    <Fact>
    Public Sub ZoomedChartStopsAtItsStartOnKeyAndPan()
        ' An analysis fills the panel's chart and resets its history; the 0.1 km scale then shows
        ' the start. Left there, and a right-drag pan towards the start, leave the scroll bar at 0.
        Space.CreateProject()
        Using loForm As New Form() With {.ShowInTaskbar = False, .Size = New Drawing.Size(800, 500)}
            Dim loPanel = CType(Create("ucChart"), Control)
            Dim loChart = CType(loPanel.GetType().GetProperty("Chart", Flags).GetValue(loPanel), LORDATIX.UI.Win.ChartEx)
            Dim loScroll = CType(loPanel.GetType().GetField("_scrollX", Flags).GetValue(loPanel), ScrollBar)
            loPanel.Dock = DockStyle.Fill
            loForm.Controls.Add(loPanel)
            loForm.Show()
            Dim loSeries = loChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.X.CopyDataIn(New Double() {0, 5000, 10000})
            loSeries.Y.CopyDataIn(New Double() {0, 1, 0})
            Application.DoEvents()
            loPanel.GetType().GetMethod("UpdateDefaultAxisRanges", Flags).Invoke(loPanel, {True})
            Dim loMenu = CType(loPanel.GetType().GetProperty("mnuScale", Flags).GetValue(loPanel), ToolStrip)
            GetType(ToolStrip).GetMethod("OnItemClicked", Flags).Invoke(loMenu, {New ToolStripItemClickedEventArgs(loMenu.Items(0))})
            Application.DoEvents()
            Assert.True(loChart.ChartArea.AxisX.Max < 10000)
            GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(loChart, {New KeyEventArgs(Keys.Left)})
            Assert.Equal(0, loScroll.Value)
            ' From the middle of the plot, half its width to the right: half the view towards the start.
            Dim liX As Integer = loChart.Width \ 2, liY As Integer = loChart.Height \ 2
            Dim liTo As Integer = liX + loChart.ChartArea.PlotArea.Size.Width \ 2
            GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(loChart, {New MouseEventArgs(MouseButtons.Right, 1, liX, liY, 0)})
            GetType(Control).GetMethod("OnMouseMove", Flags).Invoke(loChart, {New MouseEventArgs(MouseButtons.Right, 0, liTo, liY, 0)})
            GetType(Control).GetMethod("OnMouseUp", Flags).Invoke(loChart, {New MouseEventArgs(MouseButtons.Right, 1, liTo, liY, 0)})
            Assert.Equal(0, loScroll.Value)
        End Using
    End Sub

    ''' <summary>
    ''' Draws both synced charts of the view over 0-800 with their history reset, as the views do,
    ''' then drag-zooms the lower one from its middle over a fortieth of its plot; both show the
    ''' dragged range.
    ''' </summary>
    Private Shared Sub DragZoomOnTheLowerChartShowsTheRangeOnBoth(aoView As Control, ParamArray asCharts() As String)
        Dim loCharts As New List(Of LORDATIX.UI.Win.ChartEx)
        For Each lsName As String In asCharts
            Dim loPanel As Object = aoView.GetType().GetProperty(lsName, Flags).GetValue(aoView)
            Dim loChart = CType(loPanel.GetType().GetProperty("Chart", Flags).GetValue(loPanel), LORDATIX.UI.Win.ChartEx)
            Dim loSeries = loChart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            loSeries.X.CopyDataIn(New Double() {0, 400, 800})
            loSeries.Y.CopyDataIn(New Double() {0, 1, 0})
            loChart.ChartArea.AxisX.SetMinMax(0, 800)
            loPanel.GetType().GetMethod("ResetZoomHistory", Flags).Invoke(loPanel, {0.0, 800.0})
            loCharts.Add(loChart)
        Next
        Application.DoEvents()
        Dim loLower = loCharts(1)
        Dim liFrom As Integer = loLower.Width \ 2, liY As Integer = loLower.Height \ 2
        Dim liTo As Integer = liFrom + loLower.ChartArea.PlotArea.Size.Width \ 40
        GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(loLower, {New MouseEventArgs(MouseButtons.Left, 1, liFrom, liY - 20, 0)})
        GetType(Control).GetMethod("OnMouseMove", Flags).Invoke(loLower, {New MouseEventArgs(MouseButtons.Left, 0, liTo, liY + 20, 0)})
        GetType(Control).GetMethod("OnMouseUp", Flags).Invoke(loLower, {New MouseEventArgs(MouseButtons.Left, 1, liTo, liY + 20, 0)})
        Assert.InRange(loLower.ChartArea.AxisX.Min, 300.0, 500.0)
        Assert.Equal(loCharts(0).ChartArea.AxisX.Min, loLower.ChartArea.AxisX.Min, 6)
        Assert.Equal(loCharts(0).ChartArea.AxisX.Max, loLower.ChartArea.AxisX.Max, 6)
    End Sub

    <Fact>
    Public Sub FirstZoomOnTheLowerSyncedChartShowsTheDraggedRangeOnBoth()
        ' Curl and warp: both charts drawn over 0-800 with their history reset, as DrawCharts does,
        ' then a drag-zoom on the pseudo-gradient chart from its middle over a fortieth of its plot,
        ' deeper than the profile chart's scroll bar reaches before its first zoom.
        Space.CreateProject()
        Using loForm As New Form() With {.ShowInTaskbar = False, .Size = New Drawing.Size(800, 700)}
            Dim loView = CType(Create("Analyses.CW.PseudeoGradientsV"), Control)
            loView.Dock = DockStyle.Fill
            loForm.Controls.Add(loView)
            loForm.Show()
            DragZoomOnTheLowerChartShowsTheRangeOnBoth(loView, "ProfileChart", "PsgChart")
        End Using
    End Sub

    <Fact>
    Public Sub OwlComparisonZoomShowsTheDraggedRangeOnBoth()
        ' OWL results with the comparison shown: both charts over 0-800, then a drag-zoom on the
        ' comparison (the lower chart) from its middle over a fortieth of its plot.
        Space.CreateProject()
        CType(Workspace.Project.Analyses(eAnalysisType.OWL), Common.Analyses.OWL.Analysis).ShowComparison.SetValue(True)
        Using loForm As New Form() With {.ShowInTaskbar = False, .Size = New Drawing.Size(800, 700)}
            Dim loView = CType(Create("ucOWLResults"), IContentControl)
            loView.Dock = DockStyle.Fill
            loForm.Controls.Add(loView)
            loForm.Show()
            loView.UpdateData()
            For Each lsName As String In {"chartContinuous", "chartComparison"}
                Dim loPanel As Object = loView.GetType().GetProperty(lsName, Flags).GetValue(loView)
                loPanel.GetType().GetProperty("InteractionEnabled").SetValue(loPanel, True)
            Next
            DragZoomOnTheLowerChartShowsTheRangeOnBoth(loView, "chartContinuous", "chartComparison")
        End Using
    End Sub

    <Fact>
    Public Sub OwlGrindingDropsTheWimChartOnceItsResultsAreGone()
        ' The WIM chart was shown; the data update leaves no results, so its button is hidden.
        Space.CreateProject()
        Using loForm As New Form() With {.ShowInTaskbar = False}
            Dim loView = CType(Create("OwlGrindingV"), IContentControl)
            loForm.Controls.Add(loView)
            loForm.Show()
            Dim loWim = CType(loView.GetType().GetProperty("tsbWimChart", Flags).GetValue(loView), ToolStripButton)
            loView.GetType().GetField("_SelectedView", Flags).SetValue(loView, 2)
            loWim.Checked = True
            loView.UpdateData()
            Assert.False(loWim.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub ProfileSelectorStaysInItsScreenInALargerFont()
        ' Program gives the suite a larger font than the designers' and the screen scales to it;
        ' the selector keeps to its panel, so its grid's scroll bar stays in sight.
        Using loForm As New Form() With {.ShowInTaskbar = False, .Size = New Drawing.Size(1000, 600)}
            loForm.Font = New Drawing.Font(loForm.Font.FontFamily, 11)
            Dim loView = CType(Create("ucAnalysisPB"), Control)
            Dim loSelector As Control = loView.Controls.Find("ucProfiles", True).Single()
            loView.Dock = DockStyle.Fill
            loForm.Controls.Add(loView)
            loForm.Show()
            Application.DoEvents()
            Assert.Equal(loSelector.Parent.ClientSize.Width, loSelector.Right)
        End Using
    End Sub

    <Fact>
    Public Sub HomeViewerAndEditorViewsShow()
        ShowView(CType(Create("ucHome", Space, Processor), IContentControl))
        ShowView(New ucViewer(Processor))
        ShowView(New ucEditor(Writer, Exporter, Space))
        ShowView(CType(Create("ucEditorEvents"), IContentControl))
        ShowView(CType(Create("ucEditorSections", Writer, Exporter), IContentControl))
        ShowView(CType(Create("ucEditorFilter"), IContentControl))
    End Sub

    <Fact>
    Public Sub HomeNoNewsLabelIsTallEnoughForItsText()
        ' The label is 4 points above the main form's font (the message-box font, as Program sets it);
        ' a line taller than its label is not drawn under Mono.
        Using loForm As New Form With {.Font = Drawing.SystemFonts.MessageBoxFont, .ShowInTaskbar = False}
            Dim loHome = CType(Create("ucHome", Space, Processor), Control)
            loForm.Controls.Add(loHome)
            loForm.Show()
            loHome.GetType().GetMethod("LoadNews", Flags).Invoke(loHome, Nothing)
            Dim loLabel As Control = loHome.Controls.Find("pnlNews", True)(0).Controls(0).Controls(0)
            Assert.Equal(ZaldaTix.Languages.Strings.NoNews, loLabel.Text)
            Assert.True(loLabel.Height >= loLabel.Font.Height)
        End Using
    End Sub

    <Fact>
    Public Sub HomeClearStaysOnForARecoveryFileAfterAHideAndShow()
        Dim lsRecent = Workspace.Options.RecentProjects.ToList()
        Dim lsFile = System.IO.Path.Combine(Workspace.AutoRecoveryPath, "7_Road.pvpar")
        System.IO.File.WriteAllText(lsFile, "")
        Workspace.Options.RecentProjects.Clear()
        Try
            Dim loHome = CType(Create("ucHome", Space, Processor), IContentControl)
            ShowView(loHome, Sub()
                                 loHome.Hide()
                                 loHome.Show(Nothing)
                                 Assert.True(CType(loHome.GetType().GetProperty("tbbClear", Flags).GetValue(loHome), DevExpress.XtraBars.BarButtonItem).Enabled)
                             End Sub)
        Finally
            System.IO.File.Delete(lsFile)
            lsRecent.ForEach(AddressOf Workspace.Options.RecentProjects.Add)
        End Try
    End Sub

    <Fact>
    Public Sub NewsItemWithAOneDigitDayShowsItsTitleLinkAndDate()
        Dim loDoc As New Xml.XmlDocument
        loDoc.LoadXml("<item><title>Road day</title><link>https://news.example/a</link><pubDate>Mon, 1 Jan 2024 10:00:00 GMT</pubDate></item>")
        Using loItem = CType(Create("ucNewsItem", loDoc.DocumentElement, "?c=1"), Control)
            Dim loTitle = CType(loItem.Controls.Find("lnkTitle", True)(0), LinkLabel)
            Assert.Equal("Road day", loTitle.Text)
            Assert.Equal("https://news.example/a?c=1", loTitle.Links(0).LinkData)
            Assert.Equal(New Date(2024, 1, 1).ToLongDateString(), loItem.Controls.Find("lblDate", True)(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsOkIsOffOnceEveryAnalysisIsUnchecked()
        Using loForm = CType(Create("frmOptions"), Form)
            loForm.ShowInTaskbar = False
            loForm.Show()
            Dim loList = CType(loForm.Controls.Find("lboxSelectedAnalyses", True)(0), CheckedListBox)
            ' ItemCheck comes before the check changes; the list and OK follow the change itself.
            For Each lbChecked As Boolean In {True, False}
                For liIndex As Integer = 0 To loList.Items.Count - 1
                    loList.SetItemChecked(liIndex, lbChecked)
                Next
            Next
            Application.DoEvents()
            Assert.Equal(0, CType(loForm.Controls.Find("ddDefaultAnalysis", True)(0), DXComboBox3).Properties.Items.Count)
            Assert.False(loForm.Controls.Find("btnOK", True)(0).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DialogsShow()
        Space.CreateProject()
        Dim loExports As New FileExportFactory(Exporter)
        ShowDialog(CType(Create("frmOptions"), Form))
        ShowDialog(CType(Create("frmImportFiles", New String() {}, Processor), Form))
        ShowDialog(CType(GetType(FileExportFactory).GetMethod("CreateView", Flags).Invoke(loExports, {Workspace.Project.Files}), Form))
        ' The report button is offered on the viewer and the analyses; here the viewer is open.
        Workspace.Project.CurrentView.SetValue(eProjectView.Viewer)
        ShowDialog(CType(Create("Reporting", Create("ReportingVM", Workspace.Project)), Form))
        ShowDialog(CType(Create("AnalysisTemplatesUI", Create("AnalysisTemplatesVM")), Form))
    End Sub

    <Fact>
    Public Sub ImportWizardAllowsNextOnceTheShownSettingsAreShared()
        Dim lsFolder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ImportWizard" & Guid.NewGuid().ToString("N"))
        System.IO.Directory.CreateDirectory(lsFolder)
        Dim lsFiles As String() = {System.IO.Path.Combine(lsFolder, "a.txt"), System.IO.Path.Combine(lsFolder, "b.txt")}
        For Each lsFile As String In lsFiles
            System.IO.File.WriteAllLines(lsFile, {"0.1,0.2", "0.3,0.4"})
        Next
        Using loForm As Form = CType(Create("frmImportFiles", lsFiles, Processor), Form)
            loForm.ShowInTaskbar = False
            loForm.Show()
            Application.DoEvents()
            Dim loFind = Function(asName As String) loForm.Controls.Find(asName, True)(0)
            ' The shown file gets an interval and units; the other has none, so Next stays off.
            loFind("txtSampleInterval").Text = "0.25"
            CType(loFind("ddSampleIntervalUnit"), DXComboBox3).SetCurrentItem(LORDATIX.Units.eUnit.Meters)
            CType(loFind("ddElevationUnit"), DXComboBox3).SetCurrentItem(LORDATIX.Units.eUnit.Millimeters)
            Dim loPage = CType(loFind("pgInputs"), DevExpress.XtraWizard.WizardPage)
            Assert.False(loPage.AllowNext)
            ' Shared settings are copied to every file, so the shown ones are enough.
            CType(loFind("chkUseSameSettings"), CheckBox).Checked = True
            Assert.True(loPage.AllowNext)
        End Using
        System.IO.Directory.Delete(lsFolder, True)
    End Sub

End Class

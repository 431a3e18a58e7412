' Hosts a C1Chart with a toolbar, two scroll bars and a zoom history, and lets the host
' synchronize, rescale and print the chart through events. Zoom rectangles, the distance-scale
' menu, ResetZoomHistory and UpdateDefaultAxisRanges all go through AddZoomLevel, which appends a
' ZoomLevel to _zoomLevels and applies it with ZoomTo. Entry 0 holds the full view: later zooms
' are clamped to it, and scroll positions are measured from its edges in tenths of the current
' view width. EnableControls follows each history change so the buttons, scale menu entries and
' scroll bars match _zoomLevel. Programmatic toggle changes push onto a suspension stack so their
' CheckedChanged handlers can tell them apart from user clicks.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common.Application
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Reflection
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucChart
    ''' <summary>
    ''' One entry of the zoom history: axis bounds plus the X and Y spans, which are computed once
    ''' in the constructor and stay unchanged if the Min/Max fields are assigned later, as
    ''' UpdateDefaultAxisRanges does for entry 0.
    ''' </summary>
    Private NotInheritable Class ZoomLevel

        Public MinX As Double
        Public MaxX As Double
        Public MinY As Double
        Public MaxY As Double
        Public WidthX As Double
        Public WidthY As Double

        Friend Sub New(ByVal xMin As Double, ByVal xMax As Double, ByVal yMin As Double, ByVal yMax As Double)

            Me.MinX = xMin
            Me.MaxX = xMax
            Me.MinY = yMin
            Me.MaxY = yMax
            Me.WidthX = xMax - xMin
            Me.WidthY = yMax - yMin

        End Sub

    End Class

    ''' <summary>
    ''' Backs AllowAnnotations; when True, ZoomTo and printing format the axis annotations after
    ''' changing ranges.
    ''' </summary>
    Private _updateAnnotations As Boolean = True
    Private _allowSynchronization As Boolean
    Private _allowLogScale As Boolean
    Private _allowZoom As Boolean = True
    ''' <summary>
    ''' Index into _zoomLevels of the view now shown; 0 is the full view, and any other value means
    ''' zoomed in, which enables the scroll bars, arrow keys and right-button panning.
    ''' </summary>
    Private _zoomLevel As Integer
    ''' <summary>
    ''' Set by a left-button press in the plot area and consumed by the next Transform event, which
    ''' turns the dragged rectangle into a zoom level.
    ''' </summary>
    Private _selectingZoomArea As Boolean
    ''' <summary>
    ''' True from a right-button press made while zoomed in until its release; meanwhile each
    ''' Transform event resyncs the scroll bars to the panned ranges.
    ''' </summary>
    Private _zoomPanMode As Boolean
    Private _cursorSelect As Cursor
    Private _zoomLevels As New List(Of ZoomLevel)
    ''' <summary>
    ''' Seeded with True so Peek works before any suspension; SetSuspendSelectionChangedEvent(False)
    ''' pushes and SetSuspendSelectionChangedEvent(True) pops, so calls must come in pairs, and an
    ''' unpaired pop would empty the stack and make AreNewEventSelectedValues throw.
    ''' </summary>
    Private _suspendSelectionChangedEventStack As New Stack(Of Boolean)(New Boolean() {True})

    ''' <summary>
    ''' Notifications for the host: SyncChanged and LogScaleChanged follow the toolbar toggles,
    ''' ViewChanged reports the new X range after a rectangle zoom or a return to full view,
    ''' ScrollXChanged passes the horizontal scroll position, and DrawChartForPrinting asks the host
    ''' to fill the chart used for printing.
    ''' </summary>
    Friend Delegate Sub SyncChangedEventHandler()
    Friend Event SyncChanged As SyncChangedEventHandler
    Friend Delegate Sub DrawChartForPrintingEventHandler(ByVal printPageChart As ChartEx)
    Friend Event DrawChartForPrinting As DrawChartForPrintingEventHandler
    Friend Delegate Sub SaveDataToFileEventHandler()
    Friend Event SaveDataToFile As SaveDataToFileEventHandler
    Friend Delegate Sub CopyDataToClipboardEventHandler()
    Friend Event CopyDataToClipboard As CopyDataToClipboardEventHandler
    Friend Delegate Sub LogScaleChangedEventHandler()
    Friend Event LogScaleChanged As LogScaleChangedEventHandler
    Friend Delegate Sub ScrollXChangedEventHandler(ByVal minimum As Integer)
    Friend Event ScrollXChanged As ScrollXChangedEventHandler
    Friend Delegate Sub ViewChangedEventHandler(ByVal minX As Double, ByVal maxX As Double)
    Friend Event ViewChanged As ViewChangedEventHandler
    Friend Delegate Sub SetDefaultZoomEventHandler()
    Friend Event SetDefaultZoom As SetDefaultZoomEventHandler
    Friend Delegate Sub ZoomedBackEventHandler()
    Friend Event ZoomedBack As ZoomedBackEventHandler
    Friend Delegate Sub ZoomedForwardEventHandler()
    Friend Event ZoomedForward As ZoomedForwardEventHandler

    Private Sub Chart_KeyDown(sender As Object, e As KeyEventArgs) Handles Chart.KeyDown

        ' Arrow keys pan only while zoomed in. Each press moves the matching scroll bar by
        ' scrollX.SmallChange, which is used for the vertical bar too, clamped to that bar's
        ' range; the bars' ValueChanged handlers then shift the axes. Up lowers scrollY, moving
        ' the view toward the top of the data.
        If (_zoomLevel <> 0) Then
            Select Case e.KeyCode
                Case Keys.Down
                    scrollY.Value = Math.Min(scrollY.Maximum, scrollY.Value + scrollX.SmallChange)
                Case Keys.Left
                    scrollX.Value = Math.Max(scrollX.Minimum, scrollX.Value - scrollX.SmallChange)
                Case Keys.Right
                    scrollX.Value = Math.Min(scrollX.Maximum, scrollX.Value + scrollX.SmallChange)
                Case Keys.Up
                    scrollY.Value = Math.Max(scrollY.Minimum, scrollY.Value - scrollX.SmallChange)
                Case Else
            End Select
        End If

    End Sub

    Private Sub Chart_MouseDown(sender As Object, e As MouseEventArgs) Handles Chart.MouseDown

        ' Only plain clicks inside the plot area with interaction enabled start something: the
        ' left button starts a zoom rectangle and the right button starts panning, but only while
        ' zoomed in. A click with any modifier held sets nothing.
        If Chart.Interaction.Enabled AndAlso Chart.ChartRegionFromCoord(e.X, e.Y) = ChartRegionEnum.PlotArea AndAlso Control.ModifierKeys = [Keys].None Then
            If e.Button = MouseButtons.Left Then
                _selectingZoomArea = True
                Chart.Cursor = Cursors.Cross
            ElseIf e.Button = MouseButtons.Right AndAlso Me._zoomLevel <> 0 Then
                Chart.Cursor = _cursorSelect
                _zoomPanMode = True
            End If
        End If

    End Sub

    Private Sub Chart_MouseMove(sender As Object, e As MouseEventArgs) Handles Chart.MouseMove
        ' The statics persist between moves: index is the chart label whose info label is shown
        ' (-1 for none) and labelInfo is that extra label, so a later move can replace or remove
        ' it.
        Static index As Integer = -1
        Static labelInfo As C1.Win.C1Chart.Label

        If e.Button = Windows.Forms.MouseButtons.None Then 'show x,y location only if not pressing a button
            Dim deleteLabelInfo As Boolean = True

            ' Shows the hand cursor over chart labels and restores Default when leaving them; any
            ' other cursor, such as the cross or pan cursor, is left alone.
            If Chart.ChartRegionFromCoord(e.X, e.Y) = ChartRegionEnum.ChartLabel Then
                If Chart.Cursor IsNot Cursors.Hand Then
                    Chart.Cursor = Cursors.Hand
                End If
            ElseIf Chart.Cursor Is Cursors.Hand Then
                Chart.Cursor = Cursors.Default
            End If

            Select Case Chart.ChartRegionFromCoord(e.X, e.Y)
                Case ChartRegionEnum.PlotArea
                    Dim x, y As Single

                    ' When the point can't be mapped to data coordinates the readout is cleared;
                    ' otherwise both values are shown with two decimals in the current culture,
                    ' each after its axis title and separated by a tab.
                    If Chart.ChartGroups.Group0.CoordToDataCoord(e.X, e.Y, x, y) Then
                        tsbLocation.Text = Chart.ChartArea.AxisX.Text & _
                            ": " & _
                            x.ToString("n2", CultureInfo.CurrentCulture) & _
                            vbTab & _
                            Chart.ChartArea.AxisY.Text & _
                            ": " & _
                            y.ToString("n2", CultureInfo.CurrentCulture)
                    Else
                        tsbLocation.Text = String.Empty
                    End If
                Case ChartRegionEnum.ChartLabel
                    Dim labelIndex As Integer

                    If Chart.ChartLabels.LabelFromCoord(e.X, e.Y, labelIndex) Then
                        ' Rebuilds the info label only for a newly hovered label. Hovering the
                        ' same label keeps the current one. So does hovering the last label in the
                        ' collection while one is shown, because that is the info label itself,
                        ' appended by AddNewLabel.
                        If Not (labelIndex = index OrElse (index <> -1 AndAlso labelIndex = Chart.ChartLabels.LabelsCollection.Count - 1)) Then
                            If labelInfo IsNot Nothing Then
                                labelInfo.Visible = False

                                If Chart.ChartLabels.LabelsCollection.IndexOf(labelInfo) <> -1 Then
                                    Chart.ChartLabels.LabelsCollection.Remove(labelInfo)
                                End If

                                labelInfo.Dispose()
                                labelInfo = Nothing
                            End If

                            ' The info label is attached in data coordinates of group index 1 at
                            ' the hovered label's X with Y = 0, connected and pushed north by the
                            ' plot height plus 16, and shows the hovered label's Name and
                            ' TooltipText separated by a slash.
                            labelInfo = Chart.ChartLabels.LabelsCollection.AddNewLabel()
                            labelInfo.AttachMethod = AttachMethodEnum.DataCoordinate
                            labelInfo.AttachMethodData.GroupIndex = 1
                            labelInfo.AttachMethodData.X = Chart.ChartLabels.Item(labelIndex).AttachMethodData.X
                            labelInfo.AttachMethodData.Y = 0
                            labelInfo.Connected = True
                            labelInfo.Offset = Chart.ChartArea.PlotArea.Size.Height + 16
                            labelInfo.Compass = LabelCompassEnum.North
                            labelInfo.Visible = True
                            labelInfo.Text = Chart.ChartLabels.Item(labelIndex).Name & "/" & Chart.ChartLabels.Item(labelIndex).TooltipText
                            index = labelIndex
                            deleteLabelInfo = False
                        Else
                            deleteLabelInfo = False
                        End If
                    End If
                Case Else
                    tsbLocation.Text = String.Empty
            End Select

            ' Reached over the plot area, elsewhere, or over the label region without a hit: the
            ' info label is hidden, removed from the collection if still there, disposed, and
            ' index reset to -1.
            If deleteLabelInfo AndAlso labelInfo IsNot Nothing Then
                index = -1
                labelInfo.Visible = False

                If Chart.ChartLabels.LabelsCollection.IndexOf(labelInfo) <> -1 Then
                    Chart.ChartLabels.LabelsCollection.Remove(labelInfo)
                End If

                labelInfo.Dispose()
                labelInfo = Nothing
            End If
        End If

    End Sub

    Private Sub Chart_MouseUp(sender As Object, e As MouseEventArgs) Handles Chart.MouseUp

        Chart.Cursor = Cursors.Default

        ' Any release restores the default cursor, but only a right-button release ends panning; a
        ' left release leaves _selectingZoomArea for the Transform event.
        If e.Button = MouseButtons.Right AndAlso _zoomPanMode Then
            _zoomPanMode = False
        End If

    End Sub

    Private Sub Chart_Transform(sender As Object, e As TransformEventArgs) Handles Chart.Transform

        ' While panning, the chart's new ranges are only mirrored into the scroll bars; the
        ' transform itself goes ahead.
        If Me._zoomPanMode Then
            UpdateScrollBars(New ZoomLevel(e.MinX, e.MaxX, e.MinY, e.MaxY))
        End If

        ' The chart's own rectangle zoom is cancelled and replaced by a history entry. The
        ' rectangle is clamped to the full view, so a drag to X -5..40 on a 0..100 full view
        ' becomes 0..40. AddZoomLevel then applies it through ZoomTo. This needs _zoomLevels(0) to
        ' exist.
        If (Me._selectingZoomArea) Then
            Me._selectingZoomArea = False
            e.Cancel = True
            e.MinX = Math.Max(e.MinX, Me._zoomLevels(0).MinX)
            e.MaxX = Math.Min(e.MaxX, Me._zoomLevels(0).MaxX)
            e.MinY = Math.Max(e.MinY, Me._zoomLevels(0).MinY)
            e.MaxY = Math.Min(e.MaxY, Me._zoomLevels(0).MaxY)

            ' ViewChanged is raised only when the level was accepted; AddZoomLevel refuses a
            ' rectangle too narrow relative to the full view and shows a message.
            If AddZoomLevel(e.MinX, e.MaxX, e.MinY, e.MaxY) Then
                RaiseEvent ViewChanged(Me._zoomLevels(Me._zoomLevel).MinX, Me._zoomLevels(Me._zoomLevel).MaxX)
            End If
        End If

    End Sub

    Private Sub mnuScale_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mnuScale.ItemClicked

        Application.DoEvents()
        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, e.ClickedItem.Name)
        ' Zooms to a fixed distance from the full view's left edge, keeping the full Y range. For
        ' example, tag 0.5 with distances in feet shows X from MinX to MinX + 2640. The tags are
        ' set in ucChart_Load.
        AddZoomLevel(Me._zoomLevels(0).MinX, Me._zoomLevels(0).MinX + CalculateDistanceStep(CDbl(e.ClickedItem.Tag)), Me._zoomLevels(0).MinY, Me._zoomLevels(0).MaxY)
        EnableControls()

    End Sub

    Private Sub PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)

        Dim printingChart As New ChartEx()
        Dim screenGraphics As Graphics = CreateGraphics()
        Dim level As ZoomLevel

        ' Prints the current zoom level, or the chart's live axis ranges when the history doesn't
        ' reach _zoomLevel, as when it is empty.
        If _zoomLevels.Count > _zoomLevel Then
            level = _zoomLevels(_zoomLevel)
        Else
            level = New ZoomLevel(Chart.ChartArea.AxisX.Min, Chart.ChartArea.AxisX.Max, Chart.ChartArea.AxisY.Min, Chart.ChartArea.AxisY.Max)
        End If

        ' MarginBounds is in hundredths of an inch, so scaling by DpiX/100 gives screen pixels: a
        ' width of 1000 at 96 dpi becomes 960. The size is only set when the page unit is Display.
        Dim dpiScale As Single = 0.01F * screenGraphics.DpiX

        screenGraphics.Dispose()
        screenGraphics = Nothing

        If e.Graphics.PageUnit = GraphicsUnit.Display Then
            printingChart.Size = New Size(
                CInt(e.MarginBounds.Width * dpiScale),
                CInt(e.MarginBounds.Height * dpiScale))
        End If

        ' The host draws its data into the new chart first; the ranges and annotations applied
        ' afterwards make the printout match the on-screen view.
        RaiseEvent DrawChartForPrinting(printingChart)

        printingChart.SuspendPainting()
        printingChart.ChartArea.AxisX.SetMinMax(level.MinX, level.MaxX)
        printingChart.ChartArea.AxisY.SetMinMax(level.MinY, level.MaxY)
        printingChart.ArrangeElements()

        If Me.AllowAnnotations Then
            printingChart.FormatAxisAnnotation(AxisIdEnum.Y)
            printingChart.FormatAxisAnnotation(AxisIdEnum.X)
        End If

        printingChart.ResumePainting()
        ' Renders into the printer graphics within the margin rectangle; the temporary chart is
        ' disposed right after.
        printingChart.Draw(e.Graphics, e.MarginBounds)
        printingChart.Dispose()
        printingChart = Nothing

    End Sub

    Private Sub scrollX_ValueChanged(sender As Object, e As EventArgs) Handles scrollX.ValueChanged

        Chart.SuspendPainting()

        Dim axisX As Axis = Chart.ChartArea.AxisX

        ' Position counts tenths of the current view width from the full view's left edge. With a
        ' full view of 0..100, a view 20 wide and Value 15, the axis becomes 30..50. The width
        ' stays fixed and only the start moves.
        If scrollX.Value = scrollX.Minimum Then
            axisX.Min = _zoomLevels(0).MinX
        Else
            axisX.Min = _zoomLevels(0).MinX + _zoomLevels(_zoomLevel).WidthX * scrollX.Value * 0.1
        End If

        axisX.Max = axisX.Min + _zoomLevels(_zoomLevel).WidthX
        ' Listeners get the raw position, which another instance can apply through SetScrollX.
        RaiseEvent ScrollXChanged(scrollX.Value)
        axisX = Nothing
        Chart.ResumePainting()

    End Sub

    Private Sub scrollY_ValueChanged(sender As Object, e As EventArgs) Handles scrollY.ValueChanged

        Chart.SuspendPainting()

        Dim axisY As Axis = Chart.ChartArea.AxisY

        ' Vertical position counts down from the full view's top. With a full Y range of 0..50, a
        ' view height of 10 and Value 3, the axis becomes 37..47. Value at Minimum pins the top to
        ' the full view's MaxY.
        If scrollY.Value = scrollY.Minimum Then
            axisY.Max = _zoomLevels(0).MaxY
        Else
            axisY.Max = _zoomLevels(0).MaxY - _zoomLevels(_zoomLevel).WidthY * scrollY.Value * 0.1
        End If

        axisY.Min = axisY.Max - _zoomLevels(_zoomLevel).WidthY
        axisY = Nothing
        Chart.ResumePainting()

    End Sub

    Private Sub tbbExportImageToClipboard_Click(sender As Object, e As EventArgs) Handles tbbExportImageToClipboard.Click

        Application.DoEvents()
        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "CopyImageToClipboardClick")
        Chart.SuspendPainting()
        Chart.SaveImage(System.Drawing.Imaging.ImageFormat.Png)
        Chart.ResumePainting()

    End Sub

    Private Sub tbbExportImageToFile_Click(sender As Object, e As EventArgs) Handles tbbExportImageToFile.Click

        Application.DoEvents()
        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "ExportImageToFileClick")

        Dim fileName As String = LORDATIX.UI.Win.Utils.AskFileSaveName((Me.ParentForm), Languages.My.Resources.Strings.ImageFilter, Languages.My.Resources.Strings.SaveImageToFile, String.Empty)

        ' An empty name from the dialog skips saving. Any failure while rendering or writing is
        ' logged and reported as a warning, and the image is disposed either way.
        If fileName.Length Then
            Dim im As System.Drawing.Image = Nothing

            Try
                im = Me.Chart.GetImage(System.Drawing.Imaging.ImageFormat.Png)
                im.Save(fileName, System.Drawing.Imaging.ImageFormat.Png)
            Catch ex As Exception
                ZaldaTix.Common.Application.EventLog.AddError(ex)
                Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.ErrorSavingImage, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If im IsNot Nothing Then
                    im.Dispose()
                End If
            End Try
        End If

    End Sub

    Private Sub tsbExportPrinter_Click(sender As Object, e As EventArgs) Handles tsbExportPrinter.Click

        Application.DoEvents()
        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "PrintClick")

        Dim doc As New PrintDocument()
        Dim dlg As New PrintDialog()

        ' Landscape, with margins of 50 hundredths of an inch. The PrintPage handler is attached
        ' only after the dialog is confirmed and removed after printing. Print errors show a
        ' message and are not rethrown.
        doc.DefaultPageSettings.Landscape = True
        doc.DefaultPageSettings.Margins = New Margins(50, 50, 50, 50)
        dlg.AllowPrintToFile = False
        dlg.Document = doc
        If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            AddHandler doc.PrintPage, AddressOf PrintDocument_PrintPage
            Try
                doc.Print()
            Catch ex As Exception
                MessageBox.Show(ParentForm, Languages.My.Resources.Strings.ErrorPrinting, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            RemoveHandler doc.PrintPage, AddressOf PrintDocument_PrintPage
        End If

        dlg.Dispose()
        doc.Dispose()

    End Sub

    Private Sub tsbBack_Click(sender As System.Object, e As System.EventArgs) Handles tsbBack.Click

        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "ZoomBackClick")
        ZoomBack()

    End Sub

    Private Sub tsbForward_Click(sender As System.Object, e As System.EventArgs) Handles tsbForward.Click

        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "ZoomForwardClick")
        ZoomForward()

    End Sub

    Private Sub tsbFull_Click(sender As Object, e As EventArgs) Handles tsbFull.Click

        LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "ZoomFullClick")
        ' Returns to the full view and drops every later level, leaving Forward nothing to go to;
        ' ViewChanged then reports the full view's X range.
        ZoomTo(0)
        For i As Integer = Me._zoomLevels.Count - 1 To 1 Step -1
            Me._zoomLevels.RemoveAt(i)
        Next

        EnableControls()
        RaiseEvent ViewChanged(Me._zoomLevels(_zoomLevel).MinX, Me._zoomLevels(_zoomLevel).MaxX)

    End Sub

    Private Sub tsbLogScaleY_CheckedChanged(sender As Object, e As EventArgs) Handles tsbLogScaleY.CheckedChanged

        ' Acts only on user clicks; while a suspension is active the change is ignored here.
        ' Setting Checked to the same value inside SetLogScaleY raises no further CheckedChanged.
        If Me.AreNewEventSelectedValues Then
            Application.DoEvents()
            LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "LogScaleYClick", tsbLogScaleY.Checked.ToString)
            SetLogScaleY(tsbLogScaleY.Checked)
            RaiseEvent LogScaleChanged()
        End If

    End Sub

    Private Sub tsbSync_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles tsbSync.CheckedChanged

        ' Only the trace depends on the suspension state; SyncChanged is raised for programmatic
        ' changes too, including those from SetSyncEnabled.
        If Me.AreNewEventSelectedValues Then
            Application.DoEvents()
            LORDATIX.UI.Win.Utils.AddTrace(Me.Name, "SyncClick", tsbSync.Checked.ToString)
        End If

        RaiseEvent SyncChanged()

    End Sub

    Private Sub ucChart_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Rebinds the chart's built-in mouse actions: ZoomIn and ZoomOut are unbound, a left drag
        ' draws a zoom rectangle and a right drag runs the Zoom action, both without modifiers.
        ' EnableControls unbinds the right button again at full view.
        Chart.Interaction.Actions("ZoomOut").MouseButton = MouseButtons.None
        Chart.Interaction.Actions("ZoomIn").MouseButton = MouseButtons.None
        Chart.Interaction.Actions("Zoom").Modifier = Keys.None
        Chart.Interaction.Actions("Zoom").MouseButton = MouseButtons.Right
        Chart.Interaction.Actions("ZoomRectangle").Modifier = Keys.None
        Chart.Interaction.Actions("ZoomRectangle").MouseButton = MouseButtons.Left
        Chart.PrintDialogUsage = True

        tsbScale.Image = My.Resources.re
        tsbFull.Image = My.Resources.rd
        tbbExportImageToClipboard.Image = My.Resources.qz
        tbbExportImageToFile.Image = My.Resources.qk
        tsbBack.Image = My.Resources.rb
        tsbForward.Image = My.Resources.rc
        tsbScale.Image = My.Resources.re
        tsbSync.Image = My.Resources.ql
        tsbExportPrinter.Image = My.Resources.rs

        ' Toolbar visibility follows the allow flags set before Load, and the pan cursor is read
        ' from an embedded resource stream.
        tsbLogScaleY.Visible = _allowLogScale
        tbbLogScaleSeparator.Visible = _allowLogScale
        tsbSync.Visible = _allowSynchronization
        tsbLocation.Text = String.Empty
        _cursorSelect = New Cursor([Assembly].GetExecutingAssembly.GetManifestResourceStream("ZaldaTix.Select.cur"))
        ' Distance multipliers read by mnuScale_ItemClicked and passed to CalculateDistanceStep.
        mnuScaleTenth.Tag = 0.1
        mnuScaleHalf.Tag = 0.5
        mnuScaleOne.Tag = 1.0R

    End Sub

    Public Function AllowAnnotations() As Boolean
        Return _updateAnnotations
    End Function

    Public Sub SetAllowAnnotations(ByVal allow As Boolean)
        _updateAnnotations = allow
    End Sub

    Public Function AllowInteraction() As Boolean
        Return Chart.Interaction.Enabled
    End Function

    Public Sub SetAllowInteraction(ByVal allow As Boolean)

        Chart.Interaction.Enabled = allow

    End Sub

    Friend Function IsLogScaleY() As Boolean
        Return Chart.ChartArea.AxisY.IsLogarithmic
    End Function

    Friend Sub SetLogScaleY(ByVal newValue As Boolean)

        tsbLogScaleY.Checked = newValue
        Chart.ChartArea.AxisY.IsLogarithmic = newValue

        ' With any history, the view returns to entry 0, which is then recomputed from the chart's
        ' automatic ranges for the new scale; later entries remain in the list.
        If (Me._zoomLevels.Count) Then
            ZoomTo(0)
            UpdateDefaultAxisRanges(False)
        End If

    End Sub

    Friend Function AreNewEventSelectedValues() As Boolean
        ' True unless a suspension is active, meaning checked changes come from the user.
        Return _suspendSelectionChangedEventStack.Peek
    End Function

    Friend Sub SetSuspendSelectionChangedEvent(ByVal value As Boolean)

        ' True ends the innermost suspension by popping and False starts one by pushing, so nested
        ' suspensions unwind in order.
        If value Then
            _suspendSelectionChangedEventStack.Pop()
        Else
            _suspendSelectionChangedEventStack.Push(False)
        End If

    End Sub

    Public Function AllowLogScale() As Boolean
        Return _allowLogScale
    End Function

    Public Sub SetAllowLogScale(ByVal allow As Boolean)

        _allowLogScale = allow
        ' After this call, the distance-scale button is visible exactly when the log toggle and
        ' its separator are hidden.
        tsbScale.Visible = Not _allowLogScale
        tsbLogScaleY.Visible = _allowLogScale
        tbbLogScaleSeparator.Visible = _allowLogScale

    End Sub

    Public Function AllowSynchronization() As Boolean
        Return _allowSynchronization
    End Function

    Public Sub SetAllowSynchronization(ByVal allow As Boolean)

        _allowSynchronization = allow
        tsbSync.Visible = Not _allowSynchronization
        tsbSync.Visible = _allowSynchronization

    End Sub

    Public Function AllowZoom() As Boolean
        Return _allowZoom
    End Function

    Public Sub SetAllowZoom(ByVal allow As Boolean)

        _allowZoom = allow
        tsbBack.Visible = allow
        tsbForward.Visible = allow

        ' Showing zoom brings back either the scale button or the log toggle, depending on
        ' _allowLogScale. Hiding it hides the scale button and both scroll bars.
        If allow Then
            scrollX.Visible = True
            scrollY.Visible = True
            tsbLogScaleY.Visible = _allowLogScale
            tbbLogScaleSeparator.Visible = _allowLogScale
            tsbScale.Visible = Not _allowLogScale
        Else
            tsbScale.Visible = False
            scrollX.Visible = False
            scrollY.Visible = False
        End If

        ToolStripSeparator2.Visible = allow
        tsbFull.Visible = allow
        tsbLocation.Visible = allow

    End Sub

    Public Function IsSyncEnabled() As Boolean
        Return tsbSync.Checked
    End Function

    Public Sub SetSyncEnabled(ByVal allow As Boolean)
        ' Wraps the change in a suspension so tsbSync_CheckedChanged skips its trace; SyncChanged
        ' is still raised if Checked actually changes.
        SetSuspendSelectionChangedEvent(False)
        tsbSync.Checked = allow
        SetSuspendSelectionChangedEvent(True)
    End Sub

    Friend Function AddZoomLevel(ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double) As Boolean
        Trace.WriteLine(MyBase.Name & ": AddZoomLevel begin")
        Dim addNewZoomLevel As Boolean
        Dim level As ZoomLevel

        ' The first entry is accepted unconditionally and becomes the full view. A later one is
        ' refused when 10 × full span / new span is not below Integer.MaxValue in X or Y, because
        ' UpdateScrollBars stores that ratio as an Integer scroll maximum. A zero-width span gives
        ' infinity or NaN and is refused too.
        If _zoomLevels.Count = 0 Then
            addNewZoomLevel = True
        Else
            level = _zoomLevels(0)
            addNewZoomLevel = 10.0R * (level.MaxX - level.MinX) / (maxX - minX) < Integer.MaxValue
            If addNewZoomLevel Then
                addNewZoomLevel = 10.0R * (level.MaxY - level.MinY) / (maxY - minY) < Integer.MaxValue
            End If
        End If

        If addNewZoomLevel Then
            level = New ZoomLevel(minX, maxX, minY, maxY)
            ' Adding from a middle level discards the forward history: at level 1 of 4 entries,
            ' entries 2 and 3 are removed before appending.
            If _zoomLevel + 1 < _zoomLevels.Count Then
                _zoomLevels.RemoveRange(_zoomLevel + 1, _zoomLevels.Count - _zoomLevel - 1)
            End If
            _zoomLevels.Add(level)
            _zoomLevel = _zoomLevels.Count - 1
            ZoomTo(_zoomLevel)
            EnableControls()
        Else
            ' On refusal the history and view stay unchanged and the caller gets False.
            Utils.ShowMessageBox(Me, Languages.My.Resources.Strings.ErrorZoomTooFar, Languages.My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return addNewZoomLevel

    End Function

    Private Shared Function CalculateDistanceStep(ByVal base As Double) As Double
        Dim [step] As Double

        ' Converts a multiple of the larger distance unit into X units. For miles or kilometres
        ' the base is used as is, feet multiply by 5280 and metres by 1000, so 0.1 gives 528 feet
        ' or 100 metres. Any other unit leaves the step at 0.
        Select Case Project.DistanceUnit
            Case LORDATIX.eUnit.Miles, LORDATIX.eUnit.Kilometers
                [step] = 1.0R * base
            Case LORDATIX.eUnit.Feet
                [step] = 5280.0R * base
            Case LORDATIX.eUnit.Meters
                [step] = 1000.0R * base
        End Select

        Return [step]

    End Function

    Friend Sub Clear()

        ' Leaves an empty chart with interaction off; UpdateDefaultAxisRanges turns interaction
        ' back on once a new full view is recorded.
        SetAllowInteraction(False)
        _zoomLevel = 0
        _zoomLevels.Clear()
        Chart.ClearData()
        EnableControls()

    End Sub

    Private Sub EnableControls()

        Dim [step] As Double

        ' Each scale entry is enabled only if its step is smaller than the data's X extent. With
        ' kilometres and data from 0 to 0.8, Tenth and Half are enabled and One is disabled.
        [step] = CalculateDistanceStep(0.1)
        Me.mnuScaleTenth.Enabled = [step] < Chart.ChartGroups.Group0.ChartData.MaxX - Chart.ChartGroups.Group0.ChartData.MinX
        [step] = CalculateDistanceStep(0.5)
        Me.mnuScaleHalf.Enabled = [step] < Chart.ChartGroups.Group0.ChartData.MaxX - Chart.ChartGroups.Group0.ChartData.MinX
        [step] = CalculateDistanceStep(1)
        Me.mnuScaleOne.Enabled = [step] < Chart.ChartGroups.Group0.ChartData.MaxX - Chart.ChartGroups.Group0.ChartData.MinX
        ' Back and Full need a level below the current one, Forward needs one after it.
        tsbBack.Enabled = _zoomLevel <> 0
        tsbFull.Enabled = _zoomLevel <> 0
        tsbForward.Enabled = _zoomLevel <> _zoomLevels.Count - 1
        tsChart.Enabled = (Chart.ChartGroups.Group0.ChartData.SeriesList.Count > 0)

        ' At full view nothing can scroll, so both bars are disabled and right-drag zooming is
        ' unbound. When zoomed in, the bars are resynced to the current level and the right button
        ' is bound again. The Actions count check skips rebinding when the chart has no actions.
        If _zoomLevel = 0 Then
            scrollX.Enabled = False
            scrollY.Enabled = False
            If Chart.Interaction.Actions.Count Then
                Chart.Interaction.Actions("Zoom").MouseButton = MouseButtons.None
            End If
        Else
            UpdateScrollBars(Me._zoomLevels(_zoomLevel))
            scrollX.Enabled = True
            scrollY.Enabled = True
            If Chart.Interaction.Actions.Count Then
                Chart.Interaction.Actions("Zoom").MouseButton = MouseButtons.Right
            End If
        End If

    End Sub

    '''<summary>
    '''Borra el historial de zoom y establece un nivel con el rango X dado
    '''</summary>
    Friend Sub ResetZoomHistory(ByVal minX As Double, ByVal maxX As Double)

        ' History restarts with a single full-view entry that uses the current Y axis range; with
        ' no series the history stays empty.
        Application.DoEvents()
        _zoomLevels.Clear()
        _zoomLevel = 0
        If Chart.ChartGroups.Group0.ChartData.SeriesList.Count Then
            AddZoomLevel(minX, maxX, Chart.ChartArea.AxisY.Min, Chart.ChartArea.AxisY.Max)
        End If
        EnableControls()

    End Sub

    Friend Sub SetScrollX(ByVal minimum As Integer)
        ' Assigning a value equal to the current one raises no ValueChanged, and so no
        ' ScrollXChanged.
        scrollX.Value = minimum
    End Sub

    Friend Sub UpdateDefaultAxisRanges(ByVal restoreDefaultZoom As Boolean)

        If restoreDefaultZoom Then
            _zoomLevels.Clear()
            _zoomLevel = 0
        End If

        Dim axes As Area = Chart.ChartArea

        ' An empty history, whether new or cleared by restoreDefaultZoom, takes the chart's
        ' current axis ranges as the full view, and interaction is enabled.
        If _zoomLevels.Count = 0 Then
            If Chart.ChartGroups.Group0.ChartData.SeriesList.Count Then
                AddZoomLevel(axes.AxisX.Min, axes.AxisX.Max, axes.AxisY.Min, axes.AxisY.Max)
            End If
            SetAllowInteraction(True)
        Else
            Chart.SuspendPainting()
            axes.AxisX.AutoMin = True
            axes.AxisX.AutoMax = True
            axes.AxisY.AutoMin = True
            axes.AxisY.AutoMax = True
            RaiseEvent SetDefaultZoom()
            ' UpdateImage computes the automatic ranges, including any changes made by
            ' SetDefaultZoom handlers, before they are copied into entry 0. Deeper levels keep
            ' their stored ranges, and the current one is re-applied unless it is the full view.
            Chart.UpdateImage()
            _zoomLevels(0).MinX = axes.AxisX.Min
            _zoomLevels(0).MaxX = axes.AxisX.Max
            _zoomLevels(0).MinY = axes.AxisY.Min
            _zoomLevels(0).MaxY = axes.AxisY.Max
            If Me._zoomLevel Then
                ZoomTo(_zoomLevel)
            End If
            Chart.ResumePainting()
        End If

        axes = Nothing
        EnableControls()

    End Sub

    Private Sub UpdateScrollBars(ByVal level As ZoomLevel)
        Dim diff As Double
        Dim fullZoom As ZoomLevel = _zoomLevels(0)

        ' Both bars count in tenths of the given level's span from the full view's edge. With full
        ' X 0..100 and a level of 30..50, Maximum is Ceiling(10*100/20) - 1 = 49 and Value is
        ' 10*30/20 = 15. Y counts down from the full view's MaxY. Changing Value raises the
        ' ValueChanged handlers.
        diff = 10.0R * (fullZoom.MaxX - fullZoom.MinX) / level.WidthX
        scrollX.Maximum = CInt(Math.Ceiling(diff)) - 1
        scrollX.Value = CInt(10.0R * (level.MinX - fullZoom.MinX) / level.WidthX)
        diff = 10.0R * (fullZoom.MaxY - fullZoom.MinY) / level.WidthY
        scrollY.Maximum = CInt(Math.Ceiling(diff)) - 1
        scrollY.Value = CInt(10.0R * (fullZoom.MaxY - level.MaxY) / level.WidthY)

    End Sub

    Friend Sub UpdateStrings()

        tsbLogScaleY.Text = Languages.My.Resources.Strings.LogScale
        tbbExportImageToClipboard.Text = Languages.My.Resources.Strings.CopyImageToClipboard
        tbbExportImageToFile.Text = Languages.My.Resources.Strings.SaveImageToFile
        tsbBack.Text = Languages.My.Resources.Strings.Back
        tsbForward.Text = Languages.My.Resources.Strings.Forward
        tsbScale.Text = Languages.My.Resources.Strings.Scale
        tsbFull.Text = Languages.My.Resources.Strings.Full
        tsbLogScaleY.Text = Languages.My.Resources.Strings.LogScale
        tsbExportPrinter.Text = Languages.My.Resources.Strings.PrintChart
        tsbSync.Text = Languages.My.Resources.Strings.SynchronizeCharts

        ' Menu captions follow Options.UseMetric, while the step sizes come from
        ' Project.DistanceUnit in CalculateDistanceStep.
        If Options.UseMetric Then
            mnuScaleTenth.Text = Languages.My.Resources.Strings.ZoomStepTenthKM
            mnuScaleHalf.Text = Languages.My.Resources.Strings.ZoomStepHalfKM
            mnuScaleOne.Text = Languages.My.Resources.Strings.ZoomStepOneKM
        Else
            mnuScaleTenth.Text = Languages.My.Resources.Strings.ZoomStepTenthMile
            mnuScaleHalf.Text = Languages.My.Resources.Strings.ZoomStepHalfMile
            mnuScaleOne.Text = Languages.My.Resources.Strings.ZoomStepOneMile
        End If

    End Sub

    Friend Sub ZoomBack()

        ' There is no bounds check: the current level must be above 0, which EnableControls
        ' reflects in the Back button's state; at 0 the list indexer throws.
        ZoomTo(_zoomLevel - 1)
        EnableControls()
        RaiseEvent ZoomedBack()

    End Sub

    Friend Sub ZoomForward()

        ' There is no bounds check: the current level must not be the last one, matching the
        ' Forward button's enabled state.
        ZoomTo(_zoomLevel + 1)
        EnableControls()
        RaiseEvent ZoomedForward()

    End Sub

    Private Sub ZoomTo(ByVal levelIndex As Integer)

        ' Applies a stored level without changing the history or raising events; the index must
        ' lie within _zoomLevels, and _zoomLevel is updated only after the axes are set.
        Dim zoomLevelParams As ZoomLevel = _zoomLevels(levelIndex)

        Chart.SuspendPainting()
        Chart.ChartArea.AxisX.SetMinMax(zoomLevelParams.MinX, zoomLevelParams.MaxX)
        Chart.ChartArea.AxisY.SetMinMax(zoomLevelParams.MinY, zoomLevelParams.MaxY)
        ' UpdateImage runs first so the axes are recalculated for the new ranges before their
        ' annotations are formatted.
        If AllowAnnotations() Then
            Chart.UpdateImage()
            Chart.FormatAxisAnnotation(AxisIdEnum.X)
            Chart.FormatAxisAnnotation(AxisIdEnum.Y)
        End If
        Chart.ResumePainting()
        _zoomLevel = levelIndex

    End Sub

End Class
End Namespace

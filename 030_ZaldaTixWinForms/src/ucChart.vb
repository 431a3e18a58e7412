' Hosts a chart inside a user control with a toolbar that keeps a zoom history, scrolls and pans a
' zoomed view, switches the Y axis to a logarithmic scale, exports images and prints. A zoom from
' a plot-area drag or the scale menu goes through AddZoomLevel, which drops any forward history,
' appends the new range and applies it through ZoomTo; EnableControls then brings buttons, menu
' items and scroll bars into line with the current level. Index 0 of the zoom list is the full
' extent, and scrolling, drag clamping and printing all measure against it. So
' UpdateDefaultAxisRanges or ResetZoomHistory must seed the list once data is loaded. Events tell
' listeners about zoom, scroll, sync and log-scale changes, and listeners also draw the off-screen
' chart that is printed.
Imports ZaldaTix.Reports
Imports System.IO
Imports ZaldaTix.Wpf
Imports System.Globalization
Imports DevExpress.Utils
Imports ZaldaTix.Common
Imports ZaldaTix.Wpf.Charts
Imports System.Drawing.Imaging
Imports System.Windows.Interop

Friend NotInheritable Class ucChart
    Inherits DevExpress.XtraEditors.XtraUserControl

#Region " Events"

    ''' <summary>
    ''' Raised by UpdateDefaultAxisRanges after the axes are switched back to automatic and before
    ''' their ranges are read, so listeners can adjust the chart before the full extent is captured.
    ''' </summary>
    Friend Event SetDefaultZoom()

    Friend Event LogScaleChanged()
    Friend Event SyncChanged()
    ''' <summary>
    ''' Carries the X range of the level just added, after AddZoomLevel has applied it.
    ''' </summary>
    Friend Event ViewChanged(ByVal afMinX As Double, ByVal afMaxX As Double)
    ''' <summary>
    ''' Carries the new horizontal scroll position, so listeners can mirror it, for example through
    ''' SetScrollX on another chart.
    ''' </summary>
    Friend Event ScrollXChanged(ByVal Value As Integer)
    ''' <summary>
    ''' Listeners draw into the supplied chart, which PrintClickHandler then hands to the printer.
    ''' </summary>
    Friend Event DrawChartForPrinting(ByVal aoChart As LORDATIX.UI.Win.ChartEx)

    Friend Event ZoomedBack()
    Friend Event ZoomedForward()
    Friend Event ZoomedToExtent(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region " Fields "

    ''' <summary>
    ''' True from a right-button press while zoomed until its release; while set, each chart
    ''' Transform moves the scroll bars to follow the pan.
    ''' </summary>
    Private mbPanning As Boolean
    Private mbShowNavControls As Boolean = True
    ''' <summary>
    ''' Index into moZoomLevels of the level on screen; zero means the full extent, and the code
    ''' treats any nonzero value as "zoomed in".
    ''' </summary>
    Private miCurrentZoom As Integer
    ''' <summary>
    ''' Set by a left press in the plot area and consumed by the next Transform, which turns the
    ''' chart's own zoom into a recorded zoom level.
    ''' </summary>
    Private mbZooming As Boolean
    ''' <summary>
    ''' Built in the constructor from the cursor resource bytes and shown while panning.
    ''' </summary>
    Private ReadOnly moPanCursor As Cursor
    ''' <summary>
    ''' Keeps the print settings between print runs; the constructor starts it at one page across
    ''' and one page down.
    ''' </summary>
    Private ReadOnly _PrintSetupM As PrintSetupModel
#End Region

#Region " Properties "

    Public Property AutoFormatAxisY As Boolean = True

    Public Property InteractionEnabled() As Boolean
        Get
            Return Me.Chart.Interaction.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Chart.Interaction.Enabled = value
        End Set
    End Property

    Friend Property LogScaleEnabled() As Boolean
        Get
            Return Me.Chart.ChartArea.AxisY.IsLogarithmic
        End Get
        Set(ByVal Value As Boolean)
            ' When Checked actually changes and Ready is true, the button's CheckedChanged handler
            ' re-enters this setter with the same value and raises LogScaleChanged.
            tsbLogScaleY.Checked = Value
            Me.Chart.ChartArea.AxisY.IsLogarithmic = Value
            ' Any nonzero count counts as True, so the zoom reset runs only when a zoom history
            ' exists; the list is empty after Clear, for example.
            If Me.moZoomLevels.Count Then
                ' Return to original zoom
                ZoomTo(0)
                ' After the axis type changes, the full extent is recomputed from the automatic
                ' axes and stored into level 0. ZoomTo(0) has just made the current index 0, so no
                ' other level is reapplied.
                Me.UpdateDefaultAxisRanges(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts with one True. Each False pushes and each True pops, so nested "not ready" sections
    ''' stay not ready until every one is closed. Setting False twice and True once still reads
    ''' False. More True sets than False sets would empty the stack, and Stack.Peek throws on an
    ''' empty stack.
    ''' </summary>
    Private ReadOnly moReady As New Stack(Of Boolean)(New Boolean() {True})

    ''' <summary>
    ''' Is this chart ready to be processed. It is sometimes set to false
    ''' when several things are changing in the view
    ''' </summary>
    ''' <value>True if ready</value>
    Friend Property Ready() As Boolean
        Get
            Return moReady.Peek
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.moReady.Pop()
            Else
                Me.moReady.Push(False)
            End If
        End Set
    End Property


    Private mbShowLogScale As Boolean

    Public Property ShowLogScale() As Boolean
        Get
            Return Me.mbShowLogScale
        End Get
        Set(ByVal Value As Boolean)
            Me.mbShowLogScale = Value
            ' The scale menu and the log-scale toggle are shown alternately: one is visible only
            ' when the other is hidden.
            Me.tsbScale.Visible = Not Value
            Me.tsbLogScaleY.Visible = Value
            Me.tbbLogScaleSeparator.Visible = Value
        End Set
    End Property

    Private mbShowSync As Boolean

    Public Property ShowSync() As Boolean
        Get
            Return Me.mbShowSync
        End Get
        Set(ByVal Value As Boolean)
            Me.mbShowSync = Value
            Me.tsbSync.Visible = Not Value
            Me.tsbSync.Visible = Value
        End Set
    End Property



    Public Property ShowNavControls() As Boolean
        Get
            Return Me.mbShowNavControls
        End Get
        Set(ByVal Value As Boolean)
            Me.mbShowNavControls = Value
            Me.tsbBack.Visible = Value
            Me.tsbForward.Visible = Value
            ' Turning the controls back on restores the log-scale or scale button from
            ' mbShowLogScale instead of simply showing everything.
            If Value Then
                Me.scrollX.Visible = True
                Me.scrollY.Visible = True
                Me.tsbLogScaleY.Visible = Me.mbShowLogScale
                Me.tbbLogScaleSeparator.Visible = Me.mbShowLogScale
                Me.tsbScale.Visible = Not Me.mbShowLogScale
            Else
                Me.tsbScale.Visible = False
                Me.scrollX.Visible = False
                Me.scrollY.Visible = False
            End If
            Me.ToolStripSeparator2.Visible = Value
            Me.tsbFull.Visible = Value
            Me.tsbLocation.Visible = Value
        End Set
    End Property

    Public Property SyncEnabled() As Boolean
        Get
            Return Me.tsbSync.Checked
        End Get
        Set(ByVal Value As Boolean)
            ' Ready reads False while the check state changes, so handlers that test Ready can
            ' tell a programmatic change from a user click; the Ready = True that follows pops the
            ' value again.
            Me.Ready = False
            Me.tsbSync.Checked = Value
            Me.Ready = True
        End Set
    End Property

#End Region

#Region " User Event Methods"

    Private Sub Chart_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Chart.KeyDown
        ' Arrow keys move a scroll bar by its SmallChange, passed through ScrollValue so the
        ' position stays inside the bar's reachable range.
        If Me.miCurrentZoom Then ' only allow scrolling in zoomed view
            Select Case e.KeyCode
                Case Keys.Left
                    Me.scrollX.Value = ScrollValue(Me.scrollX, Me.scrollX.Value - Me.scrollX.SmallChange)
                Case Keys.Right
                    Me.scrollX.Value = ScrollValue(Me.scrollX, Me.scrollX.Value + Me.scrollX.SmallChange)
                Case Keys.Up
                    Me.scrollY.Value = ScrollValue(Me.scrollY, Me.scrollY.Value - Me.scrollX.SmallChange)
                Case Keys.Down
                    Me.scrollY.Value = ScrollValue(Me.scrollY, Me.scrollY.Value + Me.scrollX.SmallChange)
            End Select
        End If
    End Sub

    Private Sub Chart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseDown
        ' Dont zoom if button is down in legend or mouse pointer is in scroll bar etc
        If Me.Chart.Interaction.Enabled Then
            ' Only a press inside the plot area starts a zoom or pan; presses on the legend,
            ' labels or axes do nothing here.
            If Me.Chart.ChartRegionFromCoord(e.X, e.Y) = C1.Win.C1Chart.ChartRegionEnum.PlotArea AndAlso ModifierKeys = Keys.None Then ' Check that modifier keys are not down or zoom will activate when they click on "add overlay" to the menu
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' The chart's own Zoom action, on the left button, produces the rectangle;
                    ' Chart_Transform intercepts it through this flag.
                    Me.mbZooming = True
                    Me.Chart.Cursor = Cursors.Cross
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Panning is limited to zoomed views, matching EnableControls, which assigns
                    ' the Translate action to the right button only when the zoom index is
                    ' nonzero.
                    If Me.miCurrentZoom Then ' the user can only pan while zoomed in
                        Me.Chart.Cursor = Me.moPanCursor
                        Me.mbPanning = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Chart_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseMove
        ' Static locals keep the hovered label index and the tooltip label from one mouse move to
        ' the next; -1 means no tooltip is showing.
        Static siPreviousLabelIndex As Integer = -1
        Static mTTLabel As C1.Win.C1Chart.Label
        If e.Button = Windows.Forms.MouseButtons.None Then
            Dim lbToolTipHide As Boolean = True ' Hide tooltip if we dont explictly create it
            If Me.Chart.ChartRegionFromCoord(e.X, e.Y) = C1.Win.C1Chart.ChartRegionEnum.Labels Then
                If Me.Chart.Cursor IsNot Cursors.Hand Then
                    Me.Chart.Cursor = Cursors.Hand 'check not equals as setttin is apparently very slow
                End If
            ElseIf Me.Chart.Cursor Is Cursors.Hand Then
                Me.Chart.Cursor = Cursors.Default
            End If
            ' In the plot area the toolbar shows the data coordinates under the pointer, with each
            ' value to four decimals in the current culture, labelled with the axis titles.
            Dim loRegion As C1.Win.C1Chart.ChartRegionEnum = Me.Chart.ChartRegionFromCoord(e.X, e.Y)
            If loRegion = C1.Win.C1Chart.ChartRegionEnum.PlotArea Then
                Dim lfX, lfY As Single
                If Me.Chart.ChartGroups.Group0.CoordToDataCoord(e.X, e.Y, lfX, lfY) Then
                    tsbLocation.Text = Me.Chart.ChartArea.AxisX.Text & _
                        ": " & lfX.ToString("0.0000", CultureInfo.CurrentCulture) & " " & _
                        Me.Chart.ChartArea.AxisY.Text & _
                        ": " & lfY.ToString("0.0000", CultureInfo.CurrentCulture)
                Else
                    tsbLocation.Text = ""
                End If
            ElseIf loRegion = C1.Win.C1Chart.ChartRegionEnum.Labels Then

                Dim liLabel As Integer
                If Me.Chart.ChartLabels.LabelFromCoord(e.X, e.Y, liLabel) Then
                    ' Adjust tooltip if the label below has previously been selected
                    If (liLabel = siPreviousLabelIndex) OrElse (siPreviousLabelIndex <> -1 AndAlso liLabel = Me.Chart.ChartLabels.LabelsCollection.Count - 1) Then
                        lbToolTipHide = False
                    Else
                        If mTTLabel IsNot Nothing Then ' Clear old labels
                            mTTLabel.Visible = False
                            If Me.Chart.ChartLabels.LabelsCollection.IndexOf(mTTLabel) <> -1 Then
                                Me.Chart.ChartLabels.LabelsCollection.Remove(mTTLabel)
                            End If
                            mTTLabel.Dispose()
                            mTTLabel = Nothing
                        End If
                        ' The tooltip is a separate label attached in data coordinates to group 1
                        ' at the hovered label's X and Y 0. It is pushed down by the plot height
                        ' plus 16 pixels, which puts it below the plot area.
                        mTTLabel = Me.Chart.ChartLabels.LabelsCollection.AddNewLabel()
                        mTTLabel.AttachMethod = C1.Win.C1Chart.AttachMethodEnum.DataCoordinate
                        mTTLabel.AttachMethodData.GroupIndex = 1
                        mTTLabel.AttachMethodData.X = Me.Chart.ChartLabels(liLabel).AttachMethodData.X
                        mTTLabel.AttachMethodData.Y = 0
                        mTTLabel.Connected = True
                        mTTLabel.Offset = Me.Chart.ChartArea.PlotArea.Size.Height + 16
                        mTTLabel.Compass = CType(0, C1.Win.C1Chart.LabelCompassEnum)
                        mTTLabel.Visible = True
                        mTTLabel.Text = Me.Chart.ChartLabels(liLabel).TooltipText ' Tooltiptext is a copy of the text but with carriage returns, trailing nonbreaks removed
                        siPreviousLabelIndex = liLabel
                        lbToolTipHide = False
                    End If
                End If
            Else
                tsbLocation.Text = ""
            End If
            ' Any move that did not explicitly keep or create the tooltip, whether over another
            ' region, off all labels or with a button held, removes and disposes it and resets the
            ' remembered index.
            If lbToolTipHide AndAlso mTTLabel IsNot Nothing Then
                siPreviousLabelIndex = -1
                mTTLabel.Visible = False
                If Me.Chart.ChartLabels.LabelsCollection.IndexOf(mTTLabel) <> -1 Then
                    Me.Chart.ChartLabels.LabelsCollection.Remove(mTTLabel)
                End If
                mTTLabel.Dispose()
                mTTLabel = Nothing
            End If
        End If
    End Sub

    Private Sub Chart_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseUp
        ' reset cursor because the mouse leaving the control will cause it to revert to default
        Me.Chart.Cursor = Cursors.Default

        ' Only a right-button release ends a pan; the cursor is reset for every button.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Me.mbPanning Then

            Me.mbPanning = False
        End If
    End Sub

    Private Sub Chart_Transform(ByVal sender As System.Object, ByVal e As C1.Win.C1Chart.TransformEventArgs) Handles Chart.Transform
        If Me.mbPanning Then
            ' During a pan the scroll bars follow the view through a temporary ZoomLevel that is
            ' not added to the history.
            UpdateScrollBars(New ZoomLevel(e.MinX, e.MaxX, e.MinY, e.MaxY))
        End If
        If Me.mbZooming Then
            Me.mbZooming = False
            ' The chart's own transform is cancelled; the adjusted range goes through AddZoomLevel
            ' instead, so the zoom lands in the history and the scroll bars and buttons update.
            e.Cancel = True
            ' Clean up boundaries in case zoom went outside
            e.MinX = Math.Max(e.MinX, moZoomLevels(0).MinX)
            e.MaxX = Math.Min(e.MaxX, moZoomLevels(0).MaxX)
            e.MinY = Math.Max(e.MinY, moZoomLevels(0).MinY)
            e.MaxY = Math.Min(e.MaxY, moZoomLevels(0).MaxY)
            ' ViewChanged is raised only if the level was accepted, that is, if it is not too
            ' narrow to fit the scroll-bar arithmetic.
            If AddZoomLevel(e.MinX, e.MaxX, e.MinY, e.MaxY) Then
                RaiseEvent ViewChanged(moZoomLevels(Me.miCurrentZoom).MinX, moZoomLevels(Me.miCurrentZoom).MaxX)
            End If
        End If
    End Sub

    Private Sub mnuScale_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuScale.ItemClicked
        ' The new view starts at the full extent's left edge and is one step wide, keeping the
        ' full Y range. With Feet as the distance unit and the 0.1 item, the X range is MinX to
        ' MinX + 528.
        If AddZoomLevel(moZoomLevels(0).MinX, moZoomLevels(0).MinX + CalculateDistanceStep(CDbl(e.ClickedItem.Tag)), moZoomLevels(0).MinY, moZoomLevels(0).MaxY) Then
            RaiseEvent ViewChanged(moZoomLevels(Me.miCurrentZoom).MinX, moZoomLevels(Me.miCurrentZoom).MaxX)
        End If
        EnableControls()
    End Sub

    Private Sub scrollX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrollX.ValueChanged
        Me.Chart.SuspendPainting()
        With Me.Chart.ChartArea.AxisX
            ' Each scroll step moves the view by a tenth of the current zoom width from the full
            ' extent's left edge. With base MinX 0, range 20 and value 10, the axis becomes
            ' 20..40.
            If Me.scrollX.Value = Me.scrollX.Minimum Then
                .Min = moZoomLevels(0).MinX
            Else
                .Min = moZoomLevels(0).MinX + moZoomLevels(Me.miCurrentZoom).RangeX * Me.scrollX.Value * 0.1
            End If
            .Max = .Min + moZoomLevels(Me.miCurrentZoom).RangeX
        End With
        RaiseEvent ScrollXChanged(Me.scrollX.Value)
        Me.Chart.ResumePainting()
    End Sub

    Private Sub scrollY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrollY.ValueChanged
        Me.Chart.SuspendPainting()
        With Me.Chart.ChartArea.AxisY
            ' The vertical bar is inverted: value 0 puts the view at the top of the full extent.
            ' With base MaxY 50, range 10 and value 2, the axis becomes 38..48.
            If Me.scrollY.Value = Me.scrollY.Minimum Then
                .Max = moZoomLevels(0).MaxY
            Else
                .Max = moZoomLevels(0).MaxY - moZoomLevels(Me.miCurrentZoom).RangeY * Me.scrollY.Value * 0.1
            End If
            .Min = .Max - moZoomLevels(Me.miCurrentZoom).RangeY

        End With
        Me.Chart.ResumePainting()
    End Sub

    Private Sub tbbExportImageToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbExportImageToClipboard.Click
        Me.Chart.SuspendPainting()
        Me.Chart.SaveImage(ImageFormat.Png) ' clipboard
        Me.Chart.ResumePainting()
    End Sub

    Private Sub tbbExportImageToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbExportImageToFile.Click
        Dim lsFilename As String = Utils.AskFileSaveName(Me.ParentForm, ".png", "PNG Image (*.png)|*.png", "")
        Dim loImage As System.Drawing.Image = Nothing
        ' An empty name means the save dialog returned no file, so nothing is exported.
        If lsFilename.Length Then
            Try
                loImage = (Me.Chart.GetImage(ImageFormat.Png))
                loImage.Save(lsFilename, ImageFormat.Png)
            Catch ex As Exception
                Instrumentation.AddException(ex, GetType(ucChart))
                LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorSavingImage, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                ' The image is disposed whether Save succeeded or threw; a failure is logged and
                ' reported to the user.
                If Not loImage Is Nothing Then
                    loImage.Dispose()
                End If
            End Try
        End If
    End Sub

    Private Sub tsbBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbBack.Click
        ZoomBack()
    End Sub

    Private Sub tsbForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbForward.Click
        ZoomForward()
    End Sub

    Private Sub tsbFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFull.Click
        ZoomToExtent()
    End Sub

    Private Sub tsbLogScaleY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbLogScaleY.CheckedChanged
        ' Not acting while Ready is false lets code such as LogScaleEnabled change the button
        ' without this handler applying the change again.
        If Me.Ready Then
            Me.LogScaleEnabled = Me.tsbLogScaleY.Checked
            RaiseEvent LogScaleChanged()
        End If
    End Sub

    Private Sub tsbSync_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSync.CheckedChanged
        RaiseEvent SyncChanged()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Add to the list of zoom levels
    ''' </summary>
    ''' <param name="afMinX"></param>
    ''' <param name="afMaxX"></param>
    ''' <param name="afMinY"></param>
    ''' <param name="afMaxY"></param>
    ''' <returns>True if the new zoom level was added</returns>
    ''' <remarks></remarks>
    Friend Function AddZoomLevel(ByVal afMinX As Double, ByVal afMaxX As Double, ByVal afMinY As Double, ByVal afMaxY As Double) As Boolean
        ' The first level, the full extent, is always accepted. Later levels are refused if 10 ×
        ' base width ÷ new width on either axis reaches Int32.MaxValue, because UpdateScrollBars
        ' turns that ratio into an Integer scroll-bar maximum. A zero-width range divides to
        ' Infinity or NaN, and both fail the test.
        Dim lbReturn As Boolean
        If Me.moZoomLevels.Count = 0 Then
            lbReturn = True
        Else
            Dim loBase As ZoomLevel = Me.moZoomLevels(0)
            lbReturn = (10 * (loBase.MaxX - loBase.MinX) / (afMaxX - afMinX) < Int32.MaxValue)
            If lbReturn Then
                lbReturn = (10 * (loBase.MaxY - loBase.MinY) / (afMaxY - afMinY) < Int32.MaxValue)
            End If
        End If
        If lbReturn Then
            Dim loCurrent As New ZoomLevel(afMinX, afMaxX, afMinY, afMaxY)
            ' Zooming from the middle of the history discards the forward entries. With levels
            ' 0..3 and the current index 1, entries 2 and 3 are removed, the new one becomes index
            ' 2 and it is shown at once.
            If Me.miCurrentZoom + 1 < Me.moZoomLevels.Count Then
                Me.moZoomLevels.RemoveRange(Me.miCurrentZoom + 1, Me.moZoomLevels.Count - Me.miCurrentZoom - 1)
            End If
            Me.moZoomLevels.Add(loCurrent)
            Me.miCurrentZoom = Me.moZoomLevels.Count - 1
            ZoomTo(Me.miCurrentZoom)
            EnableControls()
        Else
            LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, Languages.Strings.ErrorZoomTooFar, Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return lbReturn
    End Function

    Private Shared Function CalculateDistanceStep(ByVal afScale As Double) As Double
        Dim lfStep As Double
        ' Turns a scale factor into an X width in the project's distance unit: 5280 per factor for
        ' feet, 1000 for meters, the factor itself for miles and kilometers. Any other unit gives
        ' 0, which leaves every scale menu item enabled whenever the data has positive width.
        Select Case Workspace.Project.DistanceUnit
            Case LORDATIX.Units.eUnit.Miles, LORDATIX.Units.eUnit.Kilometers
                lfStep = 1 * afScale
            Case LORDATIX.Units.eUnit.Feet
                lfStep = 5280 * afScale
            Case LORDATIX.Units.eUnit.Meters
                lfStep = 1000 * afScale
            Case Else
                lfStep = 0
        End Select
        Return lfStep
    End Function

    Friend Sub Clear()
        ' After Clear the zoom list is empty, so zoom, scroll and print paths that read level 0
        ' must wait until the list is seeded again.
        InteractionEnabled = False
        Me.miCurrentZoom = 0
        Me.moZoomLevels.Clear()
        Me.Chart.ClearData()
        EnableControls()
    End Sub

    Private Sub EnableControls()
        'Data check
        Me.tsChart.Enabled = CBool(Me.Chart.ChartGroups.Group0.ChartData.SeriesList.Count)
        If (Me.tsChart.Enabled) Then
            Dim lfDataXMin As Double = ZaldaTix.Reports.Utils.FindChartMinX(Me.Chart.ChartGroups.Group0.ChartData)
            Dim lfDataXWidth As Double = ZaldaTix.Reports.Utils.FindChartMaxX(Me.Chart.ChartGroups.Group0.ChartData) - lfDataXMin
            ' A scale item is offered only when its step is narrower than the data's X span, so
            ' the step zooms in rather than showing all the data or more.
            Me.mnuScaleTenth.Enabled = CalculateDistanceStep(0.1) < lfDataXWidth
            Me.mnuScaleHalf.Enabled = CalculateDistanceStep(0.5) < lfDataXWidth
            Me.mnuScaleOne.Enabled = CalculateDistanceStep(1.0) < lfDataXWidth
            ' The integer index converts to Boolean: Back and Full are available whenever the view
            ' is not the full extent.
            Me.tsbBack.Enabled = Me.miCurrentZoom
            Me.tsbFull.Enabled = Me.miCurrentZoom
            Me.tsbForward.Enabled = Me.miCurrentZoom <> Me.moZoomLevels.Count - 1
        End If

        ' At the full extent the scroll bars are disabled and the Translate action gets no mouse
        ' button; zoomed in, the bars are recalculated for the current level and right-drag pans.
        If Me.miCurrentZoom = 0 Then
            Me.scrollX.Enabled = False
            Me.scrollY.Enabled = False
            If Me.Chart.Interaction.Actions.Count Then
                Me.Chart.Interaction.Actions.Item("Translate").MouseButton = Windows.Forms.MouseButtons.None
            End If
        Else
            UpdateScrollBars(Me.moZoomLevels(Me.miCurrentZoom))
            Me.scrollX.Enabled = True
            Me.scrollY.Enabled = True
            If Me.Chart.Interaction.Actions.Count Then
                Me.Chart.Interaction.Actions.Item("Translate").MouseButton = Windows.Forms.MouseButtons.Right
            End If
        End If
    End Sub
    ''' <summary>
    ''' CLear old event history and sets default extents to min and max X
    ''' </summary>
    ''' <param name="afXMin"></param>
    ''' <param name="afXMax"></param>
    ''' <remarks></remarks>
    Friend Sub ResetZoomHistory(ByVal afXMin As Double, ByVal afXMax As Double)
        ' Clearing first and then adding makes the given X range, with the current Y axis range,
        ' the new level 0, provided any series exist.
        Me.moZoomLevels.Clear()
        Me.miCurrentZoom = 0
        If Me.Chart.ChartGroups.Group0.ChartData.SeriesList.Count > 0 Then
            AddZoomLevel(afXMin, afXMax, Me.Chart.ChartArea.AxisY.Min, Me.Chart.ChartArea.AxisY.Max)
        End If
        EnableControls()
    End Sub

    Friend Sub SetScrollX(ByVal aiValue As Integer)
        ' The value is clamped to the bar's reachable range; if it changes, scrollX_ValueChanged
        ' moves the view and raises ScrollXChanged.
        Me.scrollX.Value = ScrollValue(Me.scrollX, aiValue)
    End Sub

    Friend Sub UpdateDefaultAxisRanges(ByVal abClearHistory As Boolean)
        If abClearHistory Then
            Me.moZoomLevels.Clear()
            Me.miCurrentZoom = 0
        End If
        Dim xAxis As C1.Win.C1Chart.Axis = Me.Chart.ChartArea.AxisX
        Dim yAxis As C1.Win.C1Chart.Axis = Me.Chart.ChartArea.AxisY

        ' With no history, the current axis ranges become level 0 and mouse interaction is
        ' switched on.
        If Me.moZoomLevels.Count = 0 Then
            ' Initialize the chart to default astium
            If Me.Chart.ChartGroups.Group0.ChartData.SeriesList.Count Then
                AddZoomLevel(xAxis.Min, xAxis.Max, yAxis.Min, yAxis.Max)
            End If
            InteractionEnabled = True
        Else
            Me.Chart.SuspendPainting()
            ' With a history, the axes are put back on automatic and the image is updated so their
            ' ranges reflect the data. Those ranges replace level 0, and the current zoom, if any,
            ' is reapplied on top of the new extent.
            xAxis.AutoMin = True
            xAxis.AutoMax = True
            yAxis.AutoMin = True
            yAxis.AutoMax = True
            RaiseEvent SetDefaultZoom()
            Me.Chart.UpdateImage()
            ' Update the zoom levels
            Me.moZoomLevels.Item(0).MinX = xAxis.Min
            Me.moZoomLevels.Item(0).MaxX = xAxis.Max
            Me.moZoomLevels.Item(0).MinY = yAxis.Min
            Me.moZoomLevels.Item(0).MaxY = yAxis.Max
            If Me.miCurrentZoom Then
                ZoomTo(Me.miCurrentZoom)
            End If
            Me.Chart.ResumePainting()
        End If

        EnableControls()
    End Sub

    Private Sub UpdateScrollBars(ByVal aoZoomLevel As ZoomLevel)
        ' update scroll bars to correspond to current axisy view
        Dim loBase As ZoomLevel = Me.moZoomLevels(0)
        Dim lfNumZooms As Double
        Try
            ' The bar has one position per tenth of the zoomed width across the full extent. With
            ' base X 0..100 and a view 20..40, that is 50 positions, so Maximum is 49 and the
            ' value is 10 × (20 - 0) / 20 = 10.
            lfNumZooms = 10 * (loBase.MaxX - loBase.MinX) / aoZoomLevel.RangeX
            If lfNumZooms > Int32.MaxValue Then lfNumZooms = Int32.MaxValue
        Catch
            ' Math error doing the conversion use the max value
            lfNumZooms = Int32.MaxValue
        End Try
        ' Maximum is set before Value so the new position is clamped against the new range.
        Me.scrollX.Maximum = CInt(Math.Ceiling(lfNumZooms)) - 1
        Me.scrollX.Value = ScrollValue(Me.scrollX, CInt(10 * (aoZoomLevel.MinX - loBase.MinX) / aoZoomLevel.RangeX))


        Try
            lfNumZooms = 10 * (loBase.MaxY - loBase.MinY) / aoZoomLevel.RangeY
            If lfNumZooms > Int32.MaxValue Then lfNumZooms = Int32.MaxValue
        Catch
            ' Math error doing the conversion use the max value
            lfNumZooms = Int32.MaxValue
        End Try
        Me.scrollY.Maximum = CInt(Math.Ceiling(lfNumZooms)) - 1
        ' The Y position counts tenths of the zoomed height down from the full extent's top,
        ' matching scrollY_ValueChanged.
        Me.scrollY.Value = ScrollValue(Me.scrollY, CInt(10 * (loBase.MaxY - aoZoomLevel.MaxY) / aoZoomLevel.RangeY))
    End Sub

    ''' <summary>
    ''' The value kept within what the bar itself can be scrolled to, Minimum to Maximum - LargeChange + 1.
    ''' </summary>
    Private Shared Function ScrollValue(ByVal aoBar As ScrollBar, ByVal aiValue As Integer) As Integer
        ' With Minimum 0, Maximum 99 and LargeChange 10, the top reachable value is 90: 95 becomes
        ' 90 and -3 becomes 0.
        Return Math.Max(aoBar.Minimum, Math.Min(aiValue, aoBar.Maximum - aoBar.LargeChange + 1))
    End Function

    Friend Sub UpdateStrings()
        Me.tsbLogScaleY.Text = Languages.Strings.LogScale
        tbbExportImageToClipboard.Text = Languages.Strings.CopyImageToClipboard
        tbbExportImageToFile.Text = Languages.Strings.SaveImageToFile
        Me.tsbBack.Text = Languages.Strings.Back
        Me.tsbForward.Text = Languages.Strings.Forward
        Me.tsbScale.Text = Languages.Strings.Scale
        Me.tsbFull.Text = Languages.Strings.Full
        Me.tsbLogScaleY.Text = Languages.Strings.LogScale
        Me.tsbSync.Text = Languages.Strings.SynchronizeCharts
        Me.tbbPrint.Text = "Print..."

        ' The scale menu captions follow the metric option, while CalculateDistanceStep sizes the
        ' step from the project's distance unit.
        If Workspace.Options.UseMetric Then
            Me.mnuScaleTenth.Text = Languages.Strings.ZoomStepTenthKM
            Me.mnuScaleHalf.Text = Languages.Strings.ZoomStepHalfKM
            Me.mnuScaleOne.Text = Languages.Strings.ZoomStepOneKM
        Else
            Me.mnuScaleTenth.Text = Languages.Strings.ZoomStepTenthMile
            Me.mnuScaleHalf.Text = Languages.Strings.ZoomStepHalfMile
            Me.mnuScaleOne.Text = Languages.Strings.ZoomStepOneMile
        End If
    End Sub

    Friend Sub ZoomBack()
        ' ZoomTo clamps the index, so Back at level 0 stays at 0 and Forward at the last level
        ' stays there. ZoomedBack or ZoomedForward is still raised.
        ZoomTo(Me.miCurrentZoom - 1)
        EnableControls()
        RaiseEvent ZoomedBack()
    End Sub

    Friend Sub ZoomForward()
        ZoomTo(Me.miCurrentZoom + 1)
        EnableControls()
        RaiseEvent ZoomedForward()
    End Sub

    Private Sub ZoomTo(ByVal aiZoomLevelIndex As Integer)
        Dim liLevelIndex As Integer
        ' The requested index is clamped to the list: -1 becomes 0, and 5 with three levels
        ' becomes 2. The list must hold at least one level, or reading the clamped index of -1
        ' throws.
        If aiZoomLevelIndex < 0 Then
            liLevelIndex = 0
        ElseIf aiZoomLevelIndex >= Me.moZoomLevels.Count Then
            liLevelIndex = Me.moZoomLevels.Count - 1
        Else
            liLevelIndex = aiZoomLevelIndex
        End If

        Dim loLevel As ZoomLevel = Me.moZoomLevels(liLevelIndex)

        Me.Chart.SuspendPainting()

        Me.Chart.ChartArea.AxisX.SetMinMax(loLevel.MinX, loLevel.MaxX)
        Me.Chart.ChartArea.AxisY.SetMinMax(loLevel.MinY, loLevel.MaxY)

        ' The image is updated with the new ranges first, then both axis annotations are
        ' reformatted.
        If AutoFormatAxisY Then
            Me.Chart.UpdateImage()
            Me.Chart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
            Me.Chart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
        End If

        Me.Chart.ResumePainting()
        ' The index is stored only after the level has been applied.
        Me.miCurrentZoom = liLevelIndex
    End Sub

    Friend Sub ZoomToExtent()
        ' Entries above level 0 are removed from the top down, so Forward has nothing to return to
        ' after a reset to the full extent.
        ZoomTo(0)
        ' Clean up all history because everything will be forgotten when the
        ' next set of points and zoom level is added when the user does something to the map
        For liLevel As Integer = Me.moZoomLevels.Count - 1 To 1 Step -1
            Me.moZoomLevels.RemoveAt(liLevel)
        Next liLevel
        EnableControls()
        RaiseEvent ZoomedToExtent(Me, EventArgs.Empty)
    End Sub

#End Region

    Private NotInheritable Class Chart2
        Inherits LORDATIX.UI.Win.ChartEx
        ''' <summary>
        ''' The override does nothing and does not call the base, so instances of this class, used
        ''' only as the off-screen print chart, skip the base arrangement.
        ''' </summary>
        Public Overrides Sub ArrangeElements()

        End Sub
    End Class


    ''' <summary>
    ''' Index 0 is the full extent; later entries form the zoom history that Back and Forward walk
    ''' through by index.
    ''' </summary>
    Private ReadOnly moZoomLevels As New List(Of ZoomLevel)
    ''' <summary>
    ''' Holds each ChartPrinter from the start of its print job until an EndPrint pass finds it no
    ''' longer printing and disposes it.
    ''' </summary>
    Private ReadOnly _chartPrinters As New ObjectModel.Collection(Of ChartPrinter)
    Private Sub PrintClickHandler(sender As Object, e As EventArgs)
        ' Both page models take the full extent's height and width, whatever zoom is on screen.
        Dim width As Double = Me.moZoomLevels.Item(0).RangeY
        _PrintSetupM.PrintByPageCountModel.DataHeight = width
        _PrintSetupM.PrintByPageSizeModel.DataHeight = width
        width = Me.moZoomLevels.Item(0).RangeX
        _PrintSetupM.PrintByPageCountModel.DataWidth = width
        _PrintSetupM.PrintByPageSizeModel.DataWidth = width
        Dim _Doc As New Printing.PrintDocument()
        Dim _PrintDialogManager = New PrintDialogManager(_Doc, ParentForm)
        Dim _PrintSetupVM As New PrintSetupViewModel(_PrintSetupM, _PrintDialogManager)
        _PrintSetupVM.XAxisTitle = Me.Chart.ChartArea.AxisX.Text
        _PrintSetupVM.YAxisTitle = Me.Chart.ChartArea.AxisY.Text

        ' The setup dialog is WPF: where WPF cannot load (Mono), it is skipped and the model's
        ' strategy is used.
        Dim _DialogResult As Boolean? = If(WpfHost.IsAvailable, ShowPrintSetup(_PrintSetupVM), True)
        If _DialogResult.GetValueOrDefault Then
            Using printDial As New Windows.Forms.PrintDialog
                printDial.Document = _Doc
                If printDial.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' Listeners draw the printable chart into a fresh Chart2; it is printed with
                    ' the full extent and the strategy chosen in the setup model.
                    Dim ImageChart As New Chart2
                    RaiseEvent DrawChartForPrinting(ImageChart)
                    Dim _ChartPrinter As New ChartPrinter(_Doc, ImageChart, Me.moZoomLevels.Item(0), _PrintSetupM.SelectedStrategy)
                    _chartPrinters.Add(_ChartPrinter)
                    ' Each print click creates a new document, so this handler is attached once
                    ' per document.
                    AddHandler _Doc.EndPrint, AddressOf PrintDocumentEndPrintHandler
                    Try
                        _Doc.Print()

                    Catch
                        ' A failure while printing is reported in a message box and not passed on
                        ' to the caller.
                        MessageBox.Show(ParentForm, "Error printing.", Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End Using
        End If
    End Sub

    Private Function ShowPrintSetup(aoViewModel As PrintSetupViewModel) As Boolean?
        Dim _PrintSetupView = New PrintSetupView(aoViewModel)
        Dim _Helper = New WindowInteropHelper(_PrintSetupView)
        ' Owning the WPF window by the WinForms parent handle keeps the dialog modal over and
        ' centred on the form.
        _Helper.Owner = Me.ParentForm.Handle
        Return _PrintSetupView.ShowDialog()
    End Function

    Private Sub PrintDocumentEndPrintHandler(sender As Object, e As Printing.PrintEventArgs)
        ' The loop runs backwards so removing an item does not skip the one after it.
        For i = _chartPrinters.Count - 1 To 0 Step -1
            Dim item = _chartPrinters.Item(i)
            If Not item.IsPrinting Then
                item?.Dispose()
                _chartPrinters.Remove(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _PrintSetupM = New PrintSetupModel
        _PrintSetupM.PrintByPageCountModel.HorizontalPageCount = 1
        _PrintSetupM.PrintByPageCountModel.VerticalPageCount = 1
        ' Rotation and scaling are switched off. Left-drag zooms and right-drag pans with no
        ' modifier keys, which matches the ModifierKeys test in Chart_MouseDown.
        Me.Chart.Interaction.Actions.Item("Rotate").MouseButton = Windows.Forms.MouseButtons.None
        Me.Chart.Interaction.Actions.Item("Scale").MouseButton = Windows.Forms.MouseButtons.None
        Me.Chart.Interaction.Actions.Item("Translate").Modifier = Windows.Forms.Keys.None
        Me.Chart.Interaction.Actions.Item("Translate").MouseButton = Windows.Forms.MouseButtons.Right
        Me.Chart.Interaction.Actions.Item("Zoom").Modifier = Windows.Forms.Keys.None
        Me.Chart.Interaction.Actions.Item("Zoom").MouseButton = Windows.Forms.MouseButtons.Left
        Dim loDpi As SizeF
        Dim scaleSize, maxScaleSize As Single
        Using loGraphics As Graphics = Me.CreateGraphics()
            loDpi = New SizeF(loGraphics.DpiX, loGraphics.DpiY)
        End Using
        ' Toolbar images scale with screen DPI relative to 96: at 144 DPI the 16-pixel icons are
        ' drawn at 24 × 24.
        scaleSize = loDpi.Width / 96
        maxScaleSize = loDpi.Height / 96

        Me.tsChart.ImageScalingSize = New Size(CInt(16 * scaleSize), CInt(16 * maxScaleSize))

        Me.tsbScale.Image = My.Resources.Graph_Scale_16x16
        Me.tsbFull.Image = My.Resources.Graph_Full_16x16
        Me.tbbExportImageToClipboard.Image = My.Resources.Export_Clipboard_16x16
        Me.tbbExportImageToFile.Image = My.Resources.ChartExportImageFile_16
        Me.tsbBack.Image = My.Resources.Graph_Back_16x16
        Me.tsbForward.Image = My.Resources.Graph_Forward_16x16
        Me.tsbScale.Image = My.Resources.Graph_Scale_16x16
        Me.tsbSync.Image = My.Resources.ChartSync_16

        Me.tsbLogScaleY.Visible = mbShowLogScale
        Me.tbbLogScaleSeparator.Visible = mbShowLogScale

        Me.tsbSync.Visible = mbShowSync
        tbbPrint.Image = My.Resources.Print_16
        Me.tsbLocation.Text = ""

        ' The cursor is built from the resource bytes; the stream is disposed once the Cursor has
        ' been constructed.
        Using pan_stream As New MemoryStream(My.Resources.CursorPan)
            Me.moPanCursor = New Cursor(pan_stream)
        End Using

        ' mnuScale_ItemClicked reads these tags with CDbl as the scale factor for
        ' CalculateDistanceStep.
        Me.mnuScaleTenth.Tag = 0.1
        Me.mnuScaleHalf.Tag = 0.5
        Me.mnuScaleOne.Tag = 1.0

        AddHandler tbbPrint.Click, AddressOf PrintClickHandler
    End Sub

End Class

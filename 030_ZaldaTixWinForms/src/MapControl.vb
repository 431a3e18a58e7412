' The control hosts a WPF map inside a WinForms toolstrip and turns map input into
' latitude/longitude events for the owning form. Map mouse, key, stylus, touch and pan handlers
' convert the current cursor position to coordinates and raise events. Pin dragging spans three
' handlers through ActivePinPoint: mouse-down on a pin, then mouse-move and mouse-up on the map.
' Centering has two stages: a finished pan or a picked location stores NewMapCenter, and the next
' input release reports it once. A one-shot timer, restarted on pan, zoom and provider change,
' fetches attribution text off the UI thread and posts it back. Exports ask the owner for a folder
' and file name through ByRef events, and the owner does the KML/KMZ writing.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports Telerik.Windows.Controls.Map
Imports Telerik.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports ZaldaTix.Wpf

Imports RalteDex.Maps.Azure.Render

Friend NotInheritable Class MapControl

    ''' <summary>
    ''' Milliseconds the attribution timer waits after the last pan, zoom or provider change. Each
    ''' restart pushes the wait back, so a burst of changes gives one lookup, two seconds after the
    ''' last change.
    ''' </summary>
    Private Const AttributionTimerInterval As Integer = 2000
    Public Event SelectedProviderChanged(ByVal asProviderKey As String)
    Public Event MapMouseClick(ByVal afLongitude As Double, ByVal afLatitude As Double)
    Public Event ZoomChanged(ByVal aiLevel As Integer)
    ''' <summary>
    ''' ByRef: a handler writes the starting folder into the argument. If no handler sets it, it
    ''' stays "" and the save dialog keeps its own default folder.
    ''' </summary>
    Public Event FileDirectoryRequested(ByRef asPath As String)
    Public Event FileDirectoryChanged(ByVal asPath As String)
    Public Event FileNameRequested(ByRef asFileName As String)
    ''' <summary>
    ''' ByRef asText: whatever text a handler leaves here becomes lblMouseLocation's text, and an
    ''' untouched "" clears the label.
    ''' </summary>
    Public Event MapMouseMove(ByVal afLongitude As Double, ByVal afLatitude As Double, ByRef asText As String)
    Public Event MapCenterChanged(ByVal afLongitude As Double, ByVal afLatitude As Double)
    Public Event MapPointMoved(ByVal asKey As String, ByVal afLongitude As Double, ByVal afLatitude As Double)
    ''' <summary>
    ''' asKey is "" for the bare map, the pin's Tag for a pin, or the shape's "Key" extended data
    ''' for a shape.
    ''' </summary>
    Public Event ContextMenuRequest(ByVal afLongitude As Double, ByVal afLatitude As Double, ByVal asKey As String)
    ''' <summary>
    ''' Raised while printing, after ClearOverlays has run whenever a handler is attached, so the
    ''' handler draws the print content onto an empty layer.
    ''' </summary>
    Public Event DrawMapForPrinting(ByVal aoMap As MapControl)
    Public Event ExportToKML(ByVal asFile As String)
    Public Event ExportToKMZ(ByVal asFile As String)

    ''' <summary>
    ''' The pin being dragged. It is set on left mouse-down over an interactive pin, moved by
    ''' moMap_MouseMove, and cleared on mouse-up or by ClearOverlays. Nothing means no drag is in
    ''' progress.
    ''' </summary>
    Private Property ActivePinPoint As Object
    ''' <summary>
    ''' Center that MoveToCenter applies. Location.Empty means no center was requested, and
    ''' MoveToCenter then leaves the map alone.
    ''' </summary>
    Private Property MapCenter As Location
    ''' <summary>
    ''' The WPF map (RadMap), its host and pin are held as Object, so that this control loads where
    ''' WPF cannot (Mono, where no map is made); the handlers are connected in the constructor.
    ''' </summary>
    Private moMap As Object
    ''' <summary>
    ''' Created without a due time, so it stays idle until RestartAttributionsTimer. Its callback
    ''' runs on a thread-pool thread, not the UI thread.
    ''' </summary>
    Private ReadOnly _attributionsTimer As Timer
    Private ReadOnly _attributionService As AzureAttributionService
    Private ReadOnly _Instrumentation As Common.Instrumentation
    ''' <summary>
    ''' Center waiting to be reported. A finished pan or a picked location sets it, and
    ''' CheckForNewCenter raises MapCenterChanged once and then empties it.
    ''' </summary>
    Private Property NewMapCenter As Location

    ''' <summary>
    ''' True maps to kilometres and False to miles. Reading it returns True only when the unit is
    ''' kilometres.
    ''' </summary>
    Public Property Metric() As Boolean
        Get
            Return moMap.DistanceUnit = DistanceUnit.Kilometer
        End Get
        Set(ByVal abValue As Boolean)
            If abValue Then
                moMap.DistanceUnit = DistanceUnit.Kilometer
            Else
                moMap.DistanceUnit = DistanceUnit.Mile
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always the map's first item, which moMap_Initialized adds. It must not be read before that
    ''' handler has run, because Items would still be empty.
    ''' </summary>
    Private ReadOnly Property VisualizationLayer() As VisualizationLayer
        Get
            Return DirectCast(moMap.Items(0), VisualizationLayer)
        End Get
    End Property

    Private Property SelectedMapProvider As String
    ''' <summary>
    ''' Provider sets passed to the constructor. They are looked up by key string and, in
    ''' RefreshProviders, by position.
    ''' </summary>
    Private ReadOnly Property MapProviders As Wpf.Map.ProviderManagerCollection

    Public Property Legend As System.Drawing.Image
        Get
            Return picLegend.Image
        End Get
        Set
            picLegend.Image = Value
            ' Hides the picture box when there is no legend. The clipboard export also checks
            ' Legend, so it only draws a legend that exists.
            picLegend.Visible = Value IsNot Nothing
        End Set
    End Property

    ''' <summary>
    ''' The handlers wired in the constructor mirror every add, remove and clear into the
    ''' tsbLocations drop-down.
    ''' </summary>
    Public ReadOnly Property NavigationItems As NavigationItemCollection

    Private Sub moNavigationItems_CollectionCleared()
        tsbLocations.DropDownItems.Clear()
    End Sub
    Private Sub moNavigationItems_ItemAdded(asKey As String)
        ' The menu item's Name is the navigation key. The click handler and RemoveByKey both find
        ' the entry again by that key.
        Dim loNewItem = New ToolStripMenuItem With {
                .Text = NavigationItems(asKey).Name,
                .Name = asKey,
                .DisplayStyle = ToolStripItemDisplayStyle.Text
            }

        tsbLocations.DropDownItems.Add(loNewItem)
    End Sub
    Private Sub moNavigationItems_ItemRemoved(asKey As String)
        tsbLocations.DropDownItems.RemoveByKey(asKey)
    End Sub

#Region "Map Events"

    ''' <summary>
    ''' A right-click handler is attached only for shapes whose ExtendedData holds a true
    ''' "ContextMenu". The removal handler below uses the same test, so each attach gets a matching
    ''' detach.
    ''' </summary>
    Private Sub VisualizationLayer_MapShapeVisualizationCreated(sender As Object, e As MapShapeOperationEventArgs)
        If e.Data.ExtendedData IsNot Nothing Then
            If e.Data.ExtendedData.HasValue("ContextMenu") AndAlso CBool(e.Data.ExtendedData.GetValue("ContextMenu")) Then
                AddHandler e.Visualization.MouseRightButtonUp, AddressOf Visualization_MouseRightButtonUp
            End If
        End If
    End Sub
    Private Sub VisualizationLayer_MapShapeVisualizationRemoved(sender As Object, e As MapShapeOperationEventArgs)
        If e.Data.ExtendedData IsNot Nothing Then
            If e.Data.ExtendedData.HasValue("ContextMenu") AndAlso CBool(e.Data.ExtendedData.GetValue("ContextMenu")) Then
                RemoveHandler e.Visualization.MouseRightButtonUp, AddressOf Visualization_MouseRightButtonUp
            End If
        End If
    End Sub

    Private Sub moMap_ContextMenuOpening(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ContextMenuEventArgs)
        ' Marking the event handled stops the map from opening its own menu. The owner gets
        ' ContextMenuRequest with an empty key instead.
        e.Handled = True
        Dim loCoords As Location = MousePositionToGeoCoords()
        RaiseEvent ContextMenuRequest(loCoords.Longitude, loCoords.Latitude, "")
    End Sub
    Private Sub moMap_Initialized(sender As Object, e As EventArgs)
        ' Zoom range is 2 to 19. EnableControls compares ZoomLevel against these bounds to disable
        ' the zoom buttons.
        moMap.MinZoomLevel = 2
        moMap.MaxZoomLevel = 19
        ' A single click recenters the map and a double click zooms in on the clicked point.
        moMap.MouseClickMode = MouseBehavior.Center
        moMap.MouseDoubleClickMode = MouseBehavior.ZoomToPoint
        moMap.SnapsToDevicePixels = True
        moMap.UseSpringAnimations = False
        moMap.CommandBarVisibility = System.Windows.Visibility.Collapsed
        moMap.NavigationVisibility = System.Windows.Visibility.Collapsed
        moMap.ZoomBarPresetsVisibility = System.Windows.Visibility.Collapsed
        moMap.ZoomBarVisibility = System.Windows.Visibility.Collapsed
        moMap.MouseLocationIndicatorVisibility = System.Windows.Visibility.Collapsed
        moMap.MiniMapExpanderVisibility = System.Windows.Visibility.Collapsed

        ' Adding the layer here is what makes the VisualizationLayer property (Items(0)) usable.
        ' That is why the layer handlers are attached only after this line.
        moMap.Items.Add(New VisualizationLayer())
        AddHandler VisualizationLayer.MapShapeVisualizationCreated, AddressOf VisualizationLayer_MapShapeVisualizationCreated
        AddHandler VisualizationLayer.MapShapeVisualizationRemoved, AddressOf VisualizationLayer_MapShapeVisualizationRemoved
        VisualizationLayer.RenderWhileMotion = False
        VisualizationLayer.UseBitmapCache = False

        ' Providers are loaded only once the map is initialised, so UpdateProvider works on a
        ' ready map.
        RefreshProviders()

    End Sub
    ''' <summary>
    ''' Key-up, stylus-up, touch-up and mouse-up all call CheckForNewCenter. A pan's new center is
    ''' therefore reported once the input is released.
    ''' </summary>
    Private Sub moMap_KeyUp(sender As Object, e As KeyEventArgs)
        CheckForNewCenter()
    End Sub
    Private Sub moMap_MapMouseClick(ByVal sender As Object, eventArgs As MapMouseRoutedEventArgs)
        RaiseEvent MapMouseClick(eventArgs.Location.Longitude, eventArgs.Location.Latitude)
    End Sub

    ''' <summary>
    ''' Without a pin drag this is an ordinary release that may report a pending center. With a
    ''' drag, it releases the capture taken on pin mouse-down, reports the pin's final position
    ''' under its Tag, and ends the drag.
    ''' </summary>
    Private Sub moMap_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        If ActivePinPoint Is Nothing Then
            CheckForNewCenter()
        Else
            moMap.ReleaseMouseCapture()
            Dim Coords As Location = MousePositionToGeoCoords()
            RaiseEvent MapPointMoved(CStr(ActivePinPoint.Tag), Coords.Longitude, Coords.Latitude)
            ActivePinPoint = Nothing
        End If
    End Sub
    Private Sub moMap_MouseMove(ByVal sender As Object, e As MouseEventArgs)
        Dim lsText As String = ""
        ' Coordinates come from the live cursor position, so a dragged pin follows the cursor
        ' exactly.
        Dim Coords As Location = MousePositionToGeoCoords()
        RaiseEvent MapMouseMove(Coords.Longitude, Coords.Latitude, lsText)
        lblMouseLocation.Text = lsText

        If ActivePinPoint IsNot Nothing Then
            MapLayer.SetLocation(ActivePinPoint, Coords)
        End If
    End Sub

    ''' <summary>
    ''' Only records the center here. The report waits for the next release handler.
    ''' </summary>
    Private Sub moMap_PanningFinished(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        NewMapCenter = moMap.Center
        RestartAttributionsTimer()
    End Sub
    Private Sub moMap_StylusUp(sender As Object, e As StylusEventArgs)
        CheckForNewCenter()
    End Sub
    Private Sub moMap_TouchUp(sender As Object, e As TouchEventArgs)
        CheckForNewCenter()
    End Sub
    ''' <summary>
    ''' Every zoom change passes through here, whether from the wheel, a double click, the buttons
    ''' or SetView, so the button states and attribution stay in step.
    ''' </summary>
    Private Sub moMap_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ZoomChanged(moMap.ZoomLevel)
        EnableControls()
        RestartAttributionsTimer()
    End Sub

    ''' <summary>
    ''' Only one pin can be dragged at a time. Capturing the mouse on the map keeps move and up
    ''' events coming to the map even when the cursor leaves the pin, and Handled stops the map from
    ''' starting a pan.
    ''' </summary>
    Private Sub MapPinPoint_MouseLeftButtonDown(ByVal sender As Object, e As MouseButtonEventArgs)
        If ActivePinPoint Is Nothing Then
            moMap.CaptureMouse()
            e.Handled = True
            ActivePinPoint = DirectCast(sender, MapPinPoint)
        End If
    End Sub
    Private Sub MapPinPoint_MouseRightButtonUp(ByVal sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        Dim Coords As Location = MousePositionToGeoCoords()
        RaiseEvent ContextMenuRequest(Coords.Longitude, Coords.Latitude, CStr(DirectCast(sender, MapPinPoint).Tag))
    End Sub
    Private Sub Visualization_MouseRightButtonUp(ByVal sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        Dim loCoords As Location = MousePositionToGeoCoords()
        ' The sender is the shape's ContentPresenter, whose Content is the MapShapeData. Its "Key"
        ' extended value becomes the event key.
        Dim loExtendedData As ExtendedData = CType(CType(sender, ContentPresenter).Content, MapShapeData).ExtendedData
        RaiseEvent ContextMenuRequest(loCoords.Longitude, loCoords.Latitude, CStr(loExtendedData.GetValue("Key")))
    End Sub

#End Region

#Region "Control Events"

    ''' <summary>
    ''' The zoom buttons step one level. EnableControls then disables the button that would go past
    ''' MinZoomLevel or MaxZoomLevel.
    ''' </summary>
    Private Sub tsbZoomOut_Click(sender As Object, e As EventArgs) Handles tsbZoomOut.Click
        moMap.ZoomLevel -= 1
        EnableControls()
    End Sub
    Private Sub tsbZoomIn_Click(sender As Object, e As EventArgs) Handles tsbZoomIn.Click
        moMap.ZoomLevel += 1
        EnableControls()
    End Sub

    ''' <summary>
    ''' The clicked item's Tag holds the provider key. The loop clears every check mark after the
    ''' owner is told, and then the map's providers are swapped and the attribution refreshed.
    ''' </summary>
    Private Sub tsbProvider_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles tsbProvider.DropDownItemClicked
        SelectedMapProvider = CStr(e.ClickedItem.Tag)
        RaiseEvent SelectedProviderChanged(SelectedMapProvider)
        For Each loMenuItem As ToolStripMenuItem In tsbProvider.DropDownItems
            loMenuItem.Checked = False
        Next
        UpdateProvider()
        RestartAttributionsTimer()
    End Sub
    Private Sub tsbLocations_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles tsbLocations.DropDownItemClicked
        ' Items are looked up by the menu item's Name, which is the key. Location takes latitude
        ' first. The map is moved, and the new center is reported immediately rather than on the
        ' next release.
        MapCenter = New Location(NavigationItems(e.ClickedItem.Name).Latitude, NavigationItems(e.ClickedItem.Name).Longitude)
        NewMapCenter = MapCenter
        MoveToCenter()
        CheckForNewCenter()
    End Sub

    Private Sub tsbExportClipboard_Click(sender As Object, e As EventArgs) Handles tsbExportClipboard.Click
        ' The activity may be Nothing, so it is used through ?. calls. A failure is recorded on
        ' the activity and not shown to the user.
        Using lo As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity("MapControl.tsbExportClipboard_Click")
            Try
                Using lbmp As Bitmap = MapToImage()
                    If Legend IsNot Nothing Then
                        Using lg As Graphics = Graphics.FromImage(lbmp)
                            ' The legend is drawn at the picture box's position within the
                            ' control, so the copied image shows it where it appears on screen.
                            lg.DrawImage(Legend, picLegend.Location)
                        End Using
                    End If
                    Clipboard.SetImage(lbmp)
                End Using
            Catch ex As Exception
                lo?.AddException(ex)
                lo?.SetStatus(Diagnostics.ActivityStatusCode.Error)
            End Try
        End Using
    End Sub
    Private Sub tsbExportFile_Click(sender As Object, e As EventArgs) Handles tsbExportFile.Click
        ' Both values start as "" and the owner fills them through the ByRef events. Cancelling
        ' the dialog resets the name to "", so nothing is written.
        Dim lsPath As String = ""
        Dim lsFileName As String = ""
        RaiseEvent FileDirectoryRequested(lsPath)
        RaiseEvent FileNameRequested(lsFileName)
        Using lo As New SaveFileDialog
            If lsPath.Length > 0 Then
                lo.InitialDirectory = lsPath
            End If
            lo.DefaultExt = ".png"
            lo.FileName = lsFileName
            lo.Filter = "PNG Image (*.png)|*.png"
            If lo.ShowDialog = Windows.Forms.DialogResult.OK Then
                lsFileName = lo.FileName
            Else
                lsFileName = ""
            End If
        End Using

        If Not (String.IsNullOrEmpty(lsFileName)) Then
            Using lo As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity("MapControl.tsbExportFile_Click")
                Try
                    Using lbmp As Bitmap = MapToImage()

                        ' File.Create overwrites an existing file with the same name.
                        Using lstreamImage As Stream = File.Create(lsFileName)
                            lbmp.Save(lstreamImage, ImageFormat.Png)
                        End Using

                        Dim lsNewPath As String = Path.GetDirectoryName(lsFileName)
                        ' The owner hears of the folder only when it differs. For example, lsPath
                        ' "C:\Maps" and a save to "C:\Maps\a.png" raise nothing. Because the
                        ' comparison is case-sensitive, "c:\maps" against "C:\Maps" does raise it.
                        If Not (lsNewPath = lsPath) Then
                            RaiseEvent FileDirectoryChanged(lsNewPath)
                        End If

                    End Using
                Catch ex As Exception
                    lo?.AddException(ex)
                    lo?.SetStatus(Diagnostics.ActivityStatusCode.Error)
                End Try
            End Using
        End If
    End Sub
    Private Sub tsbExportPrinter_Click(sender As Object, e As EventArgs) Handles tsbExportPrinter.Click
        ' Each printed page draws one snapshot of the map, shrunk to fit the margins.
        Using loDocument As New Printing.PrintDocument(), loDialog As New Windows.Forms.PrintDialog With {.Document = loDocument}
            If loDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' A view that draws for printing draws on the cleared map; the map then prints as
                ' it shows, fitted to one page.
                If DrawMapForPrintingEvent IsNot Nothing Then ClearOverlays()
                RaiseEvent DrawMapForPrinting(Me)
                ' The snapshot is taken before Print, and the PrintPage lambda draws this bitmap.
                ' It is disposed only after Print returns.
                Using loImage As Bitmap = MapToImage()
                    AddHandler loDocument.PrintPage, Sub(s As Object, args As Printing.PrintPageEventArgs)
                                                         ' The smaller ratio keeps the aspect ratio. For
                                                         ' example, margins 650×900 and an image 1300×900
                                                         ' give min(0.5, 1.0) = 0.5, so the image is drawn
                                                         ' 650×450 at the top-left margin.
                                                         Dim lfScale As Double = Math.Min(args.MarginBounds.Width / loImage.Width, args.MarginBounds.Height / loImage.Height)
                                                         args.Graphics.DrawImage(loImage, args.MarginBounds.X, args.MarginBounds.Y, CSng(loImage.Width * lfScale), CSng(loImage.Height * lfScale))
                                                     End Sub
                    Try
                        loDocument.Print()
                    Catch
                        MessageBox.Show(ParentForm, "Error printing.", Languages.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End Using
            End If
        End Using
    End Sub
    ''' <summary>
    ''' The control only picks the file name. The ExportToKML handler writes the file, and any
    ''' exception it throws is recorded on the activity.
    ''' </summary>
    Private Sub tsbExportKML_Click(sender As Object, e As EventArgs) Handles tsbExportKML.Click
        Dim lsPath As String = ""
        Dim lsFileName As String = ""
        RaiseEvent FileDirectoryRequested(lsPath)
        RaiseEvent FileNameRequested(lsFileName)
        Using lo As New SaveFileDialog
            If lsPath.Length > 0 Then
                lo.InitialDirectory = lsPath
            End If
            lo.DefaultExt = ".kml"
            lo.FileName = lsFileName
            lo.Filter = "Kml (*.kml)|*.kml"
            If lo.ShowDialog = Windows.Forms.DialogResult.OK Then
                lsFileName = lo.FileName
            Else
                lsFileName = ""
            End If
        End Using

        If Not (String.IsNullOrEmpty(lsFileName)) Then
            Using lo As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity("MapControl.tsbExportKML_Click")
                Try
                    Dim lsNewPath As String
                    RaiseEvent ExportToKML(lsFileName)
                    lsNewPath = Path.GetDirectoryName(lsFileName)
                    If Not (lsNewPath = lsPath) Then
                        RaiseEvent FileDirectoryChanged(lsNewPath)
                    End If
                Catch ex As Exception
                    lo?.AddException(ex)
                    lo?.SetStatus(Diagnostics.ActivityStatusCode.Error)
                End Try
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the KML export, with the .kmz filter and the ExportToKMZ event.
    ''' </summary>
    Private Sub tsbExportKMZ_Click(sender As Object, e As EventArgs) Handles tsbExportKMZ.Click
        Dim lsPath As String = ""
        Dim lsFileName As String = ""
        RaiseEvent FileDirectoryRequested(lsPath)
        RaiseEvent FileNameRequested(lsFileName)
        Using lo As New SaveFileDialog
            If lsPath.Length > 0 Then
                lo.InitialDirectory = lsPath
            End If
            lo.DefaultExt = ".kmz"
            lo.FileName = lsFileName
            lo.Filter = "Kmz (*.kmz)|*.kmz"
            If lo.ShowDialog = Windows.Forms.DialogResult.OK Then
                lsFileName = lo.FileName
            Else
                lsFileName = ""
            End If
        End Using

        If Not (String.IsNullOrEmpty(lsFileName)) Then
            Using lo As Diagnostics.Activity = Wpf.TelemetryUtils.Instrumentation.StartActivity("MapControl.tsbExportKMZ_Click")
                Try
                    Dim lsNewPath As String
                    RaiseEvent ExportToKMZ(lsFileName)
                    lsNewPath = Path.GetDirectoryName(lsFileName)
                    If Not (lsNewPath = lsPath) Then
                        RaiseEvent FileDirectoryChanged(lsNewPath)
                    End If
                Catch ex As Exception
                    lo?.AddException(ex)
                    lo?.SetStatus(Diagnostics.ActivityStatusCode.Error)
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first so the designer controls exist. The map's handlers are
    ''' wired before it is hosted, so Initialized reaches moMap_Initialized. The merged theme
    ''' dictionaries supply the templates that FindTemplate looks up.
    ''' </summary>
    Sub New(asProviderKey As String, aProviderManagers As Wpf.Map.ProviderManagerCollection, aInstrumentation As Common.Instrumentation, aAttributionService As AzureAttributionService)
        InitializeComponent()
        _Instrumentation = aInstrumentation
        _attributionService = aAttributionService
        _attributionsTimer = New Timer(AddressOf ProcessAttributionsTimer)

        lblAttributions.BackColor = System.Drawing.Color.DarkGray
        lblAttributions.Font = New System.Drawing.Font(lblAttributions.Font, FontStyle.Bold)

        _NavigationItems = New NavigationItemCollection()

        SelectedMapProvider = asProviderKey
        _MapProviders = aProviderManagers

        ' An empty center makes MoveToCenter do nothing until a center is given.
        MapCenter = Telerik.Windows.Controls.Map.Location.Empty

        Dim loMap As New Telerik.Windows.Controls.RadMap
        moMap = loMap
        AddHandler loMap.ContextMenuOpening, AddressOf moMap_ContextMenuOpening
        AddHandler loMap.Initialized, AddressOf moMap_Initialized
        AddHandler loMap.KeyUp, AddressOf moMap_KeyUp
        AddHandler loMap.MapMouseClick, AddressOf moMap_MapMouseClick
        AddHandler loMap.MouseLeftButtonUp, AddressOf moMap_MouseLeftButtonUp
        AddHandler loMap.MouseMove, AddressOf moMap_MouseMove
        AddHandler loMap.PanningFinished, AddressOf moMap_PanningFinished
        AddHandler loMap.StylusUp, AddressOf moMap_StylusUp
        AddHandler loMap.TouchUp, AddressOf moMap_TouchUp
        AddHandler loMap.ZoomChanged, AddressOf moMap_ZoomChanged
        Dim loResourceDictionary As System.Windows.ResourceDictionary = DirectCast(System.Windows.Application.LoadComponent(New Uri("ZaldaTix.WinForms.VB;component/Map/Themes/Telerik.Windows.Controls.DataVisualization.xaml", UriKind.Relative)), System.Windows.ResourceDictionary)
        moMap.Resources.MergedDictionaries.Add(loResourceDictionary)
        loResourceDictionary = DirectCast(System.Windows.Application.LoadComponent(New Uri("ZaldaTix.WinForms.VB;component/Map/Themes/TooltipTemplates.xaml", UriKind.Relative)), System.Windows.ResourceDictionary)
        moMap.Resources.MergedDictionaries.Add(loResourceDictionary)

        ' Placing the map in hostMap is what shows it and leads to its Initialized event.
        hostMap.Child = moMap

        Dim UIScale As System.Drawing.SizeF
        Using lo As System.Drawing.Graphics = CreateGraphics()
            UIScale = New System.Drawing.SizeF(lo.DpiX, lo.DpiY)
        End Using
        ' Toolbar icons scale from the 16-pixel base at 96 DPI. At 144 DPI, floor(16 × 1.5) = 24,
        ' and at 120 DPI the size is 20.
        Dim nx As Integer = CInt(Math.Floor(16 * (UIScale.Width / 96.0F)))
        Dim ny As Integer = CInt(Math.Floor(16 * (UIScale.Height / 96.0F)))
        tsMap.ImageScalingSize = New Size(nx, ny)

        tsbZoomOut.ToolTipText = "Zoom Out"
        tsbZoomIn.ToolTipText = "Zoom In"
        lblMouseLocation.Text = ""

        UpdateLanguage()

        ' NavigationItems is new and still empty here, so wiring last misses no additions.
        AddHandler NavigationItems.CollectionCleared, AddressOf moNavigationItems_CollectionCleared
        AddHandler NavigationItems.ItemAdded, AddressOf moNavigationItems_ItemAdded
        AddHandler NavigationItems.ItemRemoved, AddressOf moNavigationItems_ItemRemoved

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. The guard skips the work before the handle exists or after
    ''' disposal. Map values are read through Invoke because the map belongs to the UI thread.
    ''' .Result then blocks only this pool thread. Any exception, including one from Invoke during
    ''' shutdown, leaves the label unchanged.
    ''' </summary>
    Private Sub ProcessAttributionsTimer(state As Object)
        If IsHandleCreated AndAlso Not IsDisposed Then
            ' Each provider of the selected set contributes its first supported source.
            Dim providers = MapProviders(SelectedMapProvider).Providers.Select(Function(provider) provider.SupportedSources(0))
            Try
                Dim viewport = CType(Invoke(New Func(Of LocationRect)(Function() moMap.LocationRect)), LocationRect)
                Dim lvl = CType(Invoke(New Func(Of Integer)(Function() moMap.ZoomLevel)), Integer)
                Dim attributions = _attributionService.GetAttributionAsync(providers, lvl, viewport.Southwest.Longitude, viewport.Southwest.Latitude, viewport.Northeast.Longitude, viewport.Northeast.Latitude).Result
                Dim msg = String.Join(" ", attributions)
                ' BeginInvoke posts the text to the UI thread without waiting. Action(Of String)
                ' binds to the UpdateAttribution overload that takes a string.
                BeginInvoke(New Action(Of String)(AddressOf UpdateAttribution), New Object() {msg})
            Catch
                ' Ignore
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reads the map directly and waits on the service's result, so it has to run on the UI thread
    ''' and blocks that thread until the service answers.
    ''' </summary>
    Private Sub UpdateAttribution()
        Dim providers = MapProviders(SelectedMapProvider).Providers.Select(Function(provider) provider.SupportedSources(0))
        Dim viewport = moMap.LocationRect
        Dim attributions = _attributionService.GetAttributionAsync(providers, moMap.ZoomLevel, viewport.Southwest.Longitude, viewport.Southwest.Latitude, viewport.Northeast.Longitude, viewport.Northeast.Latitude).Result
        Dim msg = String.Join(" ", attributions)
        lblAttributions.Text = msg
    End Sub

    ''' <summary>
    ''' Reports a pending center once and then empties it, so repeated release events do not repeat
    ''' the report.
    ''' </summary>
    Private Sub CheckForNewCenter()
        If Not NewMapCenter.IsEmpty Then
            RaiseEvent MapCenterChanged(NewMapCenter.Longitude, NewMapCenter.Latitude)
            NewMapCenter = Telerik.Windows.Controls.Map.Location.Empty
        End If
    End Sub
    Private Sub MoveToCenter()
        If Not MapCenter.IsEmpty Then
            moMap.Center = MapCenter
        End If
    End Sub

    ''' <summary>
    ''' Uses the cursor's screen position at call time, not event arguments. PointFromScreen turns
    ''' it into a point within the map, and GetCoordinates converts that point to a geographic
    ''' location.
    ''' </summary>
    Public Function MousePositionToGeoCoords() As Location
        Dim mousePos As Point = Windows.Forms.Control.MousePosition
        Dim LocalPoint As System.Windows.Point = moMap.PointFromScreen(New System.Windows.Point(mousePos.X, mousePos.Y))
        Return Telerik.Windows.Controls.Map.Location.GetCoordinates(moMap, LocalPoint)
    End Function

    ''' <summary>
    ''' Pin handlers are detached before the layer is cleared, so removed pins no longer call into
    ''' this control. Shape handlers are detached by the VisualizationRemoved handler, and any drag
    ''' in progress is dropped.
    ''' </summary>
    Public Sub ClearOverlays()
        For loIndex As Integer = 0 To VisualizationLayer.Items.Count - 1
            Dim loMapPinPoint As MapPinPoint = TryCast(VisualizationLayer.Items(loIndex), MapPinPoint)
            If loMapPinPoint IsNot Nothing Then
                RemoveHandler loMapPinPoint.MouseLeftButtonDown, AddressOf MapPinPoint_MouseLeftButtonDown
                RemoveHandler loMapPinPoint.MouseRightButtonUp, AddressOf MapPinPoint_MouseRightButtonUp
            End If
        Next
        VisualizationLayer.Items.Clear()
        ActivePinPoint = Nothing
    End Sub
    Public Sub AddMapPinPoint(aoMapPinPoint As MapPinPoint, afLongitude As Double, afLatitude As Double, abAllowInteraction As Boolean)
        ' Out-of-range coordinates skip the pin silently, with no handlers attached. For example,
        ' latitude 95 or longitude -181 adds nothing.
        If afLatitude >= -90 AndAlso afLatitude <= 90 AndAlso afLongitude >= -180 AndAlso afLongitude <= 180 Then
            MapLayer.SetLocation(aoMapPinPoint, New Location(afLatitude, afLongitude))
            If abAllowInteraction Then
                AddHandler aoMapPinPoint.MouseLeftButtonDown, AddressOf MapPinPoint_MouseLeftButtonDown
                AddHandler aoMapPinPoint.MouseRightButtonUp, AddressOf MapPinPoint_MouseRightButtonUp
            End If
            VisualizationLayer.Items.Add(aoMapPinPoint)
        End If
    End Sub
    ''' <summary>
    ''' A shape gets a context menu only if its ExtendedData holds a true "ContextMenu", which the
    ''' layer handlers check.
    ''' </summary>
    Public Sub AddShape(aoShape As MapShapeData)
        VisualizationLayer.Items.Add(aoShape)
    End Sub

    ''' <summary>
    ''' Zoom is set before the center. A zoom change also runs moMap_ZoomChanged, which raises
    ''' ZoomChanged and restarts the attribution timer.
    ''' </summary>
    Public Sub SetView(aiZoomLevel As Integer, afCenterLatitude As Double, afCenterLongitude As Double)
        moMap.ZoomLevel = aiZoomLevel
        EnableControls()
        MapCenter = New Location(afCenterLatitude, afCenterLongitude)
        MoveToCenter()
    End Sub

    ''' <summary>
    ''' The map renders to PNG in memory. The first Bitmap depends on its stream, so it is copied
    ''' into a stream-free Bitmap before both are disposed. The caller owns the returned bitmap and
    ''' must dispose it.
    ''' </summary>
    Friend Function MapToImage() As Bitmap
        Using lmemoryStream As New MemoryStream()
            moMap.ExportToImage(lmemoryStream, New PngBitmapEncoder())
            Using lbmpStream As New Bitmap(lmemoryStream)
                Return New Bitmap(lbmpStream)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An unknown stored key falls back to the first provider set, which requires at least one set,
    ''' and the owner is notified. The menu is then rebuilt with only the selected entry checked.
    ''' </summary>
    Private Sub RefreshProviders()
        If Not MapProviders.Contains(SelectedMapProvider) Then
            SelectedMapProvider = MapProviders(0).Key
            RaiseEvent SelectedProviderChanged(SelectedMapProvider)
        End If

        UpdateProvider()

        tsbProvider.DropDownItems.Clear()
        For Each loMapProvider In MapProviders
            Dim loMenuItem = New ToolStripMenuItem With {
                    .Text = loMapProvider.Name,
                    .Tag = loMapProvider.Key
                }
            If loMapProvider.Key = SelectedMapProvider Then
                loMenuItem.Checked = True
            End If
            loMenuItem.CheckOnClick = True
            loMenuItem.DisplayStyle = ToolStripItemDisplayStyle.Text
            tsbProvider.DropDownItems.Add(loMenuItem)
        Next
    End Sub
    ''' <summary>
    ''' Existing providers are removed by deleting index 0 Count times. For example, three providers
    ''' mean three RemoveAt(0) calls. Then the selected set's providers are added.
    ''' </summary>
    Private Sub UpdateProvider()
        Dim liMax As Integer = moMap.Providers.Count
        For liIndex As Integer = 1 To liMax
            moMap.Providers.RemoveAt(0)
        Next
        For Each loProvider In MapProviders(SelectedMapProvider).Providers
            moMap.Providers.Add(loProvider)
        Next
    End Sub

    ''' <summary>
    ''' At zoom 19 zoom-in is disabled, and at zoom 2 zoom-out is disabled.
    ''' </summary>
    Private Sub EnableControls()
        tsbZoomIn.Enabled = Not (moMap.ZoomLevel = moMap.MaxZoomLevel)
        tsbZoomOut.Enabled = Not (moMap.ZoomLevel = moMap.MinZoomLevel)
    End Sub

    Private Sub RestartAttributionsTimer()
        ' The due time is 2000 ms and the period is infinite, so each restart makes the timer fire
        ' exactly once.
        _attributionsTimer.Change(AttributionTimerInterval, Timeout.Infinite)
    End Sub
    Private Sub UpdateAttribution(aText As String)
        lblAttributions.Text = aText
    End Sub

    ''' <summary>
    ''' Applies localized captions to the export, provider and location buttons.
    ''' </summary>
    Private Sub UpdateLanguage()
        tsbExport.Text = Languages.Strings.Export
        tsbProvider.Text = Languages.Strings.Map
        tsbLocations.Text = Languages.Strings.Locations
        tsbExportClipboard.Text = Languages.Strings.MapExportClipboard
        tsbExportFile.Text = Languages.Strings.MapExportFile
        tsbExportKML.Text = Languages.Strings.MapExportKML
        tsbExportKMZ.Text = Languages.Strings.MapExportKMZ
        tsbExportPrinter.Text = Languages.Strings.MapExportPrinter
    End Sub

    ''' <summary>
    ''' Searches the map's resources, including the merged theme dictionaries. It returns Nothing
    ''' when the key is absent, and DirectCast throws if the resource under the key is not a
    ''' DataTemplate.
    ''' </summary>
    Public Function FindTemplate(ByVal asKey As String) As System.Windows.DataTemplate
        Dim loResource As Object = moMap.TryFindResource(asKey)
        If loResource Is Nothing Then Return Nothing
        Return DirectCast(loResource, System.Windows.DataTemplate)
    End Function

#End Region

End Class
